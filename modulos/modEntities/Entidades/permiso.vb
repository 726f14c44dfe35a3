Imports MySql.Data.MySqlClient

''' <summary>Un permiso: una acción o una pantalla que se concede a los usuarios por su nombre.</summary>
Partial Public Class permiso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property descripcion As String

    ''' <summary>El permiso de ese nombre, o Nothing si no existe.</summary>
    Public Shared Function FillByNombre(nombre As String, conn As MySqlConnection) As permiso
        Dim p As New permiso
        Return If(p.FillBy(conn, "nombre", nombre), p, Nothing)
    End Function
End Class
