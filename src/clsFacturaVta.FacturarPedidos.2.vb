' Turns a list of pending orders into sales invoices, each saved inside the session's connection
' and transaction, and then prints the resulting invoices. FacturarPedidos walks the orders in
' delivery order. For each one it writes a process record, the invoice header and its lines, and
' marks each order line with its invoice line. It then adjusts taxes, stock, payment, interest and
' the accounting entry before running the electronic-invoice step. That step can renumber the
' invoice, and UpdateFacturaLibroDiario carries the new number into the journal.
' ImprimirFacturasPedidos is a separate call that takes the invoices collected in lstFactura.
' Option Compare Text makes the "=" and Select Case string tests here case-insensitive, but not
' the String.Equals call.
Option Compare Text

Imports modEntities
Imports modStock
Imports modServicios
Imports modPermisos
Imports modFiscal
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports modEntities.parametro

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Funciones"

    ''' <summary>
    ''' Invoices every order that still has uninvoiced lines. lstProcesoIds comes back with one
    ''' process id per invoice created, and msjAvisoFacturacion gets one notice per order skipped
    ''' for lack of stock.
    ''' </summary>
    Public Sub FacturarPedidos(
        ByVal lstPedidos As List(Of modEntities.pedido),
        ByVal PtoVtaDeFacturacion As modEntities.pto_vta,
        ByVal fechaDeFacturacion As DateTime, ByVal formaDePago As modEntities.forma_pago,
        ByVal TipoDeEntrega As String, ByVal DepositoId As Integer,
        Optional imprimirObs As Boolean = False,
        Optional ByRef lstProcesoIds As List(Of Integer) = Nothing,
        Optional ByRef msjAvisoFacturacion As String = "")

        If IsNothing(lstProcesoIds) Then
            lstProcesoIds = New List(Of Integer)
        End If

        Dim dControlDeStkPositivoNegativo As Boolean = False
        Dim dFacturamosConStk As Boolean = False
        Dim montoTotalFactura As Decimal = 0
        Dim montoTotalPagosCtaCte As Decimal = 0
        ' Reset on every call, so the list holds only this run's invoices, ready for
        ' ImprimirFacturasPedidos.
        lstFactura = New List(Of factura)


        ' String.Equals is ordinal and ignores Option Compare Text, so only an exact "SI" turns on
        ' negative-stock invoicing.
        dFacturamosConStk = parametro.GetValor(
            "FACTURAR CON STOCK NEGATIVO", "SI",
            "SI: para facturar con stock negativo, NO: para facturar solamente los productos para los cuales hay productos en stock",
            ClsEnumerados.Acceso.SOLO_LECTURA, "").Equals("SI")
        Try
            ' Sorting by zone and then delivery order means invoices are created, and so numbered,
            ' in the route order of the deliveries.
            For Each ped As pedido In lstPedidos.OrderBy(
                    Function(p) p.ClienteSucursal.zona_id).ThenBy(
                    Function(p) p.ClienteSucursal.orden_reparto)

                dControlDeStkPositivoNegativo =
                    ped.lst_Pedido_linea.Find(
                        Function(x) x.factura_linea_id = 0) IsNot Nothing

                ' Without negative-stock invoicing, the earlier result is replaced: the order
                ' qualifies only if at least one pending line has positive stock.
                If Not dFacturamosConStk Then
                    dControlDeStkPositivoNegativo =
                        ped.v_lstPedidoLineaPendiente.Exists(
                            Function(x) ProductoStockPositivo(x))
                End If

                If dControlDeStkPositivoNegativo Then

                    Factura = New factura
                    Factura.conciliado = PtoVtaDeFacturacion.conciliado
                    Factura.entidad_id = ped.ClienteSucursal.cliente_id
                    Factura.usuario_id = ped.vendedor_id
                    Factura.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                    Factura.fecha = fechaDeFacturacion
                    Factura.vencimiento = fechaDeFacturacion

                    Dim sTipoComprobante As String = modEntities.factura.getTipoDeFactura(
                        ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                        ped.ClienteSucursal.Cliente.iva,
                        False,
                        PtoVtaDeFacturacion.vEsImpresoraFiscal,
                        True, True).FirstOrDefault()

                    ' A reconciled sale takes the first type returned for the company and customer
                    ' VAT conditions; if none is returned, the type stays unset. A non-reconciled
                    ' sale is always "B".
                    If Factura.conciliado AndAlso sTipoComprobante IsNot Nothing Then
                        Factura.tipo = sTipoComprobante
                    ElseIf Not Factura.conciliado Then
                        Factura.tipo = "B"
                    End If

                    Factura.tipo_factura = "VENTA"
                    Factura.pto_vta_id = PtoVtaDeFacturacion.id
                    Factura.Pto_vta = PtoVtaDeFacturacion

                    Dim ClsVAP As New ClsVentaAgilProdCant
                    ClsVAP.Factura = Factura

                    ' EPSON_TICKET fiscal printers are initialised here. Other fiscal brands only
                    ' get a fiscal handler attached to ClsVAP.
                    With PtoVtaDeFacturacion
                        If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                            If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                                Dim ClsFiscal As New modFiscal.ClsFiscalEPSONTICKET(PtoVtaDeFacturacion)
                                If ClsFiscal.ControlarSiTieneFiscal() Then
                                    ClsFiscal.InicializarFinalizar(False)
                                End If
                            Else
                                If ClsVAP.iFiscal Is Nothing Then
                                    ClsVAP.iFiscal = New ClsFiscal
                                End If
                                If Not ClsVAP.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal) Then
                                End If
                            End If
                        End If
                    End With

                    ' The number prefix depends on Factura.tipo, so the type must be chosen before
                    ' this call.
                    Factura.nro_factura = ClsVAP.GetPrefijoNroFactura(Factura.tipo,
                                                                      PtoVtaDeFacturacion)

                    Factura.observacion = ped.observaciones.Trim()

                    ' Stored as 1 or 0, not as a Boolean.
                    Factura.setAdicional("imprimir_observaciones", IIf(imprimirObs, 1, 0))

                    ' The driver id is copied to the invoice only when the order holds a numeric
                    ' value.
                    Dim sChoferId As String = ped.getAdicional("CHOFER_ID")
                    If IsNumeric(sChoferId) Then
                        Factura.setAdicional("CHOFER_ID", sChoferId)
                    End If

                    Factura.Proceso = New proceso("FACTURA VENTA",
                                                  Factura.nro_factura,
                                                  Factura.fecha,
                                                  "")

                    ' The process is inserted first because its id is stored on the invoice, on
                    ' the returned list and on the payment.
                    Factura.proceso_id = Factura.Proceso.Insert(getConn, gettrn)

                    lstProcesoIds.Add(Factura.proceso_id)

                    Factura.cliente_sucursal_id = ped.cliente_sucursal_id
                    Factura.entrega_local = False

                    ' Inserting the header gives Factura.id, which every line below needs as
                    ' factura_id.
                    Factura.Insert(getConn, gettrn)

                    lstFactura.Add(Factura)

                    'PEDIDO LINEA
                    For Each pedLin As pedido_linea In ped.v_lstPedidoLineaPendiente.FindAll(
                                                    Function(x) dFacturamosConStk OrElse ProductoStockPositivo(x)).OrderBy(
                                                            Function(x) x.vOrdenAdic).ThenBy(
                                                                Function(x) x.promocion_linea_id > 0 And
                                                                            x.producto_id = 0).ToList

                        ' This is a second check against the chosen depot, where the filter above
                        ' looks at general stock. One short line throws and ends the whole run,
                        ' with the error passed on by the outer Catch.
                        If Not dFacturamosConStk AndAlso
                                pedLin.producto_id > 0 AndAlso
                                    pedLin.cantidad > pedLin.Producto.v_ProductoCantidadSucursalDeposito(DepositoId).cantidad Then
                            Throw New Exception("No hay stock disponible.")
                        End If

                        montoTotalPagosCtaCte = pedLin.cantidad
                        montoTotalFactura = 0

                        Dim FacturaLinea As New factura_linea

                        Factura.lst_FacturaLinea.Add(FacturaLinea)

                        FacturaLinea.descripcion = pedLin.descripcion
                        FacturaLinea.promocion_linea_id = pedLin.promocion_linea_id
                        FacturaLinea.iva = pedLin.iva
                        FacturaLinea.precio = pedLin.precio
                        FacturaLinea.moneda_id = 1
                        FacturaLinea.producto_id = pedLin.producto_id
                        FacturaLinea.Producto = pedLin.Producto
                        FacturaLinea.cod_bar = pedLin.v_ProdCodigo
                        FacturaLinea.factura_id = Factura.id
                        FacturaLinea.adicionales = pedLin.adicionales

                        FacturaLinea.cantidad = pedLin.cantidad
                        FacturaLinea.bonificacion = pedLin.bonificacion
                        ' Lines excluded from stock movement get no depot, so the stock update
                        ' later skips them.
                        If Not pedLin.vExcluirMovStockAdic Then
                            FacturaLinea.v_deposito_id = DepositoId
                            FacturaLinea.deposito_id = DepositoId
                        End If
                        FacturaLinea.vExcluirMovStockAdic = pedLin.vExcluirMovStockAdic
                        FacturaLinea.vAdicListaPrecioId = pedLin.Pedido.vAdicListaPrecioId

                        ' Cost comes from the first match in this order: stock product's gross
                        ' cost, then product's gross cost, then the work price's cost or sale
                        ' price as the configuration says, and zero otherwise.
                        If FacturaLinea.producto_stk_id > 0 Then
                            FacturaLinea.costo = FacturaLinea.Producto_stk.vCostoBruto
                        ElseIf FacturaLinea.producto_id > 0 Then
                            FacturaLinea.costo = FacturaLinea.Producto.vCostoBruto
                        ElseIf FacturaLinea.trabajo_precio_id > 0 Then
                            If CBool(cfg_Configuracion.Param_USA_COSTOS_TRABAJOS) Then
                                FacturaLinea.costo = FacturaLinea.TrabajoPrecio.costo
                            Else
                                FacturaLinea.costo = FacturaLinea.TrabajoPrecio.precio_vta
                            End If
                        Else
                            FacturaLinea.costo = 0
                        End If

                        FacturaLinea.Insert(getConn, gettrn)

                        pedLin.factura_linea_id = FacturaLinea.id

                        pedLin.Update(getConn, gettrn)

                    Next

                    ' Promotions are spread only after all lines exist, and taxes are recalculated
                    ' on the result.
                    Me.DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)

                    RecalcularImpuestos(Factura, False)
                    RecalcularImpuestos(Factura, True)

                    With New ClsProductoCantidad
                        .Factura = Factura
                        Dim TipoComp As String = ""

                        ' tipo_factura is always "VENTA" at this point, so stock is moved as a
                        ' sale.
                        Select Case Factura.tipo_factura
                            Case "VENTA"
                                TipoComp = "VENTA"
                            Case "NOTA DE CREDITO"
                                TipoComp = "NC"
                            Case "NOTA DE DEBITO"
                                TipoComp = "ND"
                        End Select

                        .ActualizarStockYMovimientos(TipoComp, 0)

                    End With

                    Dim pago As New pago

                    pago.factura_id = Factura.id
                    ' One payment covers the whole invoice total.
                    pago.importe = Factura.v_TotalFactura

                    If Not formaDePago Is Nothing Then
                        pago.forma_pago_id = formaDePago.id
                    Else
                        ' With no payment method given, the first method whose name contains "cta
                        ' cte" is used; First throws if there is none.
                        pago.forma_pago_id = (From fp As forma_pago In
                                                  ClsEnumerados.Instancia.Formas_Pago
                                              Where fp.nombre.ToLower().Contains("cta cte")
                                              Select fp).ToList.First.id
                    End If

                    pago.proceso_id = Factura.proceso_id
                    pago.Insert(getConn, gettrn)

                    ' Current-account payments get a single instalment, due on FechaHoy.
                    If formaDePago Is Nothing OrElse formaDePago.nombre.ToLower().Contains("cta cte") Then
                        Dim vPagoCtaCte As New pago_ctacte

                        vPagoCtaCte.pago_id = pago.id
                        vPagoCtaCte.cuotas = 1
                        vPagoCtaCte.vencimiento = FechaHoy
                        vPagoCtaCte.Insert(getConn, gettrn)

                    End If

                    '<--- Reproceso json con leyenda de descuento por pago en efectivo en reparto
                    Dim paramDesctoEfectivoRep As String = modEntities.cfg_Configuracion.Param_DESCUENTO_EFECTIVO_REPARTO
                    ' The legend is added only when both the discount percentage and its text are
                    ' configured.
                    Dim paramLeyendaDesctoRep As String = modEntities.cfg_Configuracion.Param_LEYENDA_DESCUENTO_REPARTO

                    If Not String.IsNullOrWhiteSpace(paramDesctoEfectivoRep) AndAlso Not String.IsNullOrWhiteSpace(paramLeyendaDesctoRep) Then
                        Dim porcentajeDesctoEfectivo As Decimal
                        Dim impDescuento As Decimal
                        Dim baseImp As Decimal

                        If Decimal.TryParse(paramDesctoEfectivoRep, porcentajeDesctoEfectivo) Then

                            ' Example: bonus 100 plus total 900 gives a base of 1000. At 5% the
                            ' discount is 50 and the net is 950, which fill {0} and {1} in the
                            ' legend. If the percentage does not parse, the legend text is used
                            ' without formatting.
                            baseImp = Factura.v_TotalBonificacion + Factura.v_TotalFactura
                            impDescuento = Math.Round(baseImp * (porcentajeDesctoEfectivo / 100), 2)
                            baseImp = Math.Round(baseImp - impDescuento, 2)

                            paramLeyendaDesctoRep = String.Format(paramLeyendaDesctoRep, impDescuento, baseImp)
                        End If

                        Dim ObjData As New Dictionary(Of String, String) From {{"leyendaDescuentoReparto", paramLeyendaDesctoRep}}

                        ' The invoice json is replaced by an object holding only this key.
                        Factura.json = JsonConvert.SerializeObject(ObjData)
                        Factura.Update(getConn, gettrn)
                    End If

                    '---> Reproceso json con leyenda de descuento por pago en efectivo en reparto

                    AplicarInteresesCtaCte()
                    ' Interest changes line amounts, so every line is saved again, then interest
                    ' on taxes, and the taxes are saved again.
                    AplicarInteresesTarjeta()

                    For Each fvtaLin As factura_linea In Factura.lst_FacturaLinea
                        fvtaLin.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Next

                    AplicarInteresesCtaCteImpuesto()

                    For Each fvtaImp As factura_impuesto In Factura.lst_FacturaImpuesto
                        fvtaImp.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Next

                    Dim moneda As New moneda

                    ' The accounting entry uses the first currency in the list.
                    moneda = ClsEnumerados.Instancia.lst_Moneda.First

                    '----> Generar Asiento
                    ClsVentaContable.VentaContable(Factura, moneda, ClsVariablesSesion.Instancia, Nothing)

                    ' This runs after the accounting entry because an electronic invoice may get a
                    ' new number, which UpdateFacturaLibroDiario then copies into the journal.
                    ControlarPtoVentaFiscalFacturaElectronica(Factura)
                Else
                    ' Reached only when an order was skipped and negative stock is not allowed; a
                    ' notice is added for each such order.
                    If Not dControlDeStkPositivoNegativo AndAlso Not dFacturamosConStk Then
                        msjAvisoFacturacion += String.Format("El Pedido Nro. {0} no se facturó ya que sus Productos no poseen stock.", ped.nro) & vbNewLine
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure ends the loop and is raised again as a new exception that carries only
            ' the original message.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies only to points of sale marked TIPO_FACTURA "E". An invoice that already has a CAE is
    ''' rejected, naming its number.
    ''' </summary>
    Public Sub ControlarPtoVentaFiscalFacturaElectronica(FacturaUpdate As factura)

        If FacturaUpdate.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then

            If Not FacturaUpdate.getAdicional("fe_cae").Length = 0 Then
                Throw New Exception("Alguna de las facturas seleccionadas ya tienen un CAE asignado." & vbNewLine & "Factura Nro.: " & FacturaUpdate.nro_factura)
            End If

            Dim ManejaFiscal As New ClsFiscal

            If ManejaFiscal.ControlarSiTieneFiscal(FacturaUpdate.Pto_vta.PtoVtaFiscal) Then
                ' A copy is kept before the fiscal call so the old number can still be used to
                ' find the journal entries written under it.
                Dim FacturaAnt As factura = FacturaUpdate.Clone

                ' The fiscal service returns the number the invoice keeps from now on. A non-null
                ' error message aborts the operation.
                FacturaUpdate.nro_factura = ManejaFiscal.FacturaFiscal(FacturaUpdate)

                If Not (ManejaFiscal.oFiscalElectronica.Errmensaje Is Nothing) Then
                    Throw New Exception(ManejaFiscal.oFiscalElectronica.Errmensaje)
                End If

                UpdateFacturaLibroDiario(FacturaUpdate, FacturaAnt)
            Else
                ' If the fiscal device cannot be reached, the fiscal module's error message is
                ' raised.
                Throw New Exception(ManejaFiscal.oFiscalElectronica.Errmensaje)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves the invoice, then finds the journal entries filed under the old number for the same
    ''' entity and rewrites their voucher number and reconciled flag to match the invoice.
    ''' </summary>
    Friend Sub UpdateFacturaLibroDiario(FacturaUpdate As factura, facturaAnterior As factura)

        FacturaUpdate.Update(getConn, gettrn)

        Dim lstLibroDiario = New List(Of libro_diario)                'Actualizar Libro Diario
        Dim lstNrosComp As New List(Of String)
        lstNrosComp.Add(facturaAnterior.nro_factura)

        lstLibroDiario = libro_diario.FillListByComprobantes(lstNrosComp, getConn, facturaAnterior.entidad_id, 0, Nothing)

        For Each LibroD As libro_diario In lstLibroDiario
            LibroD.comprobante = FacturaUpdate.nro_factura
            LibroD.conciliado = FacturaUpdate.conciliado
            LibroD.Update(getConn, gettrn)
        Next

    End Sub

    ''' <summary>
    ''' Prints a batch of invoices behind a progress bar. The bar is closed on every path, including
    ''' an empty list, an unknown format and errors.
    ''' </summary>
    Friend Sub ImprimirFacturasPedidos(lstFacturas As List(Of factura), PtoVta As pto_vta)
        Dim Barra As New Form

        Try
            Barra = modFunciones.FuncUtiles.CargarBarraDeProgreso("IMPRIMIENDO FACTURAS")

            If lstFacturas.Any() Then

                ' Electronic points of sale save PDFs instead of showing a report.
                If PtoVta.hasAdicional("TIPO_FACTURA", "E") Then

                    Dim iFe As New ClsFacturaElectronica()
                    iFe.GuardarPDF(lstFacturas, PtoVta)

                    modFunciones.FuncUtiles.CerrarBarraDeProgreso(Barra)

                Else
                    Dim Frm As New modReportes.FrmConsultaReports
                    Dim Rpt

                    ' The report is picked from the point of sale's configured voucher format,
                    ' trimmed and upper-cased. An unknown format shows a message and returns
                    ' without printing.
                    Select Case PtoVta.vComprobanteFacturaAdic.Trim().ToUpper()

                        Case "FACTURA DUPLICADO"
                            Rpt = New modReportes.rptPedidoDuplicado

                            '/////IMPRESION 
                            Rpt.CargarDatos(Nothing, lstFacturas)
                        Case "PRUEBA LOTE A5"
                            Rpt = New modReportes.rptFacturaNono

                            '/////IMPRESION 
                            Rpt.CargarDatos(lstFacturas)

                        Case Else
                            MessageBox.Show(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1} para Facturación Masiva.",
                                                  PtoVta.vNro, PtoVta.descripcion))
                            modFunciones.FuncUtiles.CerrarBarraDeProgreso(Barra)
                            Return
                    End Select

                    Frm.ReportViewer1.Report = Rpt
                    Frm.ReportViewer1.RefreshReport()
                    '/////CERRAR BARRA DE PROGRESO
                    modFunciones.FuncUtiles.CerrarBarraDeProgreso(Barra)

                    '/////MOSTRAR REPORTE
                    Frm.ShowDialog()
                End If
            Else
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(Barra)
            End If
        Catch ex As Exception
            ' Errors are not raised again; the user sees a generic message and the bar is closed.
            MessageBox.Show("Ocurrio un error al intentar imprimir alguna factura")
            modFunciones.FuncUtiles.CerrarBarraDeProgreso(Barra)
        End Try

    End Sub

#End Region

End Class
