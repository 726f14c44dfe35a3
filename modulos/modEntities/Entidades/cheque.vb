Imports MySql.Data.MySqlClient

Partial Public Class cheque
    Inherits TablaDB.ClsEntidadAbstract

End Class
