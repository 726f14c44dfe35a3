Imports MySql.Data.MySqlClient

Partial Public Class combo
    Inherits TablaDB.ClsEntidadAbstract

End Class
