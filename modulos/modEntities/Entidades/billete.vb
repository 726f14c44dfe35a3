Imports MySql.Data.MySqlClient

Partial Public Class billete
    Inherits TablaDB.ClsEntidadAbstract

End Class
