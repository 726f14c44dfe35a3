Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo_historico
    Inherits TablaDB.ClsEntidadAbstract

End Class
