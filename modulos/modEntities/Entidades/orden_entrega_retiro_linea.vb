Imports MySql.Data.MySqlClient

Partial Public Class orden_entrega_retiro_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
