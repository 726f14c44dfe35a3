Imports MySql.Data.MySqlClient

Partial Public Class prepago_vale
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cuotas As Integer
    Public Property entidad_id As Integer
    Public Property prefactura_pago_id As Integer
End Class
