Imports MySql.Data.MySqlClient

Partial Public Class factura_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    Public Property caracteristica_id As Integer
    Public Property factura_id As Integer
    ''' <summary>
    ''' inicio and fin each carry their own observation and user id, so the opening and the closing
    ''' are recorded separately.
    ''' </summary>
    Public Property fin As Date
    Public Property inicio As Date
    Public Property observacion_fin As String
    Public Property observacion_inicio As String
    Public Property usuario_fin_id As Integer
    Public Property usuario_inicio_id As Integer
End Class
