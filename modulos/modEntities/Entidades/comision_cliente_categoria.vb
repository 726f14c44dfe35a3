Imports MySql.Data.MySqlClient

Partial Public Class comision_cliente_categoria
    Inherits TablaDB.ClsEntidadAbstract

End Class
