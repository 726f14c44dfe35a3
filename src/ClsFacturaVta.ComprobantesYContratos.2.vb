' Gathers sales-invoice operations on one partial class: repairing invoices whose journal voucher
' number differs from the invoice, loading and reprinting invoices under a new point of sale,
' generating invoices from active contracts, and building invoice lines from product lots. The
' methods share state through the Factura, FacturaLinea and lstFactura properties, and write work
' through IniciarTrn and gettrn, with one transaction per invoice or process. Option Compare Text
' makes the = and <> string tests below case-insensitive, for example the "CTA CTE" and "FACTURA"
' checks.
Option Compare Text

Imports Telerik.ReportViewer.WinForms
Imports Telerik.Reporting
Imports modEntities
Imports modFunciones
Imports MySql.Data.MySqlClient
Imports modReportes

Partial Public Class ClsFacturaVta
    Inherits ClsMain
#Region "Miembros"
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Factura is shared state: ArreglarComprobantesInconsistentes sets it before calling
    ''' ModificaComprobanteAsientoFc, and CargarFacturaFromProductoLote appends lines to it and
    ''' reads its conciliado flag, so it must be set before that call.
    ''' </summary>
    Property Entidad As entidad
    Property Factura As factura
    ''' <summary>
    ''' Holds the line being built in the lot loop; the duplicate-line lambdas in
    ''' CargarFacturaFromProductoLote read it.
    ''' </summary>
    Property FacturaLinea As factura_linea
    Property Producto As producto

    ''' <summary>
    ''' CargarFacturasAImprimir replaces this list, while FacturasContratos only appends to it, so
    ''' it must already hold a list before contracts are invoiced.
    ''' </summary>
    Property lstFactura As List(Of factura)
    Property lstContratoServicio As List(Of contrato_servicio)

#End Region

#Region "Metodos"
#End Region

    Public Sub ArreglarComprobantesInconsistentes(lstProcIds)

        Dim lstProcIdsConError As New List(Of Integer)

        ' All three loads take the whole id list in one query each; the loop then matches rows in
        ' memory per process id.
        Dim LstProcesos = proceso.FillListByProcesoIds(lstProcIds, getConn)
        Dim lstLibroDiario = modEntities.libro_diario.FillListByProcesoIds(lstProcIds, getConn)
        Dim lstFacturas = factura.FillListByProcesoIds(lstProcIds, getConn)

        For Each ProcesoID In lstProcIds

            Dim objFactura = lstFacturas.Find(Function(x) x.proceso_id = ProcesoID)
            Dim objProceso = LstProcesos.Find(Function(x) x.id = ProcesoID)
            Dim lstLibroComp = lstLibroDiario.FindAll(Function(x) x.proceso_id = ProcesoID)
            ' A process id counts as an error when its invoice, its process or its journal rows
            ' are missing.
            If objFactura Is Nothing Or objProceso Is Nothing Or (lstLibroComp Is Nothing OrElse lstLibroComp.Count = 0) Then

                lstProcIdsConError.Add(ProcesoID)
                Continue For
            End If

            ' Collects the distinct voucher numbers containing a dash from the journal rows; two
            ' rows with the same number give one entry.
            Dim lstComprobanteModif As List(Of String) = lstLibroComp.FindAll(Function(x) x.comprobante.Contains("-")).Select(Function(x) x.comprobante).Distinct.ToList
            'NO TIENE QUE ESTAR EN LA LISTA DE COMPROBANTES MODIFICADOS Y LA LISTA TIENE QUE CONTENER UN SOLO COMPROBANTE

            If lstComprobanteModif.Contains(objFactura.nro_factura) OrElse
                lstComprobanteModif Is Nothing OrElse lstComprobanteModif.Count <> 1 Then

                ' Reached when the journal already shows the invoice's own number, or when it
                ' holds zero or several dashed numbers, so there is no single number to act on.
                lstProcIdsConError.Add(ProcesoID)
                Continue For
            End If

            Dim nroComp As String = lstComprobanteModif.First

            ' Each process gets its own transaction, so a failure rolls back only that process,
            ' counts it as an error and the loop goes on.
            IniciarTrn()
            Try
                ' ModificaComprobanteAsientoFc works on the Factura property, so this assignment
                ' must come first.
                Factura = objFactura

                ModificaComprobanteAsientoFc(nroComp)
                gettrn.Commit()
            Catch ex As Exception
                gettrn.Rollback()
                lstProcIdsConError.Add(ProcesoID)
            End Try

        Next

        ' Corrected count is total minus errors; 10 ids with 3 errors report 7 fixed and 3 not
        ' fixed, the two sentences joined without a space. An empty id list shows an empty
        ' message.
        Dim Corregidos = lstProcIds.Count - lstProcIdsConError.Count
        Dim CantError = lstProcIdsConError.Count
        Dim msgResult As String = ""
        If Corregidos > 0 Then
            msgResult = String.Format("Se corrigieron {0} facturas.", Corregidos)
        End If

        If CantError > 0 Then
            msgResult &= String.Format("No se pudieron corregir {0} facturas.", CantError)
        End If

        MessageBox.Show(msgResult, "Atencion", MessageBoxButtons.OK)

    End Sub

    Public Sub CargarFacturasAImprimir(ByVal Desde As Date, ByVal Hasta As Date,
                                       ByVal PtoVtaId As Integer, ByVal ClienteId As Integer,
                                       ByVal tipoFactura As String)
        ' The loaded invoices are kept in lstFactura rather than returned.
        lstFactura = Nothing

        Dim lista As List(Of factura) = New List(Of factura)

        Dim lstPtoVtaId As New List(Of Integer)
        lstPtoVtaId.Add(PtoVtaId)
        ' The single point of sale is wrapped in a list because FillListByPtoVenta takes several
        ' ids.
        lstFactura = factura.FillListByPtoVenta(lstPtoVtaId, Desde, Hasta, False, tipoFactura, ClienteId)
        lstFactura = factura.CargarRelaciones(lstFactura, Nothing, True)

    End Sub

    Public Function ImrimirFacturasActualizarPtoVenta(ByVal grillaFacturas As DataGridView, ByVal NuevoPtoVta As pto_vta, ByVal unaSolaLinea As Boolean) As List(Of factura)

        Dim fcs As List(Of factura) = New List(Of factura)

        Try

            Dim row As DataGridViewRow

            ' The grid must be bound to factura objects, since each selected row's DataBoundItem
            ' is cast to factura.
            For Each row In grillaFacturas.SelectedRows
                fcs.Add(CType(row.DataBoundItem, factura))
            Next

            ' Invoices are processed in the text order of their numbers, one transaction each.
            For Each f In fcs.OrderBy(Function(x) x.nro_factura)

                Try
                    IniciarTrn()

                    Dim fVieja As factura = f
                    ' The clone keeps the values from before the change for the log; f itself is
                    ' changed in place, so the returned list carries the updated objects.
                    Dim fModif As factura = f.Clone

                    f.pto_vta_id = NuevoPtoVta.id
                    f.Pto_vta = NuevoPtoVta
                    ' The new type is the first one that getTipoDeFactura returns for the
                    ' company's IVA condition and the client's IVA.
                    f.tipo = SeleccionarTipoComprobante(f.Entidad)
                    f.conciliado = NuevoPtoVta.conciliado

                    ControlarPtoVentaFiscalFacturaElectronica(f)
                    ' Runs inside the open transaction, so receipt updates commit or roll back
                    ' together with this invoice.
                    ActualziarRecibo(f)

                    ' The log text shows old and new type and number, and the extra fields keep
                    ' the previous point of sale, type, number and date.
                    Dim log = New log("ACTUALIZAR PTO VTA", "factura",
                            "Impresion Factura (" + fModif.tipo + ")" + fModif.nro_factura + " -> (" + f.tipo + ")" + f.nro_factura)
                    log.setAdicional("id", CStr(f.id))
                    log.setAdicional("pto_vta_id_anterior", CStr(fModif.pto_vta_id))
                    log.setAdicional("tipo_anterior", fModif.tipo)
                    log.setAdicional("nro_anterior", fModif.nro_factura)
                    log.setAdicional("fecha_anterior", CStr(fModif.fecha))
                    log.Insert(getConn, gettrn)

                    fVieja = Nothing
                    gettrn.Commit()

                Catch ex As Exception
                    ' A failure rolls back only this invoice and rethrows with just the message,
                    ' stopping the loop; invoices handled earlier stay committed.
                    gettrn.Rollback()
                    Throw New Exception(ex.Message)
                End Try

            Next

            ' This runs after all commits and changes only the first selected invoice in selection
            ' order, not number order. Its lines become one line with quantity 1 whose price is
            ' the sum of price times quantity per line, e.g. 2 x 100 and 50 give 250. fcs.First
            ' throws when no rows are selected.
            If (unaSolaLinea) Then
                Dim factUnaLinea As factura = fcs.First

                Dim linea As New factura_linea

                ' The line text comes from the stored parameter, with the given default text and
                ' description.
                linea.descripcion = parametro.GetValor("Texto_factura_una_linea", "Productos Libros Varios", "Texto que va a la hora de imprimir las facturas consolidando todas las lineas en una sola")
                linea.cantidad = 1
                linea.precio = factUnaLinea.lst_FacturaLinea.Sum(Function(x) x.precio * x.cantidad)
                ' Currency is the first entry of the loaded currency list.
                linea.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
                factUnaLinea.lst_FacturaLinea.Clear()

                factUnaLinea.lst_FacturaLinea.Add(linea)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return fcs
    End Function

    Private Sub ActualziarRecibo(ByVal Factura As factura)
        ' Receipt lines are grouped by recibo_id so each receipt is updated once; three lines
        ' across two receipts give two updates, each copying the invoice's conciliado flag.
        Dim lstRecLinAfectados As List(Of recibo_linea) = recibo_linea.FillListByFactura(Factura.id, getConn)

        Dim lstRecibo = From rl As recibo_linea In lstRecLinAfectados
             Group By rl.recibo_id
             Into gruporecibo_lin = Group
            Select gruporecibo_lin.First.Recibo

        For Each recibo In lstRecibo
            recibo.conciliado = Factura.conciliado
            recibo.Update(getConn, gettrn)
        Next
    End Sub

    Public Sub ImprimirFacturasBelvitix(lstFactura As List(Of factura), ptoVta As pto_vta, ByVal pathGuardar As String)

        ' Points of sale with TIPO_FACTURA set to "E" save electronic PDFs; any other point of
        ' sale shows the preprinted report, ordered by invoice number, in a form that does not
        ' block.
        If (ptoVta.hasAdicional("TIPO_FACTURA", "E")) Then
            Dim fiscal = New ClsFacturaElectronica

            fiscal.GuardarPDF(lstFactura, ptoVta)
        Else
            Dim vista As New FrmConsultaReports

            Dim report As New rptFacturaPreImpresoZenriLinBelvitix(ClsVariablesSesion.Instancia)
            report.CargarDatos(lstFactura.OrderBy(Function(x) x.nro_factura).ToList)

            vista.ReportViewer1.Report = report
            vista.ReportViewer1.RefreshReport()
            vista.Show()
        End If

    End Sub

    Private Function SeleccionarTipoComprobante(entidad As entidad) As String
        ' Only the first type in the list is used; an empty list makes First throw.
        Dim lstTiposDeFactura = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, entidad.iva, False, False, True, True).ToList

        Return lstTiposDeFactura.First
    End Function

#Region "Generador de facturaS"

    Property lstContratos As List(Of contrato)
        Get
            ' The getter never returns Nothing: an unset or Nothing list is replaced by a new
            ' empty one on read.
            If _lstContratos Is Nothing Then _lstContratos = New List(Of contrato)
            Return _lstContratos
        End Get
        Set(value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property

    Public Sub FacturasContratos(Fecha As Date, PeriodoDesde As Date, PeriodoHasta As Date, PtoVta As pto_vta,
                              tipo As String, Observacion As String, Usuario As usuario, PrimerNumeroFc As Integer)

        ' Only active contracts matching the point of sale's conciliado flag are loaded.
        lstContratos = contrato.FillListByActivos(getConn, PtoVta.conciliado, 0, 0, Date.MinValue, Date.MinValue)
        Dim lstFc As List(Of factura) = factura.FillListByTipoEntidadFecha(getConn, 0, "VENTA",
                                                                                 False, PeriodoDesde, PeriodoHasta,
                                                                                 0, Nothing, 0)

        If lstFc.Any Then
            ' Iterates over a copy so RemoveAll can change lstContratos during the loop; any
            ' contract whose id already appears as ticket_proforma on a sales invoice in the
            ' period is dropped, so it is not invoiced twice.
            For Each t In lstContratos.Select(Function(x) x).ToList

                Dim FC As factura = lstFc.Find(Function(f) f.ticket_proforma = CStr(t.id))

                If FC IsNot Nothing Then
                    lstContratos.RemoveAll(Function(x) x.id = t.id)

                End If
            Next

        End If

        For Each contrato In lstContratos

            Dim newFc As factura = New factura()
            With newFc
                .tipo = tipo
                .tipo_factura = "VENTA"
                .entidad_id = contrato.cliente_id
                .conciliado = contrato.conciliado
                ' Stores the contract id so the duplicate check above can match this invoice
                ' later.
                .ticket_proforma = contrato.id
                ' Numbers are point-of-sale number and sequence joined by a dash; with nro 3 and
                ' PrimerNumeroFc 125 this gives 0003-00000125, and the next contract gets 126.
                .nro_factura = String.Format("{0}-{1}", FuncUtiles.CerosAIzq(CStr(PtoVta.nro), 4, "0", True), FuncUtiles.CerosAIzq(CStr(PrimerNumeroFc), 8, "0", True))
                PrimerNumeroFc += 1
                .fecha = Fecha
                .usuario_id = Usuario.entidad_id
                .vencimiento = Fecha
                .observacion = Observacion
                .pto_vta_id = PtoVta.id
                .sucursal_id = PtoVta.sucursal_id
            End With

            Dim NewFcLin As factura_linea

            ' Each contract service becomes one line, with its importe as the price.
            For Each l In contrato.lstContratoServicio
                NewFcLin = New factura_linea

                With NewFcLin

                    .descripcion = l.descripcion
                    .servicio_id = l.servicio_id
                    .cantidad = l.cantidad
                    .bonificacion = l.bonificacion
                    .promocion_linea_id = l.promocion_linea_id
                    .precio = l.importe

                End With

                newFc.lst_FacturaLinea.Add(NewFcLin)
            Next

            lstFactura.Add(newFc)

            ' One payment covers the full total, read after all lines are added; a CTA CTE form of
            ' payment gets one installment due on the invoice date.
            Dim lstPago As pago = New pago
            With lstPago
                .importe = newFc.v_TotalFactura
                .forma_pago_id = contrato.forma_de_pago_id
                If .Forma_pago.tipo = "CTA CTE" Then
                    .PagoCtaCte = New pago_ctacte()
                    .PagoCtaCte.cuotas = 1
                    .PagoCtaCte.vencimiento = Fecha
                End If
            End With
            newFc.lst_Pago.Add(lstPago)

        Next

    End Sub

#End Region

    Public Function CargarFacturaFromProductoLote(ByVal lstProdLote As List(Of producto_lote),
                                                Optional ByVal conciliado? As Boolean = Nothing,
                                                Optional ByVal otraEntidad As entidad = Nothing,
                                                Optional ByVal modificarPrefact As Boolean = False,
                                                Optional ByVal tipoComprobanteSeleccionado As String = "") As Boolean

        ' Appends one line per lot to the Factura property, which must already be set.
        For Each pL In lstProdLote

            FacturaLinea = New factura_linea
            With FacturaLinea

                .Producto = pL.Producto

                .deposito_id = pL.deposito_id
                .producto_id = pL.producto_id
                .Producto.listaPrecioId = pL.Producto.listaPrecioId
                .cantidad = pL.cantidad

                ' Lot number, expiry and lot id are copied only for products that control lots.
                If (pL.Producto.control_lote) Then

                    .vAdicNroLote = pL.nro_lote
                    .vAdicVencimientoLote = pL.vencimiento

                    .ProductoCantidad.npNroLote = pL.nro_lote
                    .ProductoCantidad.npVencimientoLote = pL.vencimiento
                    .ProductoCantidad.npProductoLoteId = pL.id

                End If

                ' A lot quantity of 0 becomes a line quantity of 1.
                If pL.cantidad = 0 Then .cantidad = 1

                .ProductoCantidad.Producto.listaPrecioId = pL.Producto.listaPrecioId
                .Factura = Factura
                .EstadoFila = "N"c
                .descripcion = .vDescripcionOriginal
                .precio = pL.Producto.vPrecioVta
                .cod_bar = pL.Producto.v_CodigoBarra

                'La busqueda de lotes a veces obtiene del producto_lote sin la relacion al objeto con el iva correcto, 
                'estoy optando por sobreescribirlo a tartes de buscar, que es como se usa para buscar el iva dado un precio.
                If (Factura.conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA") Then
                    Dim iva As String
                    ' The default can be a numeric rate or a non-numeric type code; both cases are
                    ' handled below.
                    iva = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                    ' Products with an id use the rate from their calculations for the current
                    ' company; other products take the default only when it is numeric.
                    If pL.Producto.id > 0 Then
                        .iva = pL.Producto.ObtenerIVA(pL.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id),
                                                      True, 0, Date.MinValue, 0, 0)
                        .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                    Else
                        'Si el producto es un resultado del buscar lotes relacionado a productos que no estan en la empresa actual
                        'usar iva por defecto.
                        If IsNumeric(iva) Then .iva = iva
                    End If

                    ' The default replaces a zero rate with a blank or "G" type, and any line with
                    ' a trabajo_precio_id; a numeric default sets the rate and type "G", any other
                    ' default sets only the type.
                    Dim MostrarDefault As Boolean = False
                    If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then
                        MostrarDefault = True
                    End If

                    If .trabajo_precio_id > 0 Then
                        MostrarDefault = True
                    End If

                    If MostrarDefault Then
                        If IsNumeric(iva) Then
                            .iva = iva
                            .vTipoIvaAdic = "G"
                        Else
                            .vTipoIvaAdic = iva
                        End If

                    End If
                End If

                .moneda_id = 1

                .setAdicional("lista_precio_id", pL.Producto.listaPrecioId)

                ' Lines for non-stock products merge into an existing line with the same product,
                ' deposit, order and prefactura line by adding the quantity, so lots of 2 and 3
                ' give one line of 5; stock products always get a new line.
                If .producto_id > 0 AndAlso Not .Producto.es_producto_stk Then 'Produto no Stockeable

                    If Factura.lst_FacturaLinea.Exists(Function(x) x.producto_id = FacturaLinea.producto_id _
                                                                   AndAlso x.deposito_id = FacturaLinea.deposito_id AndAlso x.orden_id = FacturaLinea.orden_id AndAlso x.prefactura_linea_id = FacturaLinea.prefactura_linea_id) Then

                        Dim flVieja = Factura.lst_FacturaLinea.Find(Function(x) x.producto_id = FacturaLinea.producto_id _
                                                                   And x.deposito_id = FacturaLinea.deposito_id AndAlso x.orden_id = FacturaLinea.orden_id AndAlso x.prefactura_linea_id = FacturaLinea.prefactura_linea_id)
                        flVieja.cantidad += FacturaLinea.cantidad
                    Else
                        Factura.lst_FacturaLinea.Add(FacturaLinea)
                    End If

                Else 'Producto Stockeable

                    Factura.lst_FacturaLinea.Add(FacturaLinea)

                End If

            End With

        Next

    End Function

End Class
