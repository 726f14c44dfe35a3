Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cupon_gastos
    Inherits TablaDB.ClsEntidadAbstract

End Class
