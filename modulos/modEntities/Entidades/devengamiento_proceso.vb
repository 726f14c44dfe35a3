Imports MySql.Data.MySqlClient

Partial Public Class devengamiento_proceso
    Inherits TablaDB.ClsEntidadAbstract

End Class
