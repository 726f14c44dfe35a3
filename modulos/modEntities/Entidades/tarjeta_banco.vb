Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_banco
    Inherits TablaDB.ClsEntidadAbstract

End Class
