Imports MySql.Data.MySqlClient

Partial Public Class comision_rubro
    Inherits TablaDB.ClsEntidadAbstract

End Class
