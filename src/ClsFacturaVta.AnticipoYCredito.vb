' Completes sale documents after they are built. It sends an invoice to electronic authorization
' or a fiscal printer and stores the number returned, and it consumes pending products from stock.
' It also builds a credit note that returns an advance payment, turns client credit in favour into
' a cobranza receipt, and matches invoice lines with delivery-order lines. All methods work on the
' shared Factura and write through getConn and gettrn, so they run inside the caller's
' transaction. ReciboPorCreditoFavor and QuitarReciboPorCreditoFavor share the lazily created
' ReciboCreditoFavor and PagoEfectivoCreditoFavor, and NotaCreditoDeAnticipo queues its notes in
' lstNCAnticipos.
Option Compare Text
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modEntities
Imports System.Drawing.Printing
Imports modFunciones
Imports modEcom
Imports modFiscal
Imports System.Linq

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain
#Region "Variables"
#End Region
    ''' <summary>
    ''' The point of sale picks the route. A TIPO_FACTURA extra of "E" goes to electronic
    ''' authorization, and an EPSON_TICKET fiscal printer gets a ticket with local numbering. Any
    ''' other fiscal point of sale is printed by document type, and a non-fiscal one does nothing.
    ''' Failures are thrown as exceptions, and msgResponse only gets text on an electronic
    ''' rejection.
    ''' </summary>
    Public Sub EnviarFacturaFiscalOElectronica(hacerUpdateFacturaElectronica As Boolean, Optional ByRef msgResponse As String = "")
        With Factura
            If .Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                If Not iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal) Then Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje)
                ' Kept before authorizing because FacturaFiscal can change the accounting voucher
                ' number; the comparison below then rewrites the journal entry that still carries
                ' the old number.
                Dim vNroComprobanteTmp = .vNroComprobanteContable
                .nro_factura = iFiscal.FacturaFiscal(Factura)
                If iFiscal.oFiscalElectronica.Errmensaje IsNot Nothing Then
                    ' On rejection, the first observation of the first detail response is copied
                    ' to msgResponse so the caller can show the reason, and then the error message
                    ' is thrown.
                    If iFiscal.oFiscalElectronica._objFECAEResponse IsNot Nothing AndAlso iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing Then
                        If CType(iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First, wsfev1.FEDetResponse).Observaciones IsNot Nothing Then
                            msgResponse = CType(iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First, wsfev1.FEDetResponse).Observaciones.First.Msg
                        End If
                    End If
                    Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje)
                End If
                If vNroComprobanteTmp <> .vNroComprobanteContable Then
                    ' A separate controller around the same Factura lets
                    ' ModificaComprobanteAsientoFc work on this invoice with the former voucher
                    ' number.
                    Dim ctrfac As New ClsFacturaVta
                    ctrfac.Factura = Factura
                    ctrfac.ModificaComprobanteAsientoFc(vNroComprobanteTmp)
                End If
                ' With False, the new number stays only in memory until Factura is saved
                ' elsewhere.
                If hacerUpdateFacturaElectronica Then
                    .Update(getConn, gettrn)
                End If
            ElseIf .Pto_vta.vEsFiscal AndAlso Factura.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                Dim nroanterior As Integer
                Dim fEt As New ClsFiscalEPSONTICKET(Factura.Pto_vta)
                ' The last number is read before printing, and the stored number is built from it
                ' plus one; e.g. last 41 gives vNro & "-" & CerosAIzq(42, 8, 0, True).
                nroanterior = fEt.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura)
                fEt.GenerarDocumentoFiscalCantidad(Factura)
                ' Both the invoice and its process take today's date, and both are saved in the
                ' current transaction.
                .fecha = FechaHoy
                .nro_factura = .Pto_vta.vNro & "-" & CerosAIzq(nroanterior + 1, 8, 0, True)
                .Proceso.fecha_operacion = .fecha
                .Proceso.Update(getConn, gettrn)
                .Update(getConn, gettrn)
            ElseIf .Pto_vta.vEsFiscal Then
                If Not iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal) Then Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & " Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                If .tipo_factura = "VENTA" Then
                    iFiscal.FacturaFiscal(Factura)
                ElseIf .tipo_factura = "NOTA DE CREDITO" Then
                    ' A credit note needs its first line linked through CredDeb to an original
                    ' invoice line, since the type and number of that invoice are sent to the
                    ' printer; other tipo_factura values print nothing.
                    iFiscal.NotaCreditoFiscal(Factura, .lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, .lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                ElseIf .tipo_factura = "NOTA DE DEBITO" Then
                    iFiscal.NotaDebitoFiscal(Factura)
                End If
            End If
        End With
    End Sub
#Region "Pendientes"
    Public Sub CargarFacturasPendientes(desde As Date, hasta As Date, sucId As Integer)
        ' Replaces lstFacturaLinea with the pending lines of branch sucId between desde and hasta.
        lstFacturaLinea = modEntities.factura_linea.FillListPendientesBySucursal(desde, hasta, sucId)
    End Sub
    ''' <summary>
    ''' Delivers cantidad units of a pending product from deposit depositoId. It records an egress
    ''' movement tied to the invoice, lowers the deposit stock and the pending quantity, and closes
    ''' the pending record at zero.
    ''' </summary>
    Public Sub ConciliarProductosPendientes(cantidad As Integer, FacturaPendiente As factura_pendiente, depositoId As Integer)
        ' Only a stock of exactly zero stops the delivery; stock is not compared with cantidad.
        If FacturaPendiente.Producto.v_ProductoCantidadSucursalDeposito(depositoId).cantidad = 0 Then
            Throw New Exception("No se encuentra stock del producto " & FacturaPendiente.Producto.descripcion)
        End If
        With FacturaPendiente
            Dim MovCant As New movimiento_cantidad
            MovCant.producto_id = .producto_id
            MovCant.cantidad = cantidad
            MovCant.fechahora = FechaHora
            MovCant.movimiento_estado_id = movimiento_estado.getIdEstado("CONCILIADO PENDIENTE", "EGRESO")
            MovCant.deposito_id = depositoId
            MovCant.usuario_id = CType(modEntities.ClsVariablesSesion.Instancia.Usuario, entidad).id
            MovCant.factura_id = .Factura_linea.factura_id
            MovCant.Insert(getConn, gettrn)

            .Producto.v_ProductoCantidadSucursalDeposito(depositoId).cantidad -= cantidad
            .Producto.v_ProductoCantidadSucursalDeposito(depositoId).Update(getConn, gettrn)

            .cantidad -= cantidad
            ' Example: 5 pending less 3 delivered leaves 2 and the record stays pending;
            ' delivering 2 more reaches 0 and pendiente becomes False.
            If .cantidad = 0 Then
                .pendiente = False
            End If
            .Update(getConn, gettrn)
        End With
    End Sub
