Imports MySql.Data.MySqlClient

Partial Public Class movimiento_tipo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String

    ''' <summary>El id del tipo EGRESO; lo crea si no existe.</summary>
    Public Shared ReadOnly Property Egreso As Integer
        Get
            ' Looks up the row named EGRESO on every read and keeps nothing. On a miss it inserts
            ' one through the session connection and active transaction, and returns what Insert
            ' gives back as the id.
            Dim t = FillListBy(Of movimiento_tipo)(Nothing, "nombre", "EGRESO").FirstOrDefault
            If t IsNot Nothing Then Return t.id
            t = New movimiento_tipo With {.nombre = "EGRESO"}
            Return t.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
        End Get
    End Property
End Class
