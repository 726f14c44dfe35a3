Imports MySql.Data.MySqlClient

Partial Public Class rubro
    Inherits TablaDB.ClsEntidadAbstract

End Class
