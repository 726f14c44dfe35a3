Imports MySql.Data.MySqlClient

Partial Public Class prefactura
    Inherits TablaDB.ClsEntidadAbstract

End Class
