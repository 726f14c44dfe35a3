Imports MySql.Data.MySqlClient

Partial Public Class servicio_precio_historico
    Inherits TablaDB.ClsEntidadAbstract

End Class
