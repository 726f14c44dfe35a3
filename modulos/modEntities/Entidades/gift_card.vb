Imports MySql.Data.MySqlClient

Partial Public Class gift_card
    Inherits TablaDB.ClsEntidadAbstract

    Public Property codigo As String
    Public Property estado As String
    Public Property fechahora As Date
    Public Property importe_inicial As Decimal
    Public Property saldo As Decimal
    Public Function FillBygift_card(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
