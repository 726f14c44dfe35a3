Imports MySql.Data.MySqlClient

Partial Public Class vehiculo_estado_presupuesto
    Inherits TablaDB.ClsEntidadAbstract

End Class
