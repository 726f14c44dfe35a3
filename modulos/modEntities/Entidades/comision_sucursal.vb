Imports MySql.Data.MySqlClient

Partial Public Class comision_sucursal
    Inherits TablaDB.ClsEntidadAbstract

End Class
