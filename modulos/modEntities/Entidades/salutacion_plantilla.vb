Imports MySql.Data.MySqlClient

Partial Public Class salutacion_plantilla
    Inherits TablaDB.ClsEntidadAbstract

End Class
