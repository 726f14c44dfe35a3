Imports MySql.Data.MySqlClient

Partial Public Class banco_sucursal_cuenta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cuenta_id As Integer
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property

    ''' <summary>El proveedor dueño de la cuenta (transferencias cruzadas); 0 si es propia.</summary>
    Public Property proveedor_id As Integer
End Class
