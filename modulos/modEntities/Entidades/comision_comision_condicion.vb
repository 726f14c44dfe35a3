Imports MySql.Data.MySqlClient

Partial Public Class comision_comision_condicion
    Inherits TablaDB.ClsEntidadAbstract

End Class
