Imports MySql.Data.MySqlClient

Partial Public Class propiedad
    Inherits TablaDB.ClsEntidadAbstract

End Class
