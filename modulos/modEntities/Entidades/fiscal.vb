Imports MySql.Data.MySqlClient

Partial Public Class fiscal
    Inherits TablaDB.ClsEntidadAbstract

End Class
