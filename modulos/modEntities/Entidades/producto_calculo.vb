Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property importe As Decimal
    Public Property moneda_id As Integer
    Public Property producto_id As Integer
    Public Property tipo_producto_calculo_id As Integer
    Public Property Tipo_Producto_Calculo As tipo_producto_calculo
        Get
            Return Ref(Of tipo_producto_calculo)(NameOf(tipo_producto_calculo_id))
        End Get
        Set(value As tipo_producto_calculo)
            SetRef(NameOf(tipo_producto_calculo_id), value)
        End Set
    End Property
    Public Property empresa_id As Integer
    Public Property proveedor_id As Integer
End Class
