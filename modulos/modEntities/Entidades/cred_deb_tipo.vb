Imports MySql.Data.MySqlClient

Partial Public Class cred_deb_tipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
