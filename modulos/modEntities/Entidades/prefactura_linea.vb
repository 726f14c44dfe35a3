Imports MySql.Data.MySqlClient

Partial Public Class prefactura_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
