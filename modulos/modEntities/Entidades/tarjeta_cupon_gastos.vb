Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cupon_gastos
    Inherits TablaDB.ClsEntidadAbstract

    Public Property tarjeta_percepcion_id As Integer
    Public Property pago_tarjeta_id As Integer
    Public Property Tarjeta_Percepcion As tarjeta_percepcion
        Get
            ' Names the key column with a literal instead of NameOf, so renaming
            ' tarjeta_percepcion_id needs these strings updated too. Ref looks the column up
            ' ignoring case.
            Return Ref(Of tarjeta_percepcion)("tarjeta_percepcion_id")
        End Get
        Set(value As tarjeta_percepcion)
            SetRef("tarjeta_percepcion_id", value)
        End Set
    End Property
    Public Property descripcion As String
    Public Property importe As Decimal
    Public Property porcentaje As Decimal
End Class
