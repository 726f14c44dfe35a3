Imports MySql.Data.MySqlClient

Partial Public Class promocion_linea_combinable
    Inherits TablaDB.ClsEntidadAbstract

End Class
