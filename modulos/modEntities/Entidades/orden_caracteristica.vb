Imports MySql.Data.MySqlClient

Partial Public Class orden_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Links a caracteristica to an orden, with the starting observation text and the id of the
    ''' usuario who started it.
    ''' </summary>
    Public Property caracteristica_id As Integer
    Public Property observacion_inicio As String
    Public Property orden_id As Integer
    Public Property usuario_inicio_id As Integer
End Class
