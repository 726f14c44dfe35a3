' Turns pending delivery orders into sales invoices, and provides helpers that work on the invoice
' held by the class. All database writes go through the shared getConn/gettrn connection and
' transaction. FacturarPedidosOTro walks the orders in route order. For each order with unbilled
' lines it inserts a process, the invoice, a delivery order, invoice lines, stock movements,
' delivery lines, a payment and accounting entries, then links each order line back to its invoice
' line. The other methods act on the class-level Factura, Prefactura and lstNCAnticipos, so those
' must be set before they are called. Option Compare Text makes the = string comparisons below
' case-insensitive; Contains, ToLower and ToUpper are not affected by it.
Option Compare Text

Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFiscal
Imports modTarjeta
Imports modFunciones.FuncUtiles

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Bills every order that still has lines without an invoice line, one invoice per order. A
    ''' supplied Pago is used only for the first order actually billed, because Pago is reset to
    ''' Nothing after each order; later orders get a new payment. With formaPagoId 0, that new
    ''' payment uses the first payment method whose name contains "cta cte" and also gets a
    ''' one-instalment pago_ctacte row.
    ''' </summary>
    Public Sub FacturarPedidosOTro(lstPedidos As IList, fechaDefacturacion As Date, Optional formaPagoId As Integer = 0, Optional Pago As pago = Nothing, Optional puntoVenta As pto_vta = Nothing)

        Dim frmProgreso As New Form
        Dim progressBar1 As New ProgressBar
        Dim lblPorcentaje As New Label
        Try

            frmProgreso = FormularioProgreso(progressBar1, lblPorcentaje)
            progressBar1.Value = 0
            ' Maximum counts every order, including ones skipped below, so the bar still reaches
            ' 100% when some orders are already fully billed.
            progressBar1.Maximum = lstPedidos.Count

            frmProgreso.Show()

            ' Sorting by zone, then by delivery order within the zone, creates the invoices and
            ' delivery orders in route sequence.
            For Each pedido As pedido In (From p As pedido In lstPedidos Order By p.ClienteSucursal.zona_id, p.ClienteSucursal.orden_reparto)

                progressBar1.Value += 1
                ' Math.Round uses banker's rounding: order 1 of 8 gives 12.5, shown as 12%, and
                ' order 3 of 8 gives 37.5, shown as 38%.
                lblPorcentaje.Text = (Math.Round(((progressBar1.Value * 100) / progressBar1.Maximum))).ToString & "%"
                frmProgreso.Refresh()

                ' A line whose factura_linea_id is 0 has not been invoiced yet; orders with no
                ' such line are skipped entirely.
                If pedido.lst_Pedido_linea.Where(Function(pl) pl.factura_linea_id = 0).ToList.Count > 0 Then

                    With pedido
                        ' Factura is the class-level invoice and is replaced for each order, so
                        ' after the loop it holds only the last one; every invoice is also kept in
                        ' lstFactura.
                        Factura = New factura
                        Factura.entidad_id = .ClienteSucursal.cliente_id
                        Factura.usuario_id = .vendedor_id
                        Factura.sucursal_id = .sucursal_id

                        Factura.fecha = fechaDefacturacion
                        Factura.vencimiento = fechaDefacturacion

                        Dim ptovta As New pto_vta

                        ' A point of sale passed in is used as is. Otherwise the first branch
                        ' point with conciliado and v_Baja both false is taken, and the code
                        ' throws if none is found or its id is 0.
                        If puntoVenta IsNot Nothing Then
                            ptovta = puntoVenta
                        Else
                            ptovta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) Not x.conciliado AndAlso Not x.v_Baja)
                            If ptovta Is Nothing OrElse ptovta.id = 0 Then Throw New Exception("No se encontró un punto de venta conciliado y activo para facturar.")
                        End If

                        ' getTipoDeFactura can return several candidate letters; the first one is
                        ' used, and the fallback below applies only when the list is empty.
                        Dim TipoFactura As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                                                              pedido.ClienteSucursal.Cliente.iva,
                                                              False, ptovta.vEsImpresoraFiscal, True,
                                                              ptovta.conciliado, False).FirstOrDefault
                        If TipoFactura IsNot Nothing Then
                            Factura.tipo = TipoFactura
                        Else


                            ' Fallback rule: a "RESPONSABLE INSCRIPTO" customer gets M when the M
                            ' parameter is on and A otherwise; every other customer gets B.
                            If pedido.ClienteSucursal.Cliente.iva = "RESPONSABLE INSCRIPTO" Then
                                If cfg_Configuracion.Param_EMITE_FACTURA_M Then
                                    Factura.tipo = "M"
                                Else
                                    Factura.tipo = "A"
                                End If
                            Else
                                Factura.tipo = "B"
                            End If
                        End If

                        Factura.tipo_factura = "VENTA"

                        Factura.observacion = .ClienteSucursal.direccion.Trim & vbNewLine & pedido.observaciones.Trim

                        Factura.cliente_sucursal_id = .cliente_sucursal_id

                        Try
                            Factura.conciliado = ptovta.conciliado
                            Factura.pto_vta_id = ptovta.id
                            Factura.Pto_vta = ptovta

                            ' The number is the point of sale padded to 4 digits plus the
                            ' ReturnLastNro value padded to 8. For example, point 3 and value 125
                            ' give "0003-00000125". Any failure here is rethrown with the
                            ' point-of-sale message prefixed.
                            Factura.nro_factura = CerosAIzq(ptovta.nro, 4, "0") + "-" + CerosAIzq(Factura.ReturnLastNro(ptovta.sucursal_id, Factura.tipo, ptovta.conciliado, ptovta.id), 8, "0")
                        Catch ex As Exception

                            Throw New Exception("No se encontro el punto de venta configurado en paramentros." & ex.Message)
                        End Try

                        Factura.Proceso = New proceso("FACTURA VENTA", Factura.nro_factura, Factura.fecha, "")
                        Factura.Proceso.fecha_operacion = Factura.fecha
                        ' The process is inserted first so that its id is on the invoice before
                        ' the invoice is inserted; the payment below reuses this id.
                        Factura.proceso_id = Factura.Proceso.Insert(getConn, gettrn)

                        ' The invoice must be inserted before its lines, because Factura.id feeds
                        ' the lines, stock movements and payment.
                        Factura.Insert(getConn, gettrn)
                        lstFactura.Add(Factura)

                        ' One delivery order is created per invoice, carrying the invoice number,
                        ' customer and order user.
                        Dim ordenENtrega As New orden_entrega
                        ordenENtrega.fecha_entrega = fechaDefacturacion
                        ordenENtrega.fechahora = fechaDefacturacion
                        ordenENtrega.nro_factura = Factura.nro_factura
                        ordenENtrega.entidad_id = Factura.entidad_id
                        ordenENtrega.cliente_sucursal_id = .cliente_sucursal_id
                        ordenENtrega.usuario_id = .usuario_id

                        ordenENtrega.Usuario = .Usuario
                        ordenENtrega.tipo = "ENTREGA"

                        ordenENtrega.Insert(getConn, gettrn)

                        For Each pl In pedido.v_lstPedidoLineaPendiente

                            Dim FacturaLinea As New factura_linea

                            Factura.lst_FacturaLinea.Add(FacturaLinea)

                            FacturaLinea.cantidad = pl.cantidad
                            FacturaLinea.producto_id = pl.producto_id
                            FacturaLinea.Producto = pl.Producto
                            FacturaLinea.cod_bar = pl.v_ProdCodigo
                            FacturaLinea.descripcion = pl.descripcion
                            FacturaLinea.bonificacion = pl.bonificacion
                            FacturaLinea.promocion_linea_id = pl.promocion_linea_id
                            FacturaLinea.iva = pl.iva
                            FacturaLinea.precio = pl.precio
                            FacturaLinea.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                            FacturaLinea.adicionales = pl.adicionales
                            FacturaLinea.factura_id = Factura.id
                            FacturaLinea.Insert(getConn, gettrn)

                            ' Only lines with a product id produce an egress stock movement;
                            ' free-text lines with id 0 skip it. The deposit comes from the
                            ' "Deposito por Defecto" parameter, which defaults to the branch's
                            ' first deposit.
                            If pl.producto_id > 0 Then

                                Dim _movCantidad = New movimiento_cantidad With {.fechahora = fechaDefacturacion, .cantidad = FacturaLinea.cantidad, .movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO")}
                                _movCantidad.deposito_id = parametro.GetValor("Deposito por Defecto", ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString, "Deposito predeterminado de la sucursal", ClsVariablesSesion.Instancia.Sucursal.id)
                                _movCantidad.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                                _movCantidad.EstadoFila = "N"c
                                _movCantidad.factura_id = Factura.id
                                _movCantidad.producto_id = pl.producto_id
                                _movCantidad.Insert(getConn, gettrn)
                            End If

                            ' Code and description come from the loaded product when there is one,
                            ' otherwise from the invoice line.
                            Dim _OrdenEntregaLinea = New orden_entrega_linea With {.cantidad = FacturaLinea.cantidad, .cod_bar = If(FacturaLinea.Producto Is Nothing, FacturaLinea.cod_bar, FacturaLinea.Producto.cod_bar), .descripcion = If(FacturaLinea.Producto Is Nothing, FacturaLinea.descripcion, FacturaLinea.Producto.descripcion), .tipo_entrega = "ENTREGA A DOMICILIO"}
                            _OrdenEntregaLinea.orden_entrega_id = ordenENtrega.id

                            _OrdenEntregaLinea.factura_linea_id = FacturaLinea.id
                            _OrdenEntregaLinea.deposito_id = parametro.GetValor("Deposito por Defecto", ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString, "Deposito predeterminado de la sucursal", ClsVariablesSesion.Instancia.Sucursal.id)

                            _OrdenEntregaLinea.Insert(getConn, gettrn)

                            If pl.Producto IsNot Nothing Then
                                ' Stock for this product in the delivery deposit drops by the
                                ' ordered quantity and is saved in the same transaction.
                                pl.Producto.v_ProductoCantidadSucursalDeposito(_OrdenEntregaLinea.deposito_id).cantidad -= pl.cantidad
                                pl.Producto.v_ProductoCantidadSucursalDeposito(_OrdenEntregaLinea.deposito_id).Update(getConn, gettrn)
                            End If

                            ' Recording the invoice line id on the order line marks it as billed,
                            ' so a later run skips it at the check above.
                            pl.factura_linea_id = FacturaLinea.id
                            pl.Update(getConn, gettrn)

                        Next

                        If Pago Is Nothing Then

                            Pago = New pago
                            Pago.factura_id = Factura.id
                            ' The payment covers the whole invoice total.
                            Pago.importe = Factura.v_TotalFactura

                            If formaPagoId = 0 Then
                                Pago.forma_pago_id = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.nombre.ToLower.Contains("cta cte")).ToList.First.id
                            Else
                                Pago.forma_pago_id = formaPagoId
                            End If

                            Pago.proceso_id = Factura.proceso_id
                            Pago.Insert(getConn, gettrn)

                            If formaPagoId = 0 Then

                                Dim ctactePago As New pago_ctacte
                                ctactePago.pago_id = Pago.id
                                ctactePago.cuotas = 1
                                ctactePago.vencimiento = ClsMain.FechaHoy
                                ctactePago.Insert(getConn, gettrn)

                            End If

                        Else

                            Pago.factura_id = Factura.id
                            Pago.proceso_id = Factura.proceso_id
                            Pago.Insert(getConn, gettrn)

                            ' For a supplied payment, the pago_ctacte row is inserted only when
                            ' the payment method name contains "CTA CTE".
                            If Pago.Forma_pago.nombre.ToUpper.Contains("CTA CTE") Then

                                Pago.PagoCtaCte.pago_id = Pago.id
                                Pago.PagoCtaCte.Insert(getConn, gettrn)

                            End If

                        End If

                        ' Clearing Pago makes the next order build its own payment instead of
                        ' reusing the caller's.
                        Pago = Nothing

                    End With

                    Dim _moneda = New moneda
                    _moneda = ClsEnumerados.Instancia.lst_Moneda.First

                    ' Accounting entries are posted per invoice using the first currency in
                    ' lst_Moneda.
                    Call ClsVentaContable.VentaContable(Factura, _moneda, ClsVariablesSesion.Instancia, Nothing)

                End If

            Next

            frmProgreso.Close()

        Catch ex As Exception

            ' The progress form is closed before a new exception with the same message is thrown.
            frmProgreso.Close()
            Throw New Exception(ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Builds a payment in memory only, with no insert. It is created only when the customer's
    ''' balance is negative and carries the absolute value, so a balance of -1500 gives an importe
    ''' of 1500. First throws if no peso CTA CTE payment method exists.
    ''' </summary>
    Public Sub CrearPagoCuentaCorriente()

        If Factura.Cliente.Saldo < 0 Then
            Pago = New pago
            With Pago
                .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "CTA CTE" And fp.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos).First
                .forma_pago_id = .Forma_pago.id
                .Factura = Factura
                .factura_id = Factura.id
                .importe = Factura.Cliente.Saldo * -1
                .recargo = 0
                With .PagoCtaCte
                    .cuotas = 1
                    .vencimiento = ClsVariablesSesion.Instancia.FechaHoy
                    .Pago = Pago
                    ' The "N" row state is set on both the payment and its current-account detail.
                    .EstadoFila = "N"c
                End With
                .EstadoFila = "N"c
            End With
            Factura.lst_Pago.Add(Pago)
        End If

    End Sub

    ''' <summary>
    ''' Writes the class-level Factura, or Prefactura below, inside the shared transaction.
    ''' </summary>
    Public Sub ActualizarFactura()

        Factura.Update(getConn, gettrn)

    End Sub

    Public Sub ActualizarPreFactura()

        Prefactura.Update(getConn, gettrn)

    End Sub
    ''' <summary>
    ''' Each advance credit note gets the next number for its point of sale. It is then matched to
    ''' the invoice payment that uses the same method as the note's first payment. When one is
    ''' found, the note's first line price and first payment take that amount negated, so 2000
    ''' becomes -2000.
    ''' </summary>
    Protected Sub PrepararNCPorAnticipos()

        For Each nc In lstNCAnticipos
            nc.nro_factura = nc.Pto_vta.vNro + "-" + CerosAIzq(nc.ReturnLastNro(nc.sucursal_id, nc.tipo, nc.conciliado, nc.pto_vta_id), 8, "0")

            Dim _pago As pago = Factura.lst_Pago.Find(Function(p) p.forma_pago_id = nc.lst_Pago.First.forma_pago_id)
            If _pago IsNot Nothing Then
                nc.lst_FacturaLinea.First.precio = _pago.importe * -1
                nc.lst_Pago.First.importe = _pago.importe * -1
            End If

        Next

    End Sub

    ''' <summary>
    ''' Creates one continuation invoice per extra pre-printed sheet. The sheet count is the line
    ''' count divided by the lines per sheet (default 20), rounded up. For example, 45 lines give 2
    ''' remainder 5, so 3 sheets and 2 extra invoices. 20 lines or none produce no extra invoice.
    ''' </summary>
    Private Sub GenerarFacturasExtrasDebidoAlPreImpreso()

        Dim cantidad_de_lineas As Integer = parametro.GetValor("CANTIDAD DE LINEAS EN PRE IMPRESO", 20, "Especifica la cantidad de lineas que se pueden imprimir en el papel pre impreso")
        Dim cantidadDeFacturasExtra As Integer = 1
        Dim cantLista As Integer = Factura.lst_FacturaLinea.Count
        Dim resultado As Integer = 0
        resultado = Factura.lst_FacturaLinea.Count \ cantidad_de_lineas
        Dim resto As Integer = (Factura.lst_FacturaLinea.Count Mod cantidad_de_lineas)

        cantidadDeFacturasExtra = resultado
        If resto > 0 Then cantidadDeFacturasExtra += 1

        For i As Integer = 1 To cantidadDeFacturasExtra - 1

            Dim nuevafact As New factura
            nuevafact = Factura.Clone


            ' The last 8 characters are the sequence and the first 5 are the "0003-" style prefix,
            ' so "0003-00000125" gives 126 and 127 for the extra sheets.
            Dim ultimoNroFactura As Integer = Microsoft.VisualBasic.Right(Factura.nro_factura, 8)
            Dim NroFacturaExtra As String = Microsoft.VisualBasic.Strings.Left(Factura.nro_factura, 5) + CerosAIzq(ultimoNroFactura + i, 8, "0")

            Dim proceso = New proceso("FACTURA VENTA TRANSPORTE", NroFacturaExtra, nuevafact.fecha, "")
            proceso.fechahora = FechaHora

            proceso.Insert(getConn, gettrn)
            nuevafact.nro_factura = NroFacturaExtra
            ' Sheet numbering starts at 2 because the main invoice is sheet 1.
            nuevafact.observacion = "Factura principal nro.: " + Factura.nro_factura + " - Hoja nº : " + (i + 1).ToString + " de " + cantidadDeFacturasExtra.ToString
            nuevafact.proceso_id = proceso.id
            nuevafact.Insert(getConn, gettrn)

            Dim facturLinea As New factura_linea
            With facturLinea
                .cantidad = 0
                .factura_id = nuevafact.id
                .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                .descripcion = "Factura principal nro.: " + Factura.nro_factura + " - Hoja nº : " + (i + 1).ToString + " de " + cantidadDeFacturasExtra.ToString
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                ' cod_bar stores the main invoice id, linking this placeholder line back to the
                ' main invoice.
                .cod_bar = Factura.id
                .Insert(getConn, gettrn)
            End With

            nuevafact.lst_FacturaLinea = Nothing
            nuevafact.lst_FacturaLinea.Add(facturLinea)

            Dim moneda As New moneda

            moneda = ClsEnumerados.Instancia.lst_Moneda.First

            ' Only conciliado continuation invoices get a libro_diario row, inserted through the
            ' session's connection and transaction.
            If nuevafact.conciliado Then
                Dim libro_de_salida As New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", 21), 0, 0, nuevafact.conciliado, nuevafact.fecha, nuevafact.proceso_id, nuevafact.Cliente.id, 1, True, nuevafact.nro_factura, 0, 0)
                libro_de_salida.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs the two-flag overload with both flags False.
    ''' </summary>
    Public Sub PersistirFacturaVentaCantidad()
        PersistirFacturaVentaCantidad(False, False)
    End Sub

End Class
