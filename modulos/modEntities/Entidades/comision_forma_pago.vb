Imports MySql.Data.MySqlClient

Partial Public Class comision_forma_pago
    Inherits TablaDB.ClsEntidadAbstract

End Class
