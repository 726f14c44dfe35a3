Imports MySql.Data.MySqlClient

Partial Public Class menu
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The text of the menu and the id of the servicio it is linked to.
    ''' </summary>
    Public Property descripcion As String
    Public Property servicio_id As Integer

End Class
