Imports MySql.Data.MySqlClient

Partial Public Class trabajo_precio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property moneda_id As Integer
    Public Property precio As Decimal
    Public Property Cuenta As cuenta
        Get
            ' Follows cuenta_id. moneda_id has no matching reference, so only the account resolves
            ' to an entity.
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Decimal columns pass through Convert.ChangeType with the invariant culture when read.
    ''' </summary>
    Public Property costo As Decimal
    Public Property cuenta_id As Integer
    Public Property marca As String
    Public Property nro_trabajo As Integer
    Public Property precio_vta As Decimal
    Public Property descripcion As String
End Class
