Imports MySql.Data.MySqlClient

Partial Public Class orden_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    ''' <summary>
    ''' The property names drop the underscore of their keys: PresupuestoLinea reads
    ''' presupuesto_linea_id and PromocionLinea reads promocion_linea_id.
    ''' </summary>
    Public Property PresupuestoLinea As presupuesto_linea
        Get
            Return Ref(Of presupuesto_linea)(NameOf(presupuesto_linea_id))
        End Get
        Set(value As presupuesto_linea)
            SetRef(NameOf(presupuesto_linea_id), value)
        End Set
    End Property
    Public Property presupuesto_linea_id As Integer
    Public Property PromocionLinea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    ''' <summary>
    ''' producto_stk_id is the key behind Producto_stk further down.
    ''' </summary>
    Public Property producto_stk_id As Integer
    Public Property promocion_linea_id As Integer
    Public Property tipo As String
    ''' <summary>
    ''' Stored as an integer; vAnulado treats any nonzero value, not only 1, as annulled.
    ''' </summary>
    Public Property anulado As Integer

    Public ReadOnly Property vAnulado As Boolean
        Get
            Return anulado <> 0
        End Get
    End Property

    ''' <summary>La cantidad por el precio pactado, menos la bonificación: lo que la línea de factura cobra.</summary>
    Public ReadOnly Property vSubTotal As Decimal
        Get
            ' bonificacion is subtracted as an amount, not a percentage, and nothing is rounded.
            ' For example, cantidad 3 at precio_pactado 100 with bonificacion 20 gives 280.
            Return cantidad * precio_pactado - bonificacion
        End Get
    End Property

    Public Property descripcion As String
    Public Property bonificacion As Decimal
    Public Property Producto_stk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property

    ''' <summary>
    ''' Within this class, read only by vSubTotal, together with cantidad and bonificacion.
    ''' </summary>
    Public Property precio_pactado As Decimal

End Class
