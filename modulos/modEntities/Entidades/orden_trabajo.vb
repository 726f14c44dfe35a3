Imports MySql.Data.MySqlClient

Partial Public Class orden_trabajo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    ''' <summary>
    ''' Each reference here is tied to its id property by NameOf. Renaming presupuesto_linea_id,
    ''' orden_id or trabajo_precio_id therefore updates the key with it.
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
    Public Property trabajo_precio_id As Integer
    Public Property Orden As orden
        Get
            Return Ref(Of orden)(NameOf(orden_id))
        End Get
        Set(value As orden)
            SetRef(NameOf(orden_id), value)
        End Set
    End Property
    ''' <summary>
    ''' The property is named PromocionLineaCliente but its type is promocion_linea. It reads
    ''' promocion_linea_cliente_id, not a promocion_linea_id column, which this class does not have.
    ''' </summary>
    Public Property PromocionLineaCliente As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_cliente_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_cliente_id), value)
        End Set
    End Property
    Public Property Trabajo_precio As trabajo_precio
        Get
            Return Ref(Of trabajo_precio)(NameOf(trabajo_precio_id))
        End Get
        Set(value As trabajo_precio)
            SetRef(NameOf(trabajo_precio_id), value)
        End Set
    End Property
    ''' <summary>
    ''' An integer, read through vAnulado as annulled for any nonzero value, the same rule as
    ''' orden_producto_stk.
    ''' </summary>
    Public Property anulado As Integer
    Public Property promocion_linea_cliente_id As Integer
    Public ReadOnly Property vAnulado As Boolean
        Get
            Return anulado <> 0
        End Get
    End Property

End Class
