Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types

Namespace TablaDB

    ''' <summary>Marca una propiedad de lectura y escritura que no es columna de la tabla.</summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class NoColumnaAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Persistencia común de todas las entidades. Cada clase es una tabla con su nombre en minúsculas;
    ''' sus propiedades públicas de lectura y escritura de tipo simple son las columnas; `id` es la clave
    ''' autoincremental. Una entidad que hereda de otra (cliente de entidad) guarda sus columnas propias en
    ''' su tabla, con el mismo id que la fila de la tabla base.
    ''' </summary>
    Public MustInherit Class ClsEntidadAbstract

        ''' <summary>Valores de EstadoFila.</summary>
        Public Class EstadoFilaEnum
            Public Const Nuevo As String = "N"
            Public Const Modificado As String = "U"
            Public Const Borrado As String = "D"
        End Class

        Public Property id As Integer
        ''' <summary>Valores adicionales de la fila: "clave=valor" separados por coma (un valor con varios elementos los separa con |).</summary>
        Public Property adicionales As String = ""
        <NoColumna>
        Public Property EstadoFila As String = EstadoFilaEnum.Nuevo

        Private _relaciones As New Dictionary(Of String, Object)

        Public Sub New()
            For Each t In Tablas(Me.GetType)
                For Each p In t.Columnas
                    If p.PropertyType Is GetType(String) AndAlso p.GetValue(Me) Is Nothing Then p.SetValue(Me, "")
                Next
            Next
        End Sub

#Region "Metadatos"
        ''' <summary>Una tabla de la cadena de herencia y sus columnas propias (sin id).</summary>
        Public Class TablaInfo
            Public Nombre As String
            Public Columnas As New List(Of PropertyInfo)
        End Class

        Private Shared ReadOnly _tablas As New Dictionary(Of Type, List(Of TablaInfo))

        Private Shared Function EsSimple(t As Type) As Boolean
            Dim u = If(Nullable.GetUnderlyingType(t), t)
            Return u.IsPrimitive OrElse u.IsEnum OrElse u Is GetType(String) OrElse u Is GetType(Decimal) OrElse u Is GetType(Date) OrElse u Is GetType(Byte())
        End Function

        ''' <summary>Las tablas de la entidad, de la base a la derivada.</summary>
        Public Shared Function Tablas(tipo As Type) As List(Of TablaInfo)
            SyncLock _tablas
                Dim r As List(Of TablaInfo) = Nothing
                If _tablas.TryGetValue(tipo, r) Then Return r
                r = New List(Of TablaInfo)
                Dim cadena As New List(Of Type)
                Dim t = tipo
                While t IsNot Nothing AndAlso t IsNot GetType(ClsEntidadAbstract)
                    cadena.Insert(0, t)
                    t = t.BaseType
                End While
                For Each c In cadena
                    Dim ti As New TablaInfo With {.Nombre = c.Name.ToLower}
                    For Each p In c.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                        If p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters.Length = 0 AndAlso EsSimple(p.PropertyType) AndAlso
                           p.GetCustomAttributes(GetType(NoColumnaAttribute), True).Length = 0 AndAlso p.GetSetMethod IsNot Nothing Then
                            ti.Columnas.Add(p)
                        End If
                    Next
                    If r.Count = 0 Then ti.Columnas.Add(GetType(ClsEntidadAbstract).GetProperty("adicionales"))
                    r.Add(ti)
                Next
                _tablas(tipo) = r
                Return r
            End SyncLock
        End Function

        Public Shared Function NombreTabla(tipo As Type) As String
            Return tipo.Name.ToLower
        End Function

        ''' <summary>SELECT de la entidad: su tabla, o las tablas de la herencia unidas por id.</summary>
        Private Shared Function SelectBase(tipo As Type) As String
            Dim ts = Tablas(tipo)
            If ts.Count = 1 Then Return "SELECT * FROM `" & ts(0).Nombre & "`"
            Dim cols As New List(Of String) From {"t0.id"}
            Dim desde = "`" & ts(0).Nombre & "` t0"
            For i = 0 To ts.Count - 1
                For Each p In ts(i).Columnas
                    cols.Add("t" & i & ".`" & p.Name & "`")
                Next
                If i > 0 Then desde &= " INNER JOIN `" & ts(i).Nombre & "` t" & i & " ON t" & i & ".id = t0.id"
            Next
            Return "SELECT * FROM (SELECT " & String.Join(", ", cols) & " FROM " & desde & ") q"
        End Function
