Imports MySql.Data.MySqlClient

Partial Public Class presupuesto_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
