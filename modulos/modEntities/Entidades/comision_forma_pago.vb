Imports MySql.Data.MySqlClient

Partial Public Class comision_forma_pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Forma_pago As forma_pago
        Get
            ' Resolves the forma_pago by forma_pago_id. comision.lstComisionFormaPago gathers
            ' these rows by comision_id.
            Return Ref(Of forma_pago)(NameOf(forma_pago_id))
        End Get
        Set(value As forma_pago)
            SetRef(NameOf(forma_pago_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property forma_pago_id As Integer
End Class
