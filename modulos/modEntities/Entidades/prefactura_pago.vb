Imports MySql.Data.MySqlClient

Partial Public Class prefactura_pago
    Inherits TablaDB.ClsEntidadAbstract

End Class
