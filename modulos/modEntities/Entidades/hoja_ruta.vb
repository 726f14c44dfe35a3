Imports MySql.Data.MySqlClient

Partial Public Class hoja_ruta
    Inherits TablaDB.ClsEntidadAbstract

End Class
