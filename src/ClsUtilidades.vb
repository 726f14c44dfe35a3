' Builds a profit summary from invoice lines. GetLineas groups the non-deleted lines in
' lstFacturaLinea by product, description, code and work price, producing one
' utilidades_presupuesto per group. The nested class then derives cost, sale price and margin from
' each group. Lines must be loaded into lstFacturaLinea before GetLineas is called, and the result
' is returned, not stored in lstUtilidadesPresupuesto. Text comparison makes the "D" state check
' case-insensitive.
Option Compare Text
Public Class ClsUtilidades

    Private _lstFacturaLinea As List(Of modEntities.factura_linea)
    Public Property lstFacturaLinea As List(Of modEntities.factura_linea)
        Get
            ' The list is created on first read, and again after Nothing is assigned, so callers
            ' can add to it without checking for null.
            If _lstFacturaLinea Is Nothing Then
                _lstFacturaLinea = New List(Of modEntities.factura_linea)
            End If
            Return _lstFacturaLinea
        End Get
        Set(ByVal value As List(Of modEntities.factura_linea))
            _lstFacturaLinea = value
        End Set
    End Property

    Private _lstUtilidadesPresupuesto As List(Of utilidades_presupuesto)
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

    Public Function GetLineas() As List(Of utilidades_presupuesto)
        Dim lstUtilidades As List(Of utilidades_presupuesto)
        ' A group whose first line has producto_id above zero takes the product's gross cost,
        ' otherwise the work price's cost. Every group receives the same list of all non-deleted
        ' promotion lines of the whole invoice, not just its own.
        lstUtilidades = (From l In lstFacturaLinea
                         Where l.EstadoFila <> "D"
                         Group l By
                         producto_id = l.vProducto.id,
                         vDescripcionCompleta = l.vDescripcionCompleta,
                         vCodigoCompleto = l.vCodigoCompleto,
                         trabajo_precio_id = l.trabajo_precio_id Into ag = Group
                         Select New utilidades_presupuesto With {
                             .cant = ag.Sum(Function(x) x.cantidad),
                             .codigo = ag.First.cod_bar,
                             .descripcion = ag.First.vDescripcionCompleta,
                             .costo = If(ag.First.producto_id > 0, ag.First.Producto.vCostoBruto, ag.First.TrabajoPrecio.costo),
                             .precioVenta = ag.Sum(Function(x) x.v_Subtotal),
                             .Producto = ag.First.vProducto,
                             .TrabajoPrecio = ag.First.TrabajoPrecio,
                             .FactLinea = ag.First,
                             .lstPromociones = lstFacturaLinea.FindAll(
                                 Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion) _
                        }).ToList
        ' Groups whose first line is itself a promotion line are dropped, so promotions appear
        ' only through lstPromociones.
        Return lstUtilidades.FindAll(Function(x) x.FactLinea.vEsLineaPromocion = False).ToList
    End Function

    Public Class utilidades_presupuesto
        Public Property Producto As modEntities.producto
        Public Property TrabajoPrecio As modEntities.trabajo_precio
        Public Property cant As Decimal
        Public Property costo As Decimal
        Public Property precioVenta As Decimal
        Public Property codigo As String
        Public Property descripcion As String
        Public Property lstPromociones As List(Of modEntities.factura_linea)
        Public Property FactLinea As modEntities.factura_linea
        Public ReadOnly Property vCosto As Decimal
            Get
                ' Unit cost times summed quantity, rounded to two decimals: 1.333 × 3 = 3.999
                ' gives 4.00. A zero cost yields 0.
                If costo <> 0 Then
                    Return Math.Round(costo * cant, 2)
                End If
                Return 0
            End Get
        End Property
        Public ReadOnly Property vPrecioVta As Decimal
            Get
                ' For each promotion line, FactLinea supplies the addition for that
                ' promotion_linea_id, and the total is added to the grouped subtotal.
                If lstPromociones.Any Then
                    Dim c_adPromocion As Integer = 0
                    For Each promocion As modEntities.factura_linea In lstPromociones
                        c_adPromocion += FactLinea.vAdicPromocionFactura(promocion.promocion_linea_id)
                    Next
                    Return precioVenta + c_adPromocion
                Else
                    Return precioVenta
                End If
            End Get
        End Property
        Public ReadOnly Property vUtilidadCosto As Decimal
            Get
                Return Me.vPrecioVta - Me.vCosto
            End Get
        End Property
        Public ReadOnly Property vUtilidadPorcentaje As Decimal
            Get
                ' Margin as a percentage of sale price: sale 200 and cost 150 give 50 × 100 / 200
                ' = 25. A zero price returns 0 rather than dividing by zero.
                If Me.vPrecioVta <> 0 Then
                    Return ((Me.vUtilidadCosto * 100) / Me.vPrecioVta)
                End If
                Return 0
            End Get
        End Property

    End Class

End Class
