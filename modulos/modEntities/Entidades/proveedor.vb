Imports MySql.Data.MySqlClient

Partial Public Class proveedor
    Inherits TablaDB.ClsEntidadAbstract

End Class
