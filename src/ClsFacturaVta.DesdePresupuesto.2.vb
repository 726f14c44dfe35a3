' Turns the loaded Presupuesto into the sale's Factura. Header fields are copied first, then
' budget lines are grouped and each group becomes one or more invoice lines, and finally a single
' payment is attached. Product groups are checked against the stock of the branch's sale deposit.
' When that check cannot be met, the user picks stock in DlgProductoExistencias or the group is
' skipped. Picks are gathered in lstExistencias and consumed while the group's lines are built.
' Presupuesto, Prefactura and the session must be loaded before the call, and lines already in
' Factura are kept and only added to.
Option Compare Text

Imports System.Windows.Forms
Imports modEntities
Imports modStock

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Only ever returns True: a group whose stock dialog is cancelled is skipped silently, and
    ''' errors surface as exceptions. conciliado is written to the invoice only when given, and
    ''' together with tipoComprobanteSeleccionado it decides whether IVA is set on product lines.
    ''' </summary>
    Public Overridable Function CargarPreFacturaFromPresupuesto(Optional conciliado As Boolean? = Nothing, Optional tipoComprobanteSeleccionado As String = "") As Boolean
        Dim sinStock As Boolean = False
        Dim pagoFactura As pago
        With Factura
            .EstadoFila = "N"c
            .tipo_factura = "VENTA"
            .observacion = Presupuesto.observaciones
            ' The customer is taken from the budget only when the invoice has none yet, so an
            ' entity chosen beforehand is kept.
            If .entidad_id = 0 Then
                .Entidad = Presupuesto.Cliente.Entidad
                .entidad_id = Presupuesto.entidad_id
            End If
            .Usuario = Presupuesto.Usuario
            .usuario_id = Presupuesto.usuario_id
            If conciliado.HasValue Then .conciliado = conciliado.Value
            ' The branch always comes from the session, not from the budget.
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .adicionales = Presupuesto.adicionales
            .vIdClienteSucAdic = Presupuesto.cliente_sucursal_id
            .vCondicionVentaAdic = Presupuesto.vCondicionVentaAdic

            ' Shared across all groups: each pick is removed once it becomes a line, and the
            ' dialog path replaces the whole list.
            Dim lstExistencias As New List(Of npProductoExistencia)

            ' Budget lines that agree on all these keys collapse into one group whose quantities
            ' are summed. For example, two lines of product 5 at the same price and discount, with
            ' quantities 2 and 3, become one group of 5.
            For Each grupo In (From x In Presupuesto.lstPresupuestoLinea
                               Group By x.producto_id, x.trabajo_precio_id, x.servicio_id, PromLinId = x.promocion_linea_id, x.descripcion, x.precio, x.descuento, x.contrato_id
                               Into Group).ToList()
                sinStock = False
                Dim linea As New factura_linea
                With linea
                    .EstadoFila = "N"c
                    .moneda_id = 1
                    .servicio_id = grupo.servicio_id
                    .trabajo_precio_id = grupo.trabajo_precio_id
                    .contrato_id = grupo.contrato_id
                    .adicionales = grupo.Group.First.adicionales
                    If grupo.producto_id > 0 Then
                        Dim soloDisponibles As Boolean = False
                        Dim permiteSinStock As Boolean = cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
                        Dim blackList As List(Of npProductoExistencia) = npProductoExistencia.GetBlackList(Factura)
                        ' The price list comes from the first budget line with any product, not
                        ' from this group. An empty value becomes 0 so the dialog's CInt does not
                        ' fail.
                        Dim listaPrecioId As String = Presupuesto.lstPresupuestoLinea.Find(Function(x) x.producto_id > 0).getAdicional("lista_precio_id")
                        If listaPrecioId = "" Then listaPrecioId = CStr(0)
                        Dim depositos As List(Of deposito) = ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))

                        ' Automatic stock needs exactly one sale deposit; with none or several,
                        ' the group always goes to the dialog.
                        If depositos.Count = 1 Then
                            ' With negative-stock billing on, non-serialized products are taken
                            ' without checking availability.
                            If cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO AndAlso Not grupo.Group.First.Producto.es_producto_stk Then
                                Dim lstCantidad As List(Of producto_cantidad) = getStockPCAgrupado(grupo.producto_id, depositos.First.id)
                                For Each pc As producto_cantidad In lstCantidad
                                    ' Each stock row gets the full requested total, not a share of
                                    ' it.
                                    pc.cantidad = grupo.Group.Sum(Function(x) x.cantidad)
                                    lstExistencias.Add(New npProductoExistencia(pc))
                                Next
                            Else
                                If Not grupo.Group.First.Producto.es_producto_stk Then
                                    Dim lstCantidadPC As List(Of producto_cantidad) = getStockPCAgrupado(grupo.producto_id, depositos.First.id)
                                    Dim stockTotal As Decimal = lstCantidadPC.Sum(Function(x) x.cantidad)
                                    Dim cantidadPedida As Decimal = grupo.Group.Sum(Function(x) x.cantidad)
                                    Dim faltaStock As Boolean = stockTotal < cantidadPedida
                                    If Not faltaStock Then
                                        For Each pc As producto_cantidad In lstCantidadPC
                                            pc.cantidad = grupo.Group.Sum(Function(x) x.cantidad)
                                            lstExistencias.Add(New npProductoExistencia(pc))
                                        Next
                                    Else
                                        sinStock = True
                                    End If
                                ElseIf grupo.Group.First.Producto.es_producto_stk Then
                                    ' Serialized products are tracked as individual units, so the
                                    ' stock is the count of unit records across the sale deposits.
                                    Dim lstStk As List(Of producto_stk) = producto_stk.BuscarStockEnDepositos(grupo.producto_id, depositos.Select(Function(d) d.id).ToList(), 0)
                                    Dim stockTotalStk As Integer = lstStk.Sum(Function(x) x.cantidad)
                                    Dim cantidadStk As Decimal = grupo.Group.Sum(Function(x) x.cantidad)
                                    Dim faltaStk As Boolean = stockTotalStk < cantidadStk
                                    If Not faltaStk Then
                                        ' Adds one unit per iteration, so a quantity of 3 adds
                                        ' three existences of quantity 1. A unit already on an
                                        ' invoice line is skipped, and each chosen unit is removed
                                        ' from lstStk so it is not picked twice. When no unit is
                                        ' left, Nothing is added and is reported later.
                                        For j As Decimal = 1 To cantidadStk
                                            Dim stk As producto_stk = New producto_stk()
                                            stk = lstStk.Find(Function(x) Not Factura.lst_FacturaLinea.Exists(Function(fl) fl.producto_stk_id = x.id))
                                            lstExistencias.Add(If(stk Is Nothing, Nothing, New npProductoExistencia(stk, 1D)))
                                            lstStk.Remove(stk)
                                        Next
                                    Else
                                        sinStock = True
                                    End If
                                End If
                            End If
                        Else
                            sinStock = True
                        End If

                        If sinStock Then
                            ' The dialog receives the blacklist, the barcode, the requested total
                            ' and the price list; on OK its Tag holds the chosen existences.
                            Dim dlg As New DlgProductoExistencias(blackList, True, grupo.Group.First.Producto.cod_bar, True, Nothing, True, soloDisponibles, True, permiteSinStock, False, grupo.Group.Sum(Function(x) x.cantidad), Nothing, False, False, Nothing, CInt(listaPrecioId), True, False, "", False)
                            dlg.MdiParent = Nothing
                            If dlg.ShowDialog() = DialogResult.OK Then
                                lstExistencias = CType(dlg.Tag, List(Of npProductoExistencia))
                            Else
                                ' Cancelling skips the group entirely, so no invoice line is
                                ' produced for it.
                                Continue For
                            End If
                        End If

                        ' Each serialized line is one unit, so the discount is spread per unit: a
                        ' discount of 30 on a first line of quantity 3 gives 10 per line. Other
                        ' products keep the whole discount, divided by 1. A zero quantity on a
                        ' serialized first line would make this division throw.
                        Dim cantidadLinea As Decimal = grupo.Group.First.cantidad
                        ' Iterates over a copy so that entries can be removed from lstExistencias
                        ' inside the loop. linea is a template reused on every pass, so fields set
                        ' for one existence remain unless they are overwritten for the next.
                        For Each existencia As npProductoExistencia In lstExistencias.Select(Function(e) e).ToList()
                            If Not grupo.Group.First.Producto.es_producto_stk Then cantidadLinea = 1
                            .bonificacion = grupo.Group.First.descuento / cantidadLinea
                            .promocion_linea_id = grupo.Group.First.promocion_linea_id
                            .precio = grupo.Group.First.precio
                            If existencia IsNot Nothing Then
                                linea.Producto = existencia.Producto
                                ' When the existence carries no quantity, the line takes the
                                ' group's summed quantity instead.
                                If existencia.cantidad = 0 Then
                                    .producto_id = existencia.producto_id
                                    .Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                    .cantidad = existencia.cantidad
                                    .cantidad = grupo.Group.Sum(Function(x) x.cantidad)
                                Else
                                    ' A positive unit id means a serialized unit, which is always
                                    ' billed as quantity 1.
                                    If existencia.producto_stk_id > 0 Then
                                        .producto_stk_id = existencia.producto_stk_id
                                        .Producto_stk = existencia.ProductoStk
                                        .Producto_stk.Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                        .cantidad = 1
                                    Else
                                        .producto_id = existencia.producto_id
                                        .Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                        .cantidad = existencia.cantidad
                                        If existencia.cantidad = 0 Then
                                            .cantidad = grupo.Group.Sum(Function(x) x.cantidad)
                                        End If
                                    End If
                                End If
                                .deposito_id = existencia.deposito_id
                                .cod_bar = existencia.Producto.v_CodigoBarra
                                ' Under Option Compare Text this comparison ignores case, and the
                                ' empty default counts as not FACTURA. IVA is therefore set unless
                                ' conciliado is not true and the voucher is a FACTURA.
                                If conciliado.GetValueOrDefault() OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                                    Dim ivaPorDefecto As Decimal = CDec(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO)
                                    ' Products with an id use their own IVA, filtered to the
                                    ' session's company; otherwise the configured default is used.
                                    If .Producto.id > 0 Then
                                        .iva = .Producto.ObtenerIVA(.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, DateTime.MinValue, 0, 0)
                                    Else
                                        If IsNumeric(ivaPorDefecto) Then .iva = ivaPorDefecto
                                    End If
                                End If
                                ' Removing the pick stops a later group, which shares
                                ' lstExistencias, from reusing it.
                                lstExistencias.Remove(existencia)
                            Else
                                ' The message is only informational: the line is still cloned and
                                ' added below, without stock data.
                                MessageBox.Show(String.Format("No se pudo encontrar stock del producto {0}.", grupo.Group.First.Producto.vCodDesc))
                            End If
                            .descripcion = grupo.Group.First.descripcion
                            ' A clone is added so that each existence yields its own invoice line
                            ' while linea stays the template.
                            Dim lineaFactura As factura_linea = CType(linea.Clone(), factura_linea)
                            ' Convert.ToInt32 rounds half to even, so 2.5 becomes 2 and 3.5
                            ' becomes 4. Text comparison also lets "si" count as "SI".
                            If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then lineaFactura.cantidad = Convert.ToInt32(lineaFactura.cantidad)
                            lineaFactura.Factura = Factura
                            Factura.lst_FacturaLinea.Add(lineaFactura)
                        Next
                    Else
                        ' Non-product groups, such as services and jobs, become a single line with
                        ' the summed quantity and the undivided discount.
                        .cantidad = grupo.Group.Sum(Function(x) x.cantidad)
                        .precio = grupo.Group.First.precio
                        .descripcion = grupo.Group.First.descripcion
                        .bonificacion = grupo.Group.First.descuento
                        .promocion_linea_id = grupo.Group.First.promocion_linea_id
                        ' For job prices, the job number is used as the barcode.
                        If .trabajo_precio_id > 0 Then .cod_bar = .TrabajoPrecio.nro_trabajo
                        Factura.lst_FacturaLinea.Add(linea)
                    End If
                    ' Applies to the template. For product groups the template is not in the
                    ' invoice list, so this only affects the line added just above for non-product
                    ' groups.
                    If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then .cantidad = Convert.ToInt32(.cantidad)
                    .Factura = Factura
                End With
            Next

            pagoFactura = New pago()
            ' Read only after every group has been processed, so the total is taken with all new
            ' lines already in the invoice.
            pagoFactura.importe = .v_TotalFactura
            pagoFactura.forma_pago_id = Presupuesto.forma_pago_id
            pagoFactura.Factura = Factura
            .lst_Pago.Add(pagoFactura)
            ' Compared without regard to case under Option Compare Text.
            If pagoFactura.Forma_pago.tipo = "CTA CTE" Then
                Dim planes As List(Of planes_financiacion) = ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.forma_pago_id = pagoFactura.forma_pago_id)
                ' Plan data is filled only when the payment method has exactly one financing plan;
                ' with none or several, the current-account fields stay as they are.
                If planes.Count = 1 Then
                    Dim plan As planes_financiacion = planes.First
                    pagoFactura.PagoCtaCte.cuotas = plan.cuota
                    pagoFactura.recargo = plan.interes
                    pagoFactura.PagoCtaCte.Pago = pagoFactura
                    Dim vencimiento As DateTime = plan.CalcularVencimiento(DateTime.MinValue)
                    pagoFactura.PagoCtaCte.vencimiento = vencimiento
                End If
            End If
        End With
        Return True
    End Function

End Class
