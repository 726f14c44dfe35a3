Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo
    Inherits TablaDB.ClsEntidadAbstract

End Class
