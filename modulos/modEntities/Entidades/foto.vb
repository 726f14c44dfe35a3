Imports MySql.Data.MySqlClient

Partial Public Class foto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property foto As Byte()
    Public Property fotoReal As Byte()
    Public Property presupuesto_id As Integer
    Public Property producto_id As Integer
    Public Property rubro_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicNombreArchivo As String
        Get
            Return getAdicional("nombre_archivo")
        End Get
        Set(value As String)
            setAdicional("nombre_archivo", value)
        End Set
    End Property
    Public Function FillByfoto(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>Las fotos de los productos dados (la fecha no filtra: las fotos no la guardan).</summary>
    Public Shared Function FillListByProductoIds(ids As List(Of Integer), conn As MySqlConnection, desde As Date) As List(Of foto)
        If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of foto)
        Return FillListBy(Of foto)(conn, "producto_id", ids)
    End Function

    ''' <summary>El archivo (PDF...) por guardar en la foto.</summary>
    <TablaDB.NoColumna> Public Property vArchivoAGuardar As Byte()

End Class
