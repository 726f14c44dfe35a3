Imports MySql.Data.MySqlClient

Partial Public Class recibo_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
