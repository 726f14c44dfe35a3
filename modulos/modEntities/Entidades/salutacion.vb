Imports MySql.Data.MySqlClient

Partial Public Class salutacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
