Imports MySql.Data.MySqlClient

Partial Public Class moneda
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property simbolo As String
    Public Property cotizacion As Decimal = 1

    Public Function FillBymoneda(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
