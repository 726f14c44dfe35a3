Imports MySql.Data.MySqlClient

Partial Public Class preorden_entrega_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
