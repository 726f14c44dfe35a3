Imports MySql.Data.MySqlClient

Partial Public Class cred_deb
    Inherits TablaDB.ClsEntidadAbstract

End Class
