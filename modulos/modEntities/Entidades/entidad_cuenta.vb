Imports MySql.Data.MySqlClient

Partial Public Class entidad_cuenta
    Inherits TablaDB.ClsEntidadAbstract

End Class
