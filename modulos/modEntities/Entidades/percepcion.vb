Imports MySql.Data.MySqlClient

Partial Public Class percepcion
    Inherits TablaDB.ClsEntidadAbstract

End Class
