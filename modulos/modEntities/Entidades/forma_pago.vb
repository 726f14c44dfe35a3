Imports MySql.Data.MySqlClient

Partial Public Class forma_pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    Public Property cuenta_id As Integer
    Public Property nombre As String
    Public Property tipo As String
End Class
