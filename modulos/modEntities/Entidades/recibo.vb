Imports MySql.Data.MySqlClient

Partial Public Class recibo
    Inherits TablaDB.ClsEntidadAbstract

End Class
