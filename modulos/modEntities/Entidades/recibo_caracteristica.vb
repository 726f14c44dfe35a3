Imports MySql.Data.MySqlClient

Partial Public Class recibo_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
