Imports MySql.Data.MySqlClient

Partial Public Class salutacion_plantilla
    Inherits TablaDB.ClsEntidadAbstract

    Public Property activo As Boolean = True

End Class
