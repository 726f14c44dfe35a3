Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cobro
    Inherits TablaDB.ClsEntidadAbstract

    Public Property activo As Boolean
    Public Property cuota As Integer
    Public Property desde As Date
    Public Property dia_cierre As String
    Public Property dia_cobro As String
    Public Property hasta As Date
    Public Property pago_dias As Integer
    Public Property plan As String
    Public Property tarjeta_id As Integer
    Public Property tipo As String
End Class
