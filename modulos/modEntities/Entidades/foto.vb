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

End Class