#End Region
#Region "Nota Credito Anticipo"
    ''' <summary>
    ''' Builds a credit note that gives back an advance and returns the matching payment for the
    ''' current Factura. The advance invoice is the one named by vFacturaAnticipoIdAdic when that is
    ''' above zero, otherwise the invoice holding the Anticipo line.
    ''' </summary>
    Public Function NotaCreditoDeAnticipo(Anticipo As factura_linea) As modEntities.pago
        Dim FacturaAnticipo As factura
        Dim Fac_ant As factura_linea
        If Anticipo.vFacturaAnticipoIdAdic > 0 Then
            FacturaAnticipo = New factura
            FacturaAnticipo.FillByfactura(Anticipo.vFacturaAnticipoIdAdic, getConn)
        Else
            FacturaAnticipo = Anticipo.Factura
        End If
        ' The original line is matched only by producto_id, so the first line with that product is
        ' used; with no match, the note gets no lines but still gets its payment.
        Fac_ant = FacturaAnticipo.lst_FacturaLinea.Find(Function(x) x.producto_id = Anticipo.producto_id)
        With Anticipo
            Dim cFactN As New modEntities.factura
            ' The note starts as a copy of the advance invoice. It then gets today's date, the
            ' first non-conciliado point of sale of the branch and the session branch, and its
            ' lines and payments are cleared.
            cFactN = FacturaAnticipo.Clone
            With cFactN
                .tipo_factura = "NOTA DE CREDITO"
                .fecha = FechaHoy
                .Pto_vta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) Not x.conciliado)
                .pto_vta_id = .Pto_vta.id
                .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                .lst_FacturaLinea.Clear()
                If Fac_ant IsNot Nothing Then
                    Dim CFacture As New modEntities.factura_linea
                    CFacture = Fac_ant.Clone
                    With CFacture
                        .precio = Anticipo.precio
                        ' The price is made negative whatever its sign: 500 becomes -500, and -500
                        ' stays -500.
                        If .precio > 0 Then .precio *= -1
                        .Factura = cFactN
                        .v_LibroDiario = Anticipo.v_LibroDiario
                        .Factura.lst_FacturaLinea.Add(CFacture)
                        .CredDeb = Nothing
                        ' CredDeb links the new line back to the original advance line, which is
                        ' what the fiscal credit note path reads.
                        .CredDeb.Factura_linea = Fac_ant
                        .CredDeb.Cred_Deb_Linea = CFacture
                    End With
                End If
                .lst_Pago.Clear()
                Dim Pago As New modEntities.pago
                With Pago
                    ' The refund is a peso cash payment of minus the advance price, held by the
                    ' note; the note goes into lstNCAnticipos and is not saved here.
                    .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "EFECTIVO" And x.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos)
                    .forma_pago_id = .Forma_pago.id
                    .importe = Anticipo.precio
                    If .importe > 0 Then .importe *= -1
                    .Factura = Anticipo.Factura
                    cFactN.lst_Pago.Add(Pago)
                    lstNCAnticipos.Add(cFactN)
                End With
                Dim CpPago As modEntities.pago
                ' The returned copy is positive and belongs to Factura, so an advance of 500
                ' yields -500 cash on the note and +500 on the invoice being built.
                CpPago = Pago.Clone
                If CpPago.importe < 0 Then CpPago.importe *= -1
                CpPago.Factura = Factura
                Return CpPago
            End With
        End With
    End Function
#End Region
#Region "Credito a favor"
    ''' <summary>
    ''' Created on first read, so assigning Nothing makes the next read return a new empty recibo;
    ''' ReciboPorCreditoFavor uses this to start over.
    ''' </summary>
    Protected Property ReciboCreditoFavor As recibo
        Get
            If _ReciboCreditoFavor Is Nothing Then
                _ReciboCreditoFavor = New recibo
            End If
            Return _ReciboCreditoFavor
        End Get
        Set(value As recibo)
            _ReciboCreditoFavor = value
        End Set
    End Property
    ''' <summary>
    ''' Same lazy creation as ReciboCreditoFavor; a forma_pago_id of 0 shows that no credit has been
    ''' applied yet in the current run.
    ''' </summary>
    Protected Property PagoEfectivoCreditoFavor As pago
        Get
            If _PagoEfectivoCreditoFavor Is Nothing Then
                _PagoEfectivoCreditoFavor = New pago
            End If
            Return _PagoEfectivoCreditoFavor
        End Get
        Set(value As pago)
            _PagoEfectivoCreditoFavor = value
        End Set
    End Property
    ''' <summary>
    ''' Applies to a conciliated sale paid with client advance payments. The part of each advance
    ''' not covered by the first ledger balance goes into a receipt, paired with a negative peso
    ''' cash line, and one summed positive cash payment is added to Factura.
    ''' SaldoCreditoTodasLasSucursales is passed to both ledger queries.
    ''' </summary>
    Public Sub ReciboPorCreditoFavor(Optional SaldoCreditoTodasLasSucursales As Boolean = False)
        ' A receipt that already has payments means the work was done, so a second call changes
        ' nothing.
        If ReciboCreditoFavor.lst_Pago.Count > 0 Then Exit Sub
        ReciboCreditoFavor = Nothing
        With Factura
            If .conciliado = True AndAlso .tipo_factura = "VENTA" Then
                If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "ANTICIPO" And x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE")) Then
                    With ReciboCreditoFavor
                        .fechahora = Factura.fecha
                        .cliente_id = Factura.entidad_id
                        .tipo = "X"
                        .conciliado = False
                        .tipo_recibo = "COBRANZA"
                        .comunicacion_linea_id = Factura.comunicacion_linea_id
                        .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                        .usuario_id = CType(modEntities.ClsVariablesSesion.Instancia.Usuario, entidad).id
                        .PtoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) Not x.conciliado)
                        .pto_vta_id = .PtoVta.id
                        ' The receipt number joins the point-of-sale number and ReturnLastNro,
                        ' each through CerosAIzq, with a hyphen.
                        .nro_recibo = CerosAIzq(.PtoVta.nro, 4, "0", True) & "-" & CerosAIzq(.ReturnLastNro, 8, "0", True)
                    End With
                    PagoEfectivoCreditoFavor = Nothing
                    'Se calcula la cantidad de pagos que se van a aplicar a partir de los saldos existentes 
                    Dim lstPagos As List(Of modEntities.pago) = .lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "ANTICIPO" And x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE"))
                    Dim ImportePesosAnticoipos As Decimal = lstPagos.Sum(Function(x) x.ImportePesos)
                    Dim importeControlar As Decimal = 0
                    Dim importeAplicado As Integer = 0
                    For Each i In lstPagos
                        Dim ImportePesosAplicar As Decimal = i.ImportePesos 'Importe del pago (i) en pesos al tipo de cambio del anticipo. i es el pago por el cual quiero compensar los saldos.
                        'Buscamos el saldo que existe del pago (i)
                        Dim Saldo As Decimal = (libro_diario.getSaldoAFecha(getConn, i.Forma_pago.cuenta_id, Date.MinValue, SaldoCreditoTodasLasSucursales, Factura.Cliente.entidad_id, True, Nothing, Nothing) * -1) - importeControlar
                        ' Example: a payment of 1000 with a balance of 300 leaves 700 to apply and
                        ' uses up the 300; with a balance of 1200 the whole payment is covered and
                        ' nothing is applied.
                        If Saldo >= i.ImportePesos Then
                            ImportePesosAnticoipos -= i.ImportePesos
                            importeControlar += i.ImportePesos
                            Saldo -= i.ImportePesos
                            ImportePesosAplicar = 0
                        Else
                            ImportePesosAplicar = i.ImportePesos - Saldo
                            importeControlar += Saldo
                            Saldo -= Saldo
                        End If
                        If Saldo <= 0 And ImportePesosAplicar > 0 Then
                            ' The second query, with its flag False, must hold at least the amount
                            ' to apply, or the whole run stops with an exception.
                            If (libro_diario.getSaldoAFecha(getConn, i.Forma_pago.cuenta_id, Date.MinValue, SaldoCreditoTodasLasSucursales, Factura.Cliente.entidad_id, False, Nothing, Nothing) * -1) < ImportePesosAplicar Then 'Controla que no aplique más crédito que el que posee el cliente.
                                Throw New Exception("El cliente no tiene suficiente crédito a favor.")
                            End If
                            Dim pg As modEntities.pago = i.Clone
                            pg.importe = ImportePesosAplicar
                            importeAplicado += ImportePesosAplicar
                            ' The receipt gets the applied amount and an equal negative cash line,
                            ' so its payments net to zero.
                            ReciboCreditoFavor.lst_Pago.Add(pg)
                            Dim PagoEfectivo As modEntities.pago
                            PagoEfectivo = pg.Clone
                            PagoEfectivo.Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.aplicable.ToUpper.Contains("CLIENTE") And x.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos)
                            PagoEfectivo.forma_pago_id = PagoEfectivo.Forma_pago.id
                            ' Only the first applied payment adds an object to Factura.lst_Pago;
                            ' later ones add to that same object, so the invoice ends with one
                            ' cash payment for the total.
                            If PagoEfectivoCreditoFavor.forma_pago_id = 0 Then 'Porque esto se va a utilizar para sumar los valores a aplicar de credito luego, y para cada uno guarsarse en la factura.
                                PagoEfectivoCreditoFavor = PagoEfectivo.Clone
                                Factura.lst_Pago.Add(PagoEfectivoCreditoFavor)
                            Else
                                PagoEfectivoCreditoFavor.importe += PagoEfectivo.importe
                            End If
                            PagoEfectivo.importe *= -1
                            ReciboCreditoFavor.lst_Pago.Add(PagoEfectivo)
                            ' The advance keeps only the covered part: 1000 less 700 leaves 300,
                            ' and a payment brought to 0 leaves the invoice. The loop walks
                            ' lstPagos, a separate list from FindAll, so removing from .lst_Pago
                            ' does not change what is being enumerated.
                            i.importe -= ImportePesosAplicar
                            If i.importe = 0 Then .lst_Pago.Remove(i)
                        End If

                    Next
                    ' One peso line labelled with Factura.v_PrefijoTipoNro is added even when no
                    ' payment was applied.
                    Dim nLinRecCF As New recibo_linea
                    nLinRecCF.Recibo = ReciboCreditoFavor
                    nLinRecCF.descripcion = "Crédito a Favor " & Factura.v_PrefijoTipoNro
                    nLinRecCF.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    ReciboCreditoFavor.lst_ReciboLinea.Add(nLinRecCF)
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Discards the receipt and removes the summed cash payment from Factura, so the next
    ''' ReciboPorCreditoFavor call starts with an empty receipt.
    ''' </summary>
    Private Sub QuitarReciboPorCreditoFavor()
        ReciboCreditoFavor = Nothing
        Factura.lst_Pago.Remove(PagoEfectivoCreditoFavor)
    End Sub

#End Region
#Region "ControlarlstFacturaLinea"
    ''' <summary>
    ''' Lo que hace el metodo es controlar que si los productos que lleva (Factura y Remito) la cantidad facturada y la de entrega sean iguales.
    ''' </summary>
    Public Sub ControlarFacturaLineasParaEntrega()
        Dim LstFacLinea As New List(Of factura_linea)
        ' Only lines with a product are rebuilt. Lines with producto_id 0 are kept as they are in
        ' the list assigned back to Factura.
        For Each FacLinea In Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id <> 0)
            ' Total is the quantity that the delivery lines of this invoice line say will be
            ' delivered.
            Dim Total As Decimal = FacLinea.lst_OrdenEntregaLinea.Sum(Function(x) x.cantidad)
            If FacLinea.cantidad < Total Then
                ' Example: 5 invoiced with delivery lines of 3 and 2 gives a difference of 2, and
                ' the line of 2 drops to 0. With lines of 3 and 4, no line equals 2, so the list
                ' is replaced by one copy of the first line set to 5.
                Dim Diferencia As Decimal = Math.Abs(FacLinea.cantidad - Total)
                Dim ord As New orden_entrega_linea
                If FacLinea.lst_OrdenEntregaLinea.Find(Function(x) x.cantidad = Diferencia) IsNot Nothing Then
                    ord = FacLinea.lst_OrdenEntregaLinea.Find(Function(x) x.cantidad = Diferencia)
                    ord.cantidad -= Diferencia
                Else
                    ord = FacLinea.lst_OrdenEntregaLinea.First.Clone
                    ord.cantidad = FacLinea.cantidad
                    FacLinea.lst_OrdenEntregaLinea = Nothing
                    FacLinea.lst_OrdenEntregaLinea.Add(ord)
                End If
            ElseIf FacLinea.cantidad > Total Then
                ' Example: 5 invoiced against 3 to deliver adds 2 to the first delivery line. With
                ' no delivery lines, one new line for all 5 is made, taking its deposit from the
                ' Deposito por Defecto parameter of the session branch.
                If FacLinea.lst_OrdenEntregaLinea.Count > 0 Then
                    FacLinea.lst_OrdenEntregaLinea.First.cantidad += (FacLinea.cantidad - Total)
                Else
                    Dim NuevaLinea As New orden_entrega_linea
                    With NuevaLinea
                        .cantidad = FacLinea.cantidad
                        .factura_linea_id = FacLinea.id
                        .Factura_linea = FacLinea
                        .cod_bar = FacLinea.cod_bar
                        .deposito_id = parametro.GetValor("Deposito por Defecto", modEntities.ClsVariablesSesion.Instancia.Sucursal.id.ToString, "Deposito predeterminado de la sucursal", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                        .descripcion = FacLinea.descripcion
                        .producto_id = FacLinea.producto_id
                        .Producto = FacLinea.Producto
                        .tipo_entrega = "RETIRA DE DEPOSITO"
                    End With
                    FacLinea.lst_OrdenEntregaLinea.Add(NuevaLinea)
                End If
            End If
            Dim fl As New factura_linea
            ' fl ends up as the same object as FacLinea, so the filter below keeps every product
            ' line and every line without a product, in their original order.
            fl = FacLinea
            LstFacLinea.Add(fl)
        Next
        Factura.lst_FacturaLinea = Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id = 0 OrElse LstFacLinea.Contains(x))
    End Sub
#End Region
#Region "Actualizar Orden Entrega Lines"
    ''' <summary>
    ''' Links each delivery-order line named by an invoice line to that line's id, then writes the
    ''' invoice number on each distinct delivery order. Factura lines must have their ids and
    ''' Factura.nro_factura its final value before this runs, since both are copied.
    ''' </summary>
    Public Sub ActualizarOrdenEntregaLineas()
        Try
            Dim OrdenLinea As orden_entrega_linea
            Dim lsOE As New List(Of orden_entrega)
            For Each i In Factura.lst_FacturaLinea
                OrdenLinea = New orden_entrega_linea
                OrdenLinea.FillByorden_entrega_linea(i.v_orden_entrega_linea_id, getConn)
                OrdenLinea.factura_linea_id = i.id
                OrdenLinea.Update(getConn, gettrn)
                ' Orders are compared by id, so an order shared by several lines is updated once.
                If lsOE.Find(Function(x) x.id = OrdenLinea.Orden_entrega.id) Is Nothing Then
                    lsOE.Add(OrdenLinea.Orden_entrega)
                End If
            Next
            For Each OrdE In lsOE
                OrdE.nro_factura = Factura.nro_factura
                OrdE.Update(getConn, gettrn)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region
End Class
