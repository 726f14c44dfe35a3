Imports MySql.Data.MySqlClient

Partial Public Class orden_entrega
    Inherits TablaDB.ClsEntidadAbstract

End Class
