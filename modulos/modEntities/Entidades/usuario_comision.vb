Imports MySql.Data.MySqlClient

Partial Public Class usuario_comision
    Inherits TablaDB.ClsEntidadAbstract

End Class
