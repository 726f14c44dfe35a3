Imports MySql.Data.MySqlClient

Partial Public Class presupuesto
    Inherits TablaDB.ClsEntidadAbstract

End Class
