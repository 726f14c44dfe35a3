Imports MySql.Data.MySqlClient

Partial Public Class comision_comision_condicion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Link row joining a commission and a condition. comision_condicion lists these rows by
    ''' condition id.
    ''' </summary>
    Public Property comision_condicion_id As Integer
    Public Property comision_id As Integer
End Class
