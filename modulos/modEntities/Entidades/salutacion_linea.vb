Imports MySql.Data.MySqlClient

Partial Public Class salutacion_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
