Imports MySql.Data.MySqlClient

Partial Public Class fiscal_lote
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fecha_apertura As Date
    Public Property fiscal_id As Integer
    Public Property nro_lote As Integer
    Public Property usuario_id As Integer
    ''' <summary>
    ''' Date is non-nullable, so open lots are found through the IS NULL test in SQL rather than
    ''' through this value.
    ''' </summary>
    Public Property fecha_cierre As Date

End Class
