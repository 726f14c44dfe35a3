Imports MySql.Data.MySqlClient

Partial Public Class presupuesto_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
