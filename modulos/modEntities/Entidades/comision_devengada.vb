Imports MySql.Data.MySqlClient

Partial Public Class comision_devengada
    Inherits TablaDB.ClsEntidadAbstract

End Class
