Imports MySql.Data.MySqlClient

Partial Public Class planes_financiacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
