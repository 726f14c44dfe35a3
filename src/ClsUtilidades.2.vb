Option Compare Text

Imports modEntities

''' <summary>
''' Groups a document's invoice lines into priced rows for a profit summary. Both list properties
''' create an empty list when read while unset, so callers never get Nothing back from them.
''' </summary>
Public Class ClsUtilidades
    Private _lstFacturaLinea As List(Of factura_linea)

    ''' <summary>
    ''' Assigning Nothing is allowed: the next read replaces it with a new empty list, and earlier
    ''' contents are not kept.
    ''' </summary>
    Public Property lstFacturaLinea As List(Of factura_linea)
        Get
            If _lstFacturaLinea Is Nothing Then
                _lstFacturaLinea = New List(Of factura_linea)
            End If
            Return _lstFacturaLinea
        End Get
        Set(ByVal value As List(Of factura_linea))
            _lstFacturaLinea = value
        End Set
    End Property

    Private _lstUtilidadesPresupuesto As List(Of utilidades_presupuesto)
    ''' <summary>
    ''' GetLineas neither reads nor fills this list, so it only holds what a caller assigns to it.
    ''' </summary>
    Public Property lstUtilidadesPresupuesto As List(Of utilidades_presupuesto)
        Get
            If _lstUtilidadesPresupuesto Is Nothing Then
                _lstUtilidadesPresupuesto = New List(Of utilidades_presupuesto)
            End If
            Return _lstUtilidadesPresupuesto
        End Get
        Set(ByVal value As List(Of utilidades_presupuesto))
            _lstUtilidadesPresupuesto = value
        End Set
    End Property

    ''' <summary>
    ''' Because of Option Compare Text, the "D" test ignores case, so "d" rows are excluded too.
    ''' Cost comes from the product's gross cost when the first line has a product id above zero,
    ''' and otherwise from the work price cost. Code and description are taken from the group's
    ''' first line. Every row gets its own copy of all live promotion lines in the document, not
    ''' only the promotion lines of its own group.
    ''' </summary>
    Public Function GetLineas() As List(Of utilidades_presupuesto)
        ' Lines marked "D" are left out before grouping. Lines with the same product, description,
        ' code and work price form one row, with summed quantity and subtotal.
        Dim lstUtilidades = (From l In lstFacturaLinea
                             Where l.EstadoFila <> "D"
                             Group l By producto_id = l.vProducto.id, l.vDescripcionCompleta, l.vCodigoCompleto, l.trabajo_precio_id Into g = Group
                            Select New utilidades_presupuesto With {
                                .cant = g.Sum(Function(x) x.cantidad),
                                .codigo = g.First.cod_bar,
                                .descripcion = g.First.vDescripcionCompleta,
                                .costo = If(g.First.producto_id > 0, g.First.Producto.vCostoBruto, g.First.TrabajoPrecio.costo),
                                .precioVenta = g.Sum(Function(x) x.v_Subtotal),
                                .Producto = g.First.vProducto,
                                .TrabajoPrecio = g.First.TrabajoPrecio,
                                .FactLinea = g.First,
                                .lstPromociones = lstFacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion)}).ToList


        ' Promotion rows are dropped after grouping, judged by the group's first line only.
        Return lstUtilidades.FindAll(Function(x) x.FactLinea.vEsLineaPromocion = False).ToList
    End Function

    ''' <summary>
    ''' Holds one grouped row. The read-only properties below build on each other: cost and sale
    ''' price feed profit, and profit feeds the percentage.
    ''' </summary>
    Public Class utilidades_presupuesto
        Public Property Producto As producto
        Public Property TrabajoPrecio As trabajo_precio
        Public Property cant As Decimal
        Public Property costo As Decimal
        Public Property precioVenta As Decimal
        Public Property codigo As String
        Public Property descripcion As String
        Public Property lstPromociones As List(Of factura_linea)
        Public Property FactLinea As factura_linea

        ''' <summary>
        ''' A zero cost gives 0 at once. Otherwise, for example, cost 12.5 and quantity 3 give
        ''' 37.50.
        ''' </summary>
        Public ReadOnly Property vCosto As Decimal
            Get
                ' Rounded half to even, so cost 1.005 and quantity 1 give 1.00.
                If costo <> 0 Then
                    Return Math.Round(costo * cant, 2)
                Else
                    Return 0
                End If

            End Get
        End Property

        ''' <summary>
        ''' With no promotion lines, the summed subtotal is returned unchanged. For example, a
        ''' subtotal of 100 plus surcharges of 5 and 0 gives 105.
        ''' </summary>
        Public ReadOnly Property vPrecioVta As Decimal
            Get
                If lstPromociones.Any Then
                    Dim promoAdicFact As Integer = 0
                    For Each p In lstPromociones
                        ' Adds this line's surcharge for each promotion line in the document.
                        promoAdicFact += FactLinea.vAdicPromocionFactura(p.promocion_linea_id)
                    Next
                    Return precioVenta + promoAdicFact
                Else
                    Return precioVenta
                End If

            End Get
        End Property

        ''' <summary>
        ''' This is negative when cost is above the sale price. For example, sale 120 and cost 90
        ''' give 30, while sale 80 and cost 90 give -10.
        ''' </summary>
        Public ReadOnly Property vUtilidadCosto As Decimal
            Get
                Return vPrecioVta - vCosto
            End Get
        End Property

        Public ReadOnly Property vUtilidadPorcentaje As Decimal
            Get
                ' Margin is measured on the sale price, not on cost. Sale 200 and cost 150 give
                ' 25. A zero price returns 0 instead of dividing.
                If vPrecioVta <> 0 Then
                    Return (vUtilidadCosto * 100) / vPrecioVta
                Else
                    Return 0
                End If
            End Get
        End Property

    End Class
End Class
