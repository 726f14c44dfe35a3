Imports MySql.Data.MySqlClient

Partial Public Class pago_retencion
    Inherits TablaDB.ClsEntidadAbstract

End Class
