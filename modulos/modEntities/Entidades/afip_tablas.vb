Imports MySql.Data.MySqlClient

Partial Public Class afip_tablas
    Inherits TablaDB.ClsEntidadAbstract

End Class
