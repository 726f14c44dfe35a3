Imports MySql.Data.MySqlClient

''' <summary>Registro de una operación hecha por un usuario.</summary>
Partial Public Class log
    Inherits TablaDB.ClsEntidadAbstract

End Class
