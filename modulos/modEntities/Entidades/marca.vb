Imports MySql.Data.MySqlClient

Partial Public Class marca
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
    ''' <summary>
    ''' Forwards to the base Fill for this id and connection, returning its Boolean unchanged.
    ''' </summary>
    Public Function FillByMarca(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
