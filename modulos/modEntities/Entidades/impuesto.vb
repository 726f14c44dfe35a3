Imports MySql.Data.MySqlClient

Partial Public Class impuesto
    Inherits TablaDB.ClsEntidadAbstract

End Class
