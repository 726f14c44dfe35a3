Imports MySql.Data.MySqlClient

Partial Public Class equipo_estado_operacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