#End Region

#Region "Lectura"
        Private Shared Function ValorDe(v As Object, tipo As Type) As Object
            Dim u = If(Nullable.GetUnderlyingType(tipo), tipo)
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                If u Is GetType(String) Then Return ""
                If Nullable.GetUnderlyingType(tipo) IsNot Nothing OrElse Not tipo.IsValueType Then Return Nothing
                Return Activator.CreateInstance(tipo)
            End If
            If TypeOf v Is MySqlDateTime Then v = If(DirectCast(v, MySqlDateTime).IsValidDateTime, DirectCast(v, MySqlDateTime).GetDateTime, Date.MinValue)
            If u.IsEnum Then Return [Enum].ToObject(u, Convert.ToInt32(v))
            If u Is GetType(Boolean) Then Return Convert.ToInt64(v) <> 0
            If u Is GetType(Char) Then Return If(CStr(v).Length > 0, CStr(v)(0), " "c)
            If TypeOf v Is TimeSpan AndAlso u Is GetType(Date) Then Return Date.MinValue.Add(DirectCast(v, TimeSpan))
            Return Convert.ChangeType(v, u, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Sub Leer(rd As MySqlDataReader)
            Dim cols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To rd.FieldCount - 1
                cols.Add(rd.GetName(i))
            Next
            id = CInt(rd("id"))
            For Each t In Tablas(Me.GetType)
                For Each p In t.Columnas
                    If cols.Contains(p.Name) Then p.SetValue(Me, ValorDe(rd(p.Name), p.PropertyType))
                Next
            Next
            _relaciones.Clear()
            EstadoFila = EstadoFilaEnum.Modificado
        End Sub

        ''' <summary>Crea el comando con un parámetro @pN por valor; una lista (no String ni Byte()) se expande para IN (@pN).</summary>
        Protected Friend Shared Function Comando(sql As String, conn As MySqlConnection, trn As MySqlTransaction, valores As Object()) As MySqlCommand
            Dim cmd As New MySqlCommand With {.Connection = conn}
            If trn IsNot Nothing AndAlso trn.Connection Is conn Then cmd.Transaction = trn
            If valores IsNot Nothing Then
                For i = valores.Length - 1 To 0 Step -1
                    Dim v = valores(i)
                    If TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String AndAlso Not TypeOf v Is Byte() Then
                        Dim nombres As New List(Of String)
                        Dim j = 0
                        For Each elem In DirectCast(v, IEnumerable)
                            nombres.Add("@p" & i & "_" & j)
                            cmd.Parameters.AddWithValue("@p" & i & "_" & j, ValorDB(elem))
                            j += 1
                        Next
                        If nombres.Count = 0 Then nombres.Add("NULL")
                        sql = Text.RegularExpressions.Regex.Replace(sql, "@p" & i & "\b", String.Join(",", nombres))
                    Else
                        cmd.Parameters.AddWithValue("@p" & i, ValorDB(v))
                    End If
                Next
            End If
            cmd.CommandText = sql
            Return cmd
        End Function

        Private Shared Function ValorDB(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date AndAlso CDate(v) = Date.MinValue Then Return DBNull.Value
            If TypeOf v Is [Enum] Then Return Convert.ToInt32(v)
            Return v
        End Function

        ''' <summary>Lee la fila de id dado. Devuelve False si no existe.</summary>
        Public Function Fill(id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As Boolean
            Return FillWhere(conn, trn, "id = @p0", id)
        End Function

        ''' <summary>Lee la primera fila que cumple la condición (parámetros @p0, @p1...).</summary>
        Protected Function FillWhere(conn As MySqlConnection, trn As MySqlTransaction, where As String, ParamArray valores() As Object) As Boolean
            If conn Is Nothing Then conn = ClsVariablesSesion.Instancia.getConn
            If trn Is Nothing Then trn = ClsVariablesSesion.Instancia.getTrnActiva
            Using cmd = Comando(SelectBase(Me.GetType) & " WHERE " & where & " LIMIT 1", conn, trn, valores)
                Using rd = cmd.ExecuteReader
                    If Not rd.Read Then Return False
                    Leer(rd)
                    Return True
                End Using
            End Using
        End Function

        ''' <summary>Lee la primera fila cuyas columnas tienen los valores dados (columna, valor, columna, valor...).</summary>
        Protected Function FillBy(conn As MySqlConnection, ParamArray columnasYValores() As Object) As Boolean
            Dim where As New List(Of String)
            Dim vals As New List(Of Object)
            For i = 0 To columnasYValores.Length - 1 Step 2
                where.Add("`" & CStr(columnasYValores(i)) & "` = @p" & vals.Count)
                vals.Add(columnasYValores(i + 1))
            Next
            Return FillWhere(conn, Nothing, String.Join(" AND ", where), vals.ToArray)
        End Function

        ''' <summary>Las filas de T que cumplen la condición (vacía = todas; puede terminar en ORDER BY).</summary>
        Public Shared Function FillListWhere(Of T As {ClsEntidadAbstract, New})(conn As MySqlConnection, where As String, ParamArray valores() As Object) As List(Of T)
            If conn Is Nothing Then conn = ClsVariablesSesion.Instancia.getConn
            Dim sql = SelectBase(GetType(T))
            If Not String.IsNullOrWhiteSpace(where) Then
                sql &= If(where.TrimStart.StartsWith("ORDER BY", StringComparison.OrdinalIgnoreCase), " ", " WHERE ") & where
            End If
            Dim lst As New List(Of T)
            Using cmd = Comando(sql, conn, ClsVariablesSesion.Instancia.getTrnActiva, valores)
                Using rd = cmd.ExecuteReader
                    While rd.Read
                        Dim e As New T
                        e.Leer(rd)
                        lst.Add(e)
                    End While
                End Using
            End Using
            Return lst
        End Function

        ''' <summary>Las filas de T cuyas columnas tienen los valores dados (columna, valor, ...); un valor lista es IN.</summary>
        Public Shared Function FillListBy(Of T As {ClsEntidadAbstract, New})(conn As MySqlConnection, ParamArray columnasYValores() As Object) As List(Of T)
            Dim where As New List(Of String)
            Dim vals As New List(Of Object)
            For i = 0 To columnasYValores.Length - 1 Step 2
                Dim v = columnasYValores(i + 1)
                If TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String Then
                    where.Add("`" & CStr(columnasYValores(i)) & "` IN (@p" & vals.Count & ")")
                Else
                    where.Add("`" & CStr(columnasYValores(i)) & "` = @p" & vals.Count)
                End If
                vals.Add(v)
            Next
            Return FillListWhere(Of T)(conn, String.Join(" AND ", where) & " ORDER BY id", vals.ToArray)
        End Function

        ''' <summary>Todas las filas de T.</summary>
        Public Shared Function FillListAll(Of T As {ClsEntidadAbstract, New})(conn As MySqlConnection) As List(Of T)
            Return FillListWhere(Of T)(conn, "ORDER BY id")
        End Function
#End Region

#Region "Escritura"
        ''' <summary>Inserta la fila (y las de la herencia), asigna y devuelve el id nuevo.</summary>
        Public Overridable Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            Dim ts = Tablas(Me.GetType)
            For i = 0 To ts.Count - 1
                Dim cols As New List(Of String)
                Dim vals As New List(Of Object)
                If i > 0 Then cols.Add("id") : vals.Add(id)
                For Each p In ts(i).Columnas
                    cols.Add(p.Name)
                    vals.Add(p.GetValue(Me))
                Next
                Dim sql = "INSERT INTO `" & ts(i).Nombre & "` (" & String.Join(", ", cols.Select(Function(c) "`" & c & "`")) & ") VALUES (" &
                          String.Join(", ", Enumerable.Range(0, cols.Count).Select(Function(k) "@p" & k)) & ")"
                Using cmd = Comando(sql, conn, trn, vals.ToArray)
                    cmd.ExecuteNonQuery()
                    If i = 0 Then id = CInt(cmd.LastInsertedId)
                End Using
            Next
            EstadoFila = EstadoFilaEnum.Modificado
            Return id
        End Function

        ''' <summary>Guarda las columnas de la fila de su id.</summary>
        Public Overridable Sub Update(conn As MySqlConnection, trn As MySqlTransaction)
            For Each t In Tablas(Me.GetType)
                Dim vals As New List(Of Object) From {id}
                Dim sets As New List(Of String)
                For Each p In t.Columnas
                    sets.Add("`" & p.Name & "` = @p" & vals.Count)
                    vals.Add(p.GetValue(Me))
                Next
                If sets.Count = 0 Then Continue For
                Using cmd = Comando("UPDATE `" & t.Nombre & "` SET " & String.Join(", ", sets) & " WHERE id = @p0", conn, trn, vals.ToArray)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        ''' <summary>Según EstadoFila: "D" borra, "N" (o sin id) inserta, si no actualiza. Devuelve el id.</summary>
        Public Overridable Function InsertUpdate(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            If EstadoFila = EstadoFilaEnum.Borrado Then
                If id > 0 Then Delete(conn, trn)
            ElseIf id <= 0 OrElse EstadoFila = EstadoFilaEnum.Nuevo Then
                Insert(conn, trn)
            Else
                Update(conn, trn)
            End If
            Return id
        End Function

        ''' <summary>Borra la fila (y las de la herencia).</summary>
        Public Overridable Sub Delete(conn As MySqlConnection, trn As MySqlTransaction)
            Dim ts = Tablas(Me.GetType)
            For i = ts.Count - 1 To 0 Step -1
                Using cmd = Comando("DELETE FROM `" & ts(i).Nombre & "` WHERE id = @p0", conn, trn, New Object() {id})
                    cmd.ExecuteNonQuery()
                End Using
            Next
            EstadoFila = EstadoFilaEnum.Borrado
        End Sub
#End Region

#Region "Relaciones"
        ''' <summary>La columna de nombre dado, sin distinguir mayúsculas (como el lenguaje).</summary>
        Private Shared Function Propiedad(tipo As Type, nombre As String) As PropertyInfo
            Return tipo.GetProperty(nombre, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        End Function

        ''' <summary>La entidad que apunta la columna fkColumna, leída una vez; sin valor, una nueva.</summary>
        Protected Function Ref(Of T As {ClsEntidadAbstract, New})(fkColumna As String, <CallerMemberName> Optional nombre As String = "") As T
            Dim fk = CInt(Propiedad(Me.GetType, fkColumna).GetValue(Me))
            Dim o As Object = Nothing
            If _relaciones.TryGetValue(nombre, o) AndAlso o IsNot Nothing Then
                Dim c = DirectCast(o, T)
                If c.id = fk OrElse fk = 0 Then Return c
            End If
            Dim e As New T
            If fk <> 0 Then e.Fill(fk, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
            _relaciones(nombre) = e
            Return e
        End Function

        ''' <summary>Asigna la entidad relacionada y su id a la columna fkColumna.</summary>
        Protected Sub SetRef(Of T As ClsEntidadAbstract)(fkColumna As String, valor As T, <CallerMemberName> Optional nombre As String = "")
            _relaciones(nombre) = valor
            If valor IsNot Nothing AndAlso fkColumna IsNot Nothing Then Propiedad(Me.GetType, fkColumna).SetValue(Me, valor.id)
        End Sub

        ''' <summary>Las filas de T cuya columna fkColumna apunta a esta entidad, leídas una vez.</summary>
        Protected Function RefList(Of T As {ClsEntidadAbstract, New})(fkColumna As String, <CallerMemberName> Optional nombre As String = "") As List(Of T)
            Dim o As Object = Nothing
            If _relaciones.TryGetValue(nombre, o) AndAlso o IsNot Nothing Then Return DirectCast(o, List(Of T))
            Dim l = If(id = 0, New List(Of T), FillListBy(Of T)(ClsVariablesSesion.Instancia.getConn, fkColumna, id))
            _relaciones(nombre) = l
            Return l
        End Function

        ''' <summary>La fila de T cuya columna fkColumna apunta a esta entidad (relación uno a uno), leída una vez; sin ella, una nueva que apunta aquí.</summary>
        Protected Function RefHijo(Of T As {ClsEntidadAbstract, New})(fkColumna As String, <CallerMemberName> Optional nombre As String = "") As T
            Dim o As Object = Nothing
            If _relaciones.TryGetValue(nombre, o) AndAlso o IsNot Nothing Then Return DirectCast(o, T)
            Dim e = If(id = 0, Nothing, FillListBy(Of T)(ClsVariablesSesion.Instancia.getConn, fkColumna, id).FirstOrDefault)
            If e Is Nothing Then
                e = New T
                Propiedad(GetType(T), fkColumna).SetValue(e, id)
            End If
            _relaciones(nombre) = e
            Return e
        End Function

        ''' <summary>Una lista calculada una vez por la función dada.</summary>
        Protected Function Cache(Of T)(cargar As Func(Of T), <CallerMemberName> Optional nombre As String = "") As T
            Dim o As Object = Nothing
            If _relaciones.TryGetValue(nombre, o) AndAlso o IsNot Nothing Then Return DirectCast(o, T)
            Dim v = cargar()
            _relaciones(nombre) = v
            Return v
        End Function

        ''' <summary>Guarda una relación (Nothing hace que se vuelva a leer).</summary>
        Protected Sub SetCache(valor As Object, <CallerMemberName> Optional nombre As String = "")
            _relaciones(nombre) = valor
        End Sub
#End Region

#Region "Copias y adicionales"
        ''' <summary>Copia de las columnas y de las relaciones ya leídas (las mismas entidades; cada lista, en una lista propia).</summary>
        Public Function Clone() As Object
            Dim c = DirectCast(MemberwiseClone(), ClsEntidadAbstract)
            c._relaciones = New Dictionary(Of String, Object)
            For Each kv In _relaciones
                Dim v = kv.Value
                If TypeOf v Is IList AndAlso v.GetType.IsGenericType Then v = Activator.CreateInstance(v.GetType, v)
                c._relaciones(kv.Key) = v
            Next
            Return c
        End Function

        ''' <summary>Copia profunda: también copia las entidades y listas relacionadas ya leídas.</summary>
        Public Function CloneAll() As Object
            Return CloneAll(New Dictionary(Of Object, Object))
        End Function

        ''' <summary>Una entidad que se alcanza de nuevo (la línea que apunta a su factura) toma la copia ya hecha.</summary>
        Private Function CloneAll(copias As Dictionary(Of Object, Object)) As Object
            Dim hecha As Object = Nothing
            If copias.TryGetValue(Me, hecha) Then Return hecha
            Dim c = DirectCast(MemberwiseClone(), ClsEntidadAbstract)
            copias(Me) = c
            c._relaciones = New Dictionary(Of String, Object)
            For Each kv In _relaciones
                Dim v = kv.Value
                If TypeOf v Is ClsEntidadAbstract Then
                    v = DirectCast(v, ClsEntidadAbstract).CloneAll(copias)
                ElseIf TypeOf v Is IList AndAlso v.GetType.IsGenericType Then
                    Dim nueva = DirectCast(Activator.CreateInstance(v.GetType), IList)
                    For Each elem In DirectCast(v, IList)
                        nueva.Add(If(TypeOf elem Is ClsEntidadAbstract, DirectCast(elem, ClsEntidadAbstract).CloneAll(copias), elem))
                    Next
                    v = nueva
                End If
                c._relaciones(kv.Key) = v
            Next
            Return c
        End Function

        Private Function LeerAdicionales() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each par In If(adicionales, "").Split(","c)
                Dim i = par.IndexOf("="c)
                If i > 0 Then d(par.Substring(0, i).Trim) = par.Substring(i + 1).Replace("%2C", ",").Replace("%25", "%")
            Next
            Return d
        End Function

        Public Sub setAdicional(clave As String, valor As Object)
            Dim d = LeerAdicionales()
            d(clave) = If(valor Is Nothing, "", Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture))
            ' La coma separa los pares: dentro de un valor se guarda como %2C (y el % como %25), y se lee como era.
            adicionales = String.Join(",", d.Select(Function(kv) kv.Key & "=" & kv.Value.Replace("%", "%25").Replace(",", "%2C")))
        End Sub

        ''' <summary>El valor adicional de la clave, o "" si no está.</summary>
        Public Function getAdicional(clave As String) As String
            Dim v As String = Nothing
            Return If(LeerAdicionales.TryGetValue(clave, v), v, "")
        End Function

        ''' <summary>Si el valor de la clave (valores separados por |) incluye el valor dado.</summary>
        Public Function hasAdicional(clave As String, valor As String) As Boolean
            Return getAdicional(clave).Split("|"c).Any(Function(s) String.Equals(s.Trim, valor, StringComparison.OrdinalIgnoreCase))
        End Function
#End Region

    End Class

End Namespace
