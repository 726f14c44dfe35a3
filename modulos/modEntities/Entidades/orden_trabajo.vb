Imports MySql.Data.MySqlClient

Partial Public Class orden_trabajo
    Inherits TablaDB.ClsEntidadAbstract

End Class
