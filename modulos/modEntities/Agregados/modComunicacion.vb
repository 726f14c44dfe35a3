Imports MySql.Data.MySqlClient

Partial Public Class salutacion
    ''' <summary>Asunto y texto del mail de la plantilla.</summary>
    Public Property asunto As String
    Public Property texto As String
End Class

Partial Public Class comunicacion_linea
    Public Shared Function FillListByEntidad(entidadId As Integer, conn As MySqlConnection) As List(Of comunicacion_linea)
        Return FillListBy(Of comunicacion_linea)(conn, "entidad_id", entidadId)
    End Function
End Class
