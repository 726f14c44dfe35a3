Imports MySql.Data.MySqlClient

Partial Public Class contrato
    Inherits TablaDB.ClsEntidadAbstract

End Class
