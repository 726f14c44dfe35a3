' Turns a list of orders into sales invoices, using the class's shared connection and transaction,
' and then handles electronic authorisation and printing. FacturarPedidos walks the orders in
' delivery-route order. For each order that has lines to invoice, it reserves a number and a
' process, inserts the invoice and its lines, recalculates taxes, moves stock, records the
' payment, an optional legend and interests, and posts the accounting entries.
' ControlarPtoVentaFiscalFacturaElectronica then asks the fiscal service for the final number, and
' UpdateFacturaLibroDiario moves the entries just posted from the provisional number to that one.
' The class fields Factura and lstFactura are overwritten for each order and each call. Option
' Compare Text makes the `=` and Select Case string tests below case-insensitive, but not the
' String.Equals calls.
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports modFunciones
Imports modFiscal
Imports modReportes
Imports Telerik.ReportViewer.WinForms
Imports Newtonsoft.Json
Imports Telerik.Reporting
Imports modStock
Imports System.Drawing.Printing

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Orders are sorted by zone and then by orden_reparto, so invoice numbers follow the delivery
    ''' route. lstProcesoIds receives the process id of every invoice created. msjAvisoFacturacion
    ''' collects one line for each order skipped for lack of stock.
    ''' </summary>
    Public Sub FacturarPedidos(
       lstPedidos As List(Of pedido),
       PtoVtaDeFacturacion As pto_vta,
       fechaDeFacturacion As Date,
       formaDePago As forma_pago,
       TipoDeEntrega As String,
       DepositoId As Integer,
       Optional ByVal imprimirObs As Boolean = False,
       Optional ByRef lstProcesoIds As List(Of Integer) = Nothing,
       Optional ByRef msjAvisoFacturacion As String = ""
       )
        ' Any failure is rethrown as a plain Exception carrying only the original message text.
        Try
            ' The list is ByRef, so a list created here is handed back to the caller as well.
            If lstProcesoIds Is Nothing Then
                lstProcesoIds = New List(Of Integer)
            End If

            'Default
            Dim FacturarConStockNegativo = If(parametro.GetValor("FACTURAR CON STOCK NEGATIVO", "SI", "SI: para facturar con stock negativo, NO: para facturar solamente los productos para los cuales hay productos en stock", ClsEnumerados.Acceso.CONFIGURACION, "").Equals("SI"), True, False)
            Dim tieneLineasAFacturar As Boolean = False
            ' Replaced on every call, so it only holds the invoices created in this run.
            lstFactura = New List(Of factura)
            For Each oPedido In lstPedidos.OrderBy(Function(p) p.ClienteSucursal.zona_id) _
                                        .ThenBy(Function(p) p.ClienteSucursal.orden_reparto)

                ' With negative stock allowed, an order qualifies when any line has
                ' factura_linea_id 0. Otherwise that result is replaced by a check over pending
                ' lines only: a line without a product, or a product with stock above 0 in the
                ' deposit.
                tieneLineasAFacturar = oPedido.lst_Pedido_linea.Find(Function(x) x.factura_linea_id = 0) IsNot Nothing
                If Not FacturarConStockNegativo Then
                    tieneLineasAFacturar = oPedido.v_lstPedidoLineaPendiente.Exists(Function(x) VerificarTipoLineaDePedido(x, DepositoId))
                End If
                If tieneLineasAFacturar Then
                    'Creo nueva Factura
                    Factura = New factura()
                    Factura.conciliado = PtoVtaDeFacturacion.conciliado
                    Factura.entidad_id = oPedido.ClienteSucursal.cliente_id
                    Factura.usuario_id = oPedido.vendedor_id
                    Factura.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    Factura.fecha = fechaDeFacturacion
                    Factura.vencimiento = fechaDeFacturacion
                    ' getTipoDeFactura returns the allowed letters for the company and client IVA
                    ' conditions, and only the first is used.
                    Dim lsttipo As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, CType(oPedido.ClienteSucursal.Cliente, entidad).iva, False, PtoVtaDeFacturacion.vEsImpresoraFiscal, True, True, False).FirstOrDefault
                    ' A conciliated invoice takes the computed letter, and an unconciliated one is
                    ' always "B". A conciliated invoice with no computed letter keeps whatever
                    ' tipo the new factura already had.
                    If Factura.conciliado AndAlso lsttipo IsNot Nothing Then
                        Factura.tipo = lsttipo
                    ElseIf Not Factura.conciliado Then
                        Factura.tipo = "B"
                    End If

                    Factura.tipo_factura = "VENTA"
                    Factura.pto_vta_id = PtoVtaDeFacturacion.id
                    Factura.Pto_vta = PtoVtaDeFacturacion
                    ' Pido un Nro de Factura
                    Dim FacturaCreate As New ClsVentaAgilProdCant
                    FacturaCreate.Factura = Factura
                    ' On fiscal points of sale with a configured fiscal device, the device is
                    ' checked before a number is requested. Epson ticket printers use their own
                    ' class and are initialised only when the check passes; other brands reuse or
                    ' create FacturaCreate.iFiscal.
                    With PtoVtaDeFacturacion
                        'Poner en la venta (en el caso de que sea fiscal) el PtoVtaFiscal por DEFAULT
                        If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                            If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                                Dim oFiscalEpTicket As New modFiscal.ClsFiscalEPSONTICKET(PtoVtaDeFacturacion)
                                If oFiscalEpTicket.ControlarSiTieneFiscal Then
                                    oFiscalEpTicket.InicializarFinalizar(False)
                                End If
                            Else
                                If FacturaCreate.iFiscal Is Nothing Then
                                    FacturaCreate.iFiscal = New modFiscal.ClsFiscal
                                End If
                                FacturaCreate.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal)

                            End If


                        End If

                    End With
                    ' This is a provisional number on electronic points of sale.
                    ' ControlarPtoVentaFiscalFacturaElectronica replaces it later.
                    Factura.nro_factura = FacturaCreate.GetPrefijoNroFactura(Factura.tipo, PtoVtaDeFacturacion)

                    Factura.observacion = oPedido.observaciones.Trim
                    Factura.setAdicional("imprimir_observaciones", IIf(imprimirObs, 1, 0))

                    ' The driver id is copied only when it is numeric, so an empty or text value
                    ' is dropped.
                    Dim vAdicChoferId As String = oPedido.getAdicional("CHOFER_ID")
                    If IsNumeric(vAdicChoferId) Then
                        Factura.setAdicional("CHOFER_ID", vAdicChoferId)
                    End If

                    'creo un proceso de ventas
                    Factura.Proceso = New proceso("FACTURA VENTA", Factura.nro_factura, Factura.fecha, "")
                    ' The process carries the invoice number and is inserted first, because its id
                    ' is stored on the invoice and later on the payment.
                    Factura.proceso_id = Factura.Proceso.Insert(getConn, gettrn)
                    lstProcesoIds.Add(Factura.proceso_id)
                    'Agrego el Cliente a la factura
                    Factura.cliente_sucursal_id = oPedido.cliente_sucursal_id
                    'Creo la Factura
                    Factura.entrega_local = Not TipoDeEntrega.Equals("ENVIO")
                    ' The invoice is inserted before its lines so that Factura.id exists for
                    ' factura_id and for the payment.
                    Factura.Insert(getConn, gettrn)
                    lstFactura.Add(Factura)
                    ' Agrego las Lineas
                    For Each det In oPedido.v_lstPedidoLineaPendiente.FindAll(Function(x) FacturarConStockNegativo OrElse VerificarTipoLineaDePedido(x, DepositoId)).OrderBy(Function(x) x.vOrdenAdic).ThenBy(Function(x) (x.promocion_linea_id > 0 And x.producto_id = 0)).ToList 'Permite que se agreguen primero, los registros de la promo que no posean abiertos
                        ' The pre-filter only required stock above 0, so a line is checked again
                        ' against its full quantity. With stock 3 and cantidad 5, the line passes
                        ' the filter but throws here, which ends the whole run.
                        If Not FacturarConStockNegativo Then
                            If det.producto_id > 0 Then
                                If det.cantidad > det.Producto.v_ProductoCantidadSucursalDeposito(DepositoId).cantidad Then
                                    Throw New Exception("No hay stock disponible.")
                                End If
                            End If
                        End If

                        Dim fl As New factura_linea
                        ' The line joins the invoice list right away. Promotion distribution, tax
                        ' recalculation, stock movement and interests all work over this list.
                        Factura.lst_FacturaLinea.Add(fl)
                        fl.descripcion = det.descripcion
                        fl.promocion_linea_id = det.promocion_linea_id
                        fl.iva = det.iva
                        fl.precio = det.precio
                        fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                        fl.producto_id = det.producto_id
                        fl.Producto = det.Producto
                        fl.cod_bar = det.v_ProdCodigo
                        fl.factura_id = Factura.id
                        fl.adicionales = det.adicionales
                        fl.cantidad = det.cantidad
                        fl.bonificacion = det.bonificacion
                        ' The deposit is set only on lines not flagged to skip stock movement, and
                        ' the flag itself is carried over to the invoice line.
                        If Not det.vExcluirMovStockAdic Then
                            fl.v_deposito_id = DepositoId
                            fl.deposito_id = DepositoId
                        End If
                        fl.vExcluirMovStockAdic = det.vExcluirMovStockAdic
                        fl.vAdicListaPrecioId = det.Pedido.vAdicListaPrecioId

                        ' En caso que se necesite el stk
                        If fl.producto_stk_id > 0 Then
                            fl.costo = fl.Producto_stk.vCostoBruto
                        ElseIf fl.producto_id > 0 Then
                            fl.costo = fl.Producto.vCostoBruto
                        Else
                            If fl.trabajo_precio_id > 0 Then
                                If cfg_Configuracion.Param_USA_COSTOS_TRABAJOS Then
                                    fl.costo = fl.TrabajoPrecio.costo
                                Else
                                    fl.costo = fl.TrabajoPrecio.precio_vta
                                End If
                            Else
                                fl.costo = 0
                            End If
                        End If

                        ' The order line is linked to its invoice line and saved. This link is
                        ' what the factura_linea_id = 0 test uses to tell invoiced lines from
                        ' uninvoiced ones.
                        fl.Insert(getConn, gettrn)
                        det.factura_linea_id = fl.id
                        det.Update(getConn, gettrn)
                    Next

                    ' These run only after every line is inserted, because they work over the
                    ' whole lst_FacturaLinea.
                    DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)
                    RecalcularImpuestos(Factura, False)
                    RecalcularImpuestos(Factura, True)

                    'Actualizo los estoks y/o movimientos
                    Dim oProductoCantidad As New ClsProductoCantidad
                    oProductoCantidad.Factura = Factura
                    Dim vTipoMov As String = ""
                    ' tipo_factura was set to "VENTA" above, so this always resolves to "VENTA"
                    ' here.
                    Select Case Factura.tipo_factura
                        Case "VENTA"
                            vTipoMov = "VENTA"
                        Case "NOTA DE CREDITO"
                            vTipoMov = "NC"
                        Case "NOTA DE DEBITO"
                            vTipoMov = "ND"
                    End Select
                    oProductoCantidad.ActualizarStockYMovimientos(vTipoMov, 0)

                    'Creando Pago
                    Dim oPago As New pago()
                    oPago.factura_id = Factura.id
                    oPago.importe = Factura.v_TotalFactura
                    ' With no payment method given, the first method whose name contains "cta cte"
                    ' is used. First throws if there is none.
                    If formaDePago Is Nothing Then
                        oPago.forma_pago_id = (From fp As forma_pago In ClsEnumerados.Instancia.Formas_Pago Where fp.nombre.ToLower.Contains("cta cte")).ToList.First.id
                    Else
                        oPago.forma_pago_id = formaDePago.id
                    End If
                    oPago.proceso_id = Factura.proceso_id
                    ' The payment always covers the full v_TotalFactura.
                    oPago.Insert(getConn, gettrn)
                    'Si es cta cte, inserto la cta cte
                    If formaDePago Is Nothing OrElse formaDePago.nombre.ToLower.Contains("cta cte") Then
                        Dim pagoCtaCte As New pago_ctacte()
                        pagoCtaCte.pago_id = oPago.id
                        pagoCtaCte.cuotas = 1
                        pagoCtaCte.vencimiento = FechaHoy
                        pagoCtaCte.Insert(getConn, gettrn)
                    End If

                    ''Grabar Leyenda de Descuento Efectivo Para Reparto.
                    Dim vLeyendaDto As String = cfg_Configuracion.Param_DESCUENTO_EFECTIVO_REPARTO
                    Dim vLeyenda As String = cfg_Configuracion.Param_LEYENDA_DESCUENTO_REPARTO
                    Dim vValDtoEfectivoReparto As Decimal
                    Dim vDtoRepartoPorcentaje As Decimal
                    Dim vDtoRepartoImporte As Decimal
                    Dim vImporteReparto As Decimal
                    ' The legend is written only when both configuration values are non-blank.
                    ' Example: total 950 with bonification 50 gives a base of 1000. A value of 10
                    ' then gives a discount of 100.00 and a payable amount of 900.00, which fill
                    ' {0} and {1}.
                    If Not String.IsNullOrWhiteSpace(vLeyendaDto) AndAlso Not String.IsNullOrWhiteSpace(vLeyenda) Then

                        ' If the percentage does not parse, the legend text is stored as
                        ' configured, with no values filled in.
                        If Decimal.TryParse(vLeyendaDto, vValDtoEfectivoReparto) Then
                            vImporteReparto = Factura.v_TotalBonificacion + Factura.v_TotalFactura
                            vDtoRepartoPorcentaje = vImporteReparto * (vValDtoEfectivoReparto / 100)
                            vDtoRepartoPorcentaje = Math.Round(vDtoRepartoPorcentaje, 2) 'Para que si hay diferencia en el descuento efectivo se ajuste con el importe a pagar final.
                            vDtoRepartoImporte = Math.Round(vImporteReparto - vDtoRepartoPorcentaje, 2)
                            vLeyenda = String.Format(vLeyenda, vDtoRepartoPorcentaje, vDtoRepartoImporte)
                        End If

                        Dim lstLeyenda As New Dictionary(Of String, String)
                        lstLeyenda.Add("leyendaDescuentoReparto", vLeyenda)
                        ' The legend replaces any JSON already on the invoice.
                        Factura.json = JsonConvert.SerializeObject(lstLeyenda)
                        Factura.Update(getConn, gettrn)
                    End If
                    ' Interests change the lines, so the lines are saved after them. The interest
                    ' tax is applied next and the tax rows are saved last.
                    AplicarInteresesCtaCte()
                    AplicarInteresesTarjeta()

                    For Each det In Factura.lst_FacturaLinea
                        det.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Next

                    AplicarInteresesCtaCteImpuesto()

                    For Each ilinea In Factura.lst_FacturaImpuesto
                        ilinea.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Next

                    'Guarda a la Contabilidad
                    Dim oMoneda As New moneda
                    ' Accounting uses the first currency in the list, and the new moneda is
                    ' discarded.
                    oMoneda = ClsEnumerados.Instancia.lst_Moneda.First

                    ' Entries are posted under the provisional number. The electronic step that
                    ' follows looks them up by that number to renumber them.
                    ClsVentaContable.VentaContable(Factura, oMoneda, ClsVariablesSesion.Instancia, Nothing)
                    ControlarPtoVentaFiscalFacturaElectronica(Factura)

                ElseIf Not tieneLineasAFacturar AndAlso Not FacturarConStockNegativo Then
                    ' Reached only when the stock check is active and the order had nothing to
                    ' invoice.
                    msjAvisoFacturacion &= $"El Pedido Nro. {oPedido.nro} no se facturó ya que sus Productos no poseen stock." & vbNewLine
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on points of sale with TIPO_FACTURA "E", and refuses any invoice that already has
    ''' a fe_cae. A clone keeps the old number so the journal rows can be found after FacturaFiscal
    ''' returns the new one. A non-null Errmensaje, or a failed device check, throws.
    ''' </summary>
    Sub ControlarPtoVentaFiscalFacturaElectronica(ByVal FacturaUpdate As factura)
        If FacturaUpdate.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
            If FacturaUpdate.getAdicional("fe_cae").Length > 0 Then
                Throw New Exception("Alguna de las facturas seleccionadas ya tienen un CAE asignado." & vbNewLine & "Factura Nro.: " & FacturaUpdate.nro_factura)
            End If
            Dim oIFiscal As New ClsFiscal
            If oIFiscal.ControlarSiTieneFiscal(FacturaUpdate.Pto_vta.PtoVtaFiscal) Then

                Dim facturaAnterior = FacturaUpdate.Clone()

                FacturaUpdate.nro_factura = oIFiscal.FacturaFiscal(FacturaUpdate)
                If Not oIFiscal.oFiscalElectronica.Errmensaje Is Nothing Then
                    Throw New Exception(oIFiscal.oFiscalElectronica.Errmensaje)
                Else
                    UpdateFacturaLibroDiario(FacturaUpdate, facturaAnterior)
                End If
            Else
                Throw New Exception(oIFiscal.oFiscalElectronica.Errmensaje)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves the invoice with its new number, then finds the journal rows filed under the old
    ''' number for the same entity. Each row is rewritten with the new number and the invoice's
    ''' conciliado flag.
    ''' </summary>
    Friend Sub UpdateFacturaLibroDiario(FacturaUpdate As factura, facturaAnterior As factura)
        FacturaUpdate.Update(getConn, gettrn)
        'Actualizo la Factura en el libro Diario
        Dim lstLibroDiario As New List(Of libro_diario)

        'Obtengo los mov del libro diario de la factura Anterior.
        Dim lstComprobante As New List(Of String)
        lstComprobante.Add(facturaAnterior.nro_factura)
        lstLibroDiario = libro_diario.FillListByComprobantes(lstComprobante, getConn, facturaAnterior.entidad_id, 0, Nothing)
        For Each ldFactura In lstLibroDiario
            ldFactura.comprobante = FacturaUpdate.nro_factura
            ldFactura.conciliado = FacturaUpdate.conciliado
            ldFactura.Update(getConn, gettrn)
        Next

    End Sub

    ''' <summary>
    ''' Electronic points of sale save PDFs. Otherwise the report is chosen by the trimmed,
    ''' upper-cased vComprobanteFacturaAdic and shown modally. Every path closes the progress bar,
    ''' and any error is reported with one generic message.
    ''' </summary>
    Friend Sub ImprimirFacturasPedidos(ByVal lstFacturas As List(Of factura), ByVal PtoVta As pto_vta)
        Dim wfrm As New Form
        Try

            wfrm = FuncUtiles.CargarBarraDeProgreso("IMPRIMIENDO FACTURAS")
            If lstFacturas.Any Then
                If PtoVta.hasAdicional("TIPO_FACTURA", "E") Then
                    Dim oFacturaElectronica As New ClsFacturaElectronica
                    oFacturaElectronica.GuardarPDF(lstFacturas, PtoVta)
                    FuncUtiles.CerrarBarraDeProgreso(wfrm)
                Else
                    Using frm As New FrmConsultaReports
                    ' Declared As Object, so CargarDatos is called late-bound, and the two report
                    ' classes take different arguments.
                    Dim rpt As Object
                    Select Case PtoVta.vComprobanteFacturaAdic.Trim.ToUpper
                        Case "FACTURA DUPLICADO"

                            rpt = New modReportes.rptPedidoDuplicado
                            rpt.CargarDatos(Nothing, lstFacturas)
                        Case "PRUEBA LOTE A5"
                            rpt = New modReportes.rptFacturaPellaria
                            rpt.CargarDatos(lstFacturas)
                        Case Else
                            FuncUtiles.CerrarBarraDeProgreso(wfrm)
                            MessageBox.Show(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1} para Facturación Masiva.", PtoVta.vNro, PtoVta.descripcion))
                            ' Leaving here still disposes frm through the Using block.
                            Exit Sub
                    End Select
                    frm.ReportViewer1.Report = rpt
                    frm.ReportViewer1.RefreshReport()
                    FuncUtiles.CerrarBarraDeProgreso(wfrm)
                    frm.ShowDialog()
                    End Using
                End If
            Else
                FuncUtiles.CerrarBarraDeProgreso(wfrm)
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error al intentar imprimir alguna factura")
            FuncUtiles.CerrarBarraDeProgreso(wfrm)
        End Try

    End Sub
    ''' <summary>A pending order line is invoiced when it moves no stock or its product has stock in the deposit.</summary>
    Private Function VerificarTipoLineaDePedido(pl As pedido_linea, depositoId As Integer) As Boolean
        ' OrElse stops before Producto is read for lines without a product.
        Return pl.producto_id = 0 OrElse pl.Producto.v_ProductoCantidadSucursalDeposito(depositoId).cantidad > 0
    End Function

End Class
