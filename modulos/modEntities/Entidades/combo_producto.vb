Imports MySql.Data.MySqlClient

Partial Public Class combo_producto
    Inherits TablaDB.ClsEntidadAbstract

End Class
