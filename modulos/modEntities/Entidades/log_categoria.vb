Imports MySql.Data.MySqlClient

Partial Public Class log_categoria
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The category text; log rows also keep their own Log_categoria string.
    ''' </summary>
    Public Property descripcion As String
End Class
