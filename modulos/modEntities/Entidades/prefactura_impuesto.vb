Imports MySql.Data.MySqlClient

Partial Public Class prefactura_impuesto
    Inherits TablaDB.ClsEntidadAbstract

End Class
