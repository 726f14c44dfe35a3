Imports MySql.Data.MySqlClient

Partial Public Class comision_lista_precio
    Inherits TablaDB.ClsEntidadAbstract

End Class
