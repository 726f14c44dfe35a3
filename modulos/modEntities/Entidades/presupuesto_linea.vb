Imports MySql.Data.MySqlClient

Partial Public Class presupuesto_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' One line of a quote. A line can point to a product, a service, a job price or a promotion
    ''' line, each through its own id. The line is tied back to its quote by presupuesto_id. Invoice
    ''' lines and work orders made from it are found by presupuesto_linea_id. The line total is
    ''' computed here with the same formula presupuesto.vPrecioTotal uses. The display order is kept
    ''' as an adicional value, not in a column.
    ''' </summary>
    Public Property presupuesto_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property PromocionLinea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property
    Public Property TrabajoPrecio As trabajo_precio
        Get
            Return Ref(Of trabajo_precio)(NameOf(trabajo_precio_id))
        End Get
        Set(value As trabajo_precio)
            SetRef(NameOf(trabajo_precio_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property descripcion As String
    Public Property descuento As Decimal
    ''' <summary>
    ''' Returns the invoice lines whose presupuesto_linea_id points to this quote line.
    ''' </summary>
    Public Property lstFacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("presupuesto_linea_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lstOrdenTrabajo As List(Of orden_trabajo)
        Get
            ' Returns the work orders created from this line, matched on presupuesto_linea_id.
            Return RefList(Of orden_trabajo)("presupuesto_linea_id")
        End Get
        Set(value As List(Of orden_trabajo))
            SetCache(value)
        End Set
    End Property
    Public Property moneda_id As Integer
    Public Property precio As Decimal
    Public Property producto_id As Integer
    Public Property promocion_linea_id As Integer
    Public Property trabajo_precio_id As Integer
    ''' <summary>
    ''' An extra integer with no navigation property or logic here, so nothing in this class reads
    ''' or sets it.
    ''' </summary>
    Public Property GroupPromLinId As Integer
    Public Property Presupuesto As presupuesto
        Get
            Return Ref(Of presupuesto)(NameOf(presupuesto_id))
        End Get
        Set(value As presupuesto)
            SetRef(NameOf(presupuesto_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property contrato_id As Integer
    Public Property servicio_id As Integer
    <TablaDB.NoColumna>
    Public Property vOrdenAdic As Integer
        Get
            ' Val reads the leading number of the stored text. An empty or non-numeric value gives
            ' 0, and "3a" gives 3. CInt rounds a fraction to the even integer, so "2.5" becomes 2.
            Return CInt(Val(getAdicional("orden")))
        End Get
        Set(value As Integer)
            setAdicional("orden", value)
        End Set
    End Property
    Public Function FillBypresupuesto_linea(id As Integer, conn As MySqlConnection) As Boolean
        ' Loads this line by id through the base Fill.
        Return Fill(id, conn)
    End Function

    ''' <summary>Precio por cantidad, menos el descuento de la línea.</summary>
    Public ReadOnly Property vTotalLinea As Decimal
        Get
            ' For example, 3 × 10 − 5 gives 25. descuento is subtracted once for the whole line,
            ' not per unit.
            Return cantidad * precio - descuento
        End Get
    End Property
    ''' <summary>El código de barras del producto de la línea ("" si no es de producto).</summary>
    Public ReadOnly Property v_Codigo As String
        Get
            ' Producto is only resolved when producto_id is positive. Lines for a service or job
            ' price, with producto_id 0, return "" without a lookup.
            Return If(producto_id > 0, Producto.cod_bar, "")
        End Get
    End Property

End Class
