Imports System.IO
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient

''' <summary>Un archivo de rendición bancaria leído (origen "NBCH", tipo "DD"/"DA"): reconoce por su contenido un archivo ya imputado y registra sus líneas con el proceso que lo imputó.</summary>
Public Class ClsArchivoProcesado
    Public Property origen As String
    Public Property tipo As String
    Public Property nombre As String
    Public Property hash As String
    ''' <summary>
    ''' Each entry is a five-element array in fixed positions: entity id, confirmed flag, amount,
    ''' description and date. AgregarLinea builds it in that order and Registrar reads it back by
    ''' index, so both must keep the same order.
    ''' </summary>
    Public ReadOnly Property Lineas As New List(Of Object())

    ''' <summary>
    ''' Builds an instance from a file on disk without touching the database. The whole file is read
    ''' into memory and hashed, so the same content under another file name yields the same hash,
    ''' which is what YaProcesado matches on.
    ''' </summary>
    Public Shared Function Leer(origen As String, tipo As String, path As String) As ClsArchivoProcesado
        Dim a As New ClsArchivoProcesado With {.origen = origen, .tipo = tipo, .nombre = IO.Path.GetFileName(path)}
        Using sha As SHA256 = SHA256.Create()
            ' BitConverter.ToString gives uppercase hex pairs joined by dashes. Removing the
            ' dashes leaves the 64-character SHA-256 hex string that is stored and compared.
            a.hash = BitConverter.ToString(sha.ComputeHash(File.ReadAllBytes(path))).Replace("-", "")
        End Using
        Return a
    End Function

    ''' <summary>La tabla del historial existe en esta base.</summary>
    Public Shared Function HistorialDisponible() As Boolean
        ' Asks information_schema for the current database so callers can skip the history
        ' features instead of failing when the table has not been created.
        Using cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = 'archivo_procesado'", ClsVariablesSesion.Instancia.getConn)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>La descripción de la imputación anterior del mismo contenido, o "" si no fue procesado.</summary>
    Public Function YaProcesado() As String
        ' When there is no history table, content always counts as new.
        If Not HistorialDisponible() Then Return ""
        ' Matches on origin and hash only, not on type or name. If the same content was registered
        ' several times, ORDER BY id LIMIT 1 returns the earliest registration.
        Using cmd As New MySqlCommand("SELECT fecha, proceso_id, nombre FROM archivo_procesado WHERE origen = @origen AND hash = @hash ORDER BY id LIMIT 1", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@origen", origen)
            cmd.Parameters.AddWithValue("@hash", hash)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return ""
                ' Reads columns by their position in the SELECT: 2 is the stored name, 1 is the
                ' process id and 0 is the registration date.
                Return "Archivo " & r.GetString(2) & ", proceso " & r.GetInt32(1) & " del " & r.GetDateTime(0).ToString("dd/MM/yyyy HH:mm")
            End Using
        End Using
    End Function

    Public Sub AgregarLinea(entidad_id As Integer, confirmado As Boolean, importe As Decimal, descripcion As String, fecha As Date)
        Lineas.Add(New Object() {entidad_id, confirmado, importe, descripcion, fecha})
    End Sub

    ''' <summary>
    ''' Writes the header row and then one row per entry in Lineas, all on the caller's connection
    ''' and transaction. The file record therefore commits or rolls back together with the process
    ''' that imputed it.
    ''' </summary>
    Public Sub Registrar(proceso_id As Integer, conn As MySqlConnection, trn As MySqlTransaction)
        Dim id As Long
        ' NOW() stamps the database server's clock, not the client's.
        Using cmd As New MySqlCommand("INSERT INTO archivo_procesado (origen, tipo, nombre, hash, proceso_id, fecha) VALUES (@origen, @tipo, @nombre, @hash, @proceso_id, NOW())", conn, trn)
            cmd.Parameters.AddWithValue("@origen", origen)
            cmd.Parameters.AddWithValue("@tipo", tipo)
            cmd.Parameters.AddWithValue("@nombre", nombre)
            cmd.Parameters.AddWithValue("@hash", hash)
            cmd.Parameters.AddWithValue("@proceso_id", proceso_id)
            cmd.ExecuteNonQuery()
            id = cmd.LastInsertedId
        End Using
        For Each l In Lineas
            Using cmd As New MySqlCommand("INSERT INTO archivo_procesado_linea (archivo_procesado_id, entidad_id, confirmado, importe, descripcion, fecha) VALUES (@a, @e, @c, @i, @d, @f)", conn, trn)
                cmd.Parameters.AddWithValue("@a", id)
                cmd.Parameters.AddWithValue("@e", l(0))
                cmd.Parameters.AddWithValue("@c", l(1))
                cmd.Parameters.AddWithValue("@i", l(2))
                cmd.Parameters.AddWithValue("@d", l(3))
                ' A date equal to Nothing (Date.MinValue, the default Date) is stored as NULL
                ' instead of that minimum date.
                cmd.Parameters.AddWithValue("@f", If(CDate(l(4)) = Nothing, CObj(DBNull.Value), l(4)))
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>Los archivos registrados de un origen, el último primero.</summary>
    Public Shared Function Historial(origen As String) As DataTable
        Dim dt As New DataTable
        ' The LEFT JOIN keeps files without lines, which show Registros 0 and Cobrado 0 through
        ' COALESCE. The CASE yields NULL for unconfirmed lines, which SUM ignores, so Cobrado adds
        ' only confirmed amounts. For example, lines of 100 confirmed and 50 unconfirmed give
        ' Registros 2 and Cobrado 100.
        Using cmd As New MySqlCommand("SELECT a.fecha AS Fecha, a.tipo AS Tipo, a.nombre AS Archivo, a.proceso_id AS Proceso, COUNT(l.id) AS Registros, COALESCE(SUM(CASE WHEN l.confirmado THEN l.importe END), 0) AS Cobrado FROM archivo_procesado a LEFT JOIN archivo_procesado_linea l ON l.archivo_procesado_id = a.id WHERE a.origen = @origen GROUP BY a.id ORDER BY a.id DESC", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@origen", origen)
            Using da As New MySqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class
