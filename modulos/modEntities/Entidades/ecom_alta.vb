Imports MySql.Data.MySqlClient

Partial Public Class ecom_alta
    Inherits TablaDB.ClsEntidadAbstract

End Class
