' Partial class of the sales-invoice logic that prompts for quantities, adjusts a due date to a
' current-account payment, and repairs invoices whose journal entries carry a different voucher
' number. It also moves selected invoices to a new point of sale before printing, prints them, and
' builds in-memory invoices from active contracts for a period. Methods share the instance state
' Factura, lstFactura and lstContratos. Database writes run inside the transaction opened by
' IniciarTrn and ended through gettrn with Commit or Rollback, one transaction per invoice.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data
Imports Newtonsoft.Json
Imports Telerik.WinControls.UI
Imports Telerik.ReportViewer.WinForms
Imports Telerik.Reporting
Imports modReportes
Imports OfficeOpenXml
Imports modEstilos
Imports modEntities
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "TOOLTIPS"

#End Region

    ''' <summary>
    ''' Asks the user how many copies or units to use, defaulting to the list size or to the summed
    ''' cantidad of its items. Items 2 and 3 give 5 and show the dialog; 1 or less returns directly
    ''' without asking; Cancel returns 0.
    ''' </summary>
    Public Shared Function getCantidad(lst As IList, titulo As String, mje As String) As Integer
        Dim Cant As Integer
        Cant = lst.Count

        If lst IsNot Nothing AndAlso lst.Count > 0 Then
            Dim pi As Reflection.PropertyInfo
            ' The property is looked up on the first item's type only, so every item is read with
            ' that same PropertyInfo.
            pi = lst(0).GetType.GetProperty("cantidad")
            If Not (pi Is Nothing) Then
                ' Values are summed as Decimal and then converted to Int32, so fractional
                ' quantities are rounded in the total.
                Cant = Convert.ToInt32(lst.Cast(Of Object).Select(Function(x) CDec(pi.GetValue(x, Nothing))).ToList.Sum)
            End If
        End If

        If Cant > 1 Then
            ' The dialog's choices are the one-based positions of the items, so their count
            ' follows the list length, not the summed quantity.
            Dim Values As List(Of Integer) = lst.Cast(Of Object).Select(Function(x) lst.IndexOf(x) + 1).ToList()
            Dim f As New FrmIngresar(mje,
                                    titulo,
                                    Values, "", "", Cant)

            ClsEstilo.AplicarEstilo(f, modEntities.ClsVariablesSesion.Instancia)

            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The chosen number comes back through the form's Tag, which must hold a value
                ' CInt can convert.
                Cant = CInt(f.Tag)
            Else
                Return 0
            End If
        End If

        Return Cant
    End Function

    ''' <summary>
    ''' Same prompt driven by a plain maximum: numMax 3 offers 1, 2 and 3 with 3 preselected; 1 or
    ''' less returns numMax unchanged, Cancel returns 0.
    ''' </summary>
    Public Shared Function getCantidad(numMax As Integer, titulo As String, mje As String) As Integer
        Dim Cant As Integer
        Cant = numMax

        If numMax > 1 Then
            Dim Values As New List(Of Integer)
            For index = 1 To numMax
                Values.Add(index)
            Next

            Dim f As New FrmIngresar(mje,
                                    titulo,
                                    Values, "", "", Cant)

            ClsEstilo.AplicarEstilo(f, modEntities.ClsVariablesSesion.Instancia)

            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                Cant = CInt(f.Tag)
            Else
                Return 0
            End If
        End If

        Return Cant
    End Function

#Region "Metodos Publicos"

    ''' <summary>
    ''' Bounds the due-date picker by the invoice date and, when asked, aligns it with the first
    ''' client current-account payment, showing a four-second tooltip only if the date really
    ''' changed.
    ''' </summary>
    Public Sub AdecuarVencimiento(ByRef dtpVencimiento As DateTimePicker, fechaFactura As Date, actualizarPorCtaCte As Boolean)
        ' Read before MinDate is raised, because raising MinDate can move the picker's value and
        ' hide the original date.
        Dim vencimientoOriginal = dtpVencimiento.Value
        dtpVencimiento.MinDate = fechaFactura.Date
        If actualizarPorCtaCte Then
            ' Only payments whose EstadoFila is not D, of type CTA CTE and whose aplicable text
            ' contains CLIENTE (case-insensitive) trigger the change.
            If Factura.lst_Pago.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo = "CTA CTE" AndAlso x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE")) Then
                Dim venc As Date = Factura.vPrimerPagoCtaCte.vencimiento
                If vencimientoOriginal <> venc Then
                    dtpVencimiento.Value = venc
                    ttpVencimiento.IsBalloon = False
                    ttpVencimiento.ToolTipTitle = "Vencimiento actualizado por Cta Cte"
                    ttpVencimiento.ToolTipIcon = ToolTipIcon.Info
                    ttpVencimiento.ShowAlways = True
                    ttpVencimiento.Show("Se cambió al vencimiento de la cuenta corriente.", dtpVencimiento, 4000)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Single-invoice entry point; wraps the invoice's proceso_id in a one-item list and reuses the
    ''' batch repair.
    ''' </summary>
    Public Sub ArreglarComprobantesInconsistentes(ByVal f As factura)
        Dim lstErrores As New List(Of Integer)
        lstErrores.Add(f.proceso_id)
        ArreglarComprobantesInconsistentes(lstErrores)
    End Sub

    ''' <summary>
    ''' Loads processes, journal lines and invoices for all ids in three queries, then matches them
    ''' per id in memory. An id is repaired only when all three exist and its journal lines carry
    ''' exactly one distinct hyphenated voucher different from the invoice number; every other id
    ''' counts as not repaired.
    ''' </summary>
    Public Sub ArreglarComprobantesInconsistentes(ByVal lstProcIds As Object)
        'Lista con el id de las facturas que no se pueden arreglar
        Dim lstErrores As New List(Of Integer)
        'Busco todo lo que tengan el mismo comprobante
        'Obtengo las facturas, los asientos
        Dim lstProc = modEntities.proceso.FillListByProcesoIds(lstProcIds, getConn)
        Dim lstLdd = modEntities.libro_diario.FillListByProcesoIds(lstProcIds, getConn)
        Dim lstFc = modEntities.factura.FillListByProcesoIds(lstProcIds, getConn)

        ' lstProcIds is used late-bound, so the argument must support both For Each and Count.
        For Each procId In lstProcIds
            Dim fc = lstFc.Find(Function(x) x.proceso_id = procId)
            Dim proc = lstProc.Find(Function(x) x.id = procId)
            Dim lst_ldd = lstLdd.FindAll(Function(x) x.proceso_id = procId)

            'Valido que exista todo
            If fc Is Nothing Or proc Is Nothing Or (lst_ldd Is Nothing OrElse lst_ldd.Count = 0) Then
                lstErrores.Add(procId)
                Continue For
            End If

            'Veo si existen ldd del proceso, previo a Nro_factura, con comprobantes iguales,
            'con comprobante que no sean iguales a la fc
            Dim lst_lddParaCorregir = lst_ldd.FindAll(Function(x) x.comprobante.Contains("-")).Select(Function(x) x.comprobante).Distinct.ToList

            ' Example: lines with 0001-00000010 twice and an invoice numbered 0001-00000011 give
            ' one distinct foreign voucher and are fixed; two distinct vouchers, or one equal to
            ' the invoice number, are skipped.
            If Not lst_lddParaCorregir.Contains(fc.nro_factura) AndAlso lst_lddParaCorregir IsNot Nothing AndAlso lst_lddParaCorregir.Count = 1 Then
                'Las que cumplen estas condiciones, las corrijo, cambiando el proceso, el asiento, libro iva
                'y cta cte
                Dim comprobante = lst_lddParaCorregir.First

                IniciarTrn()
                Try
                    'Tendria que usar cargar relaciones
                    Factura = fc
                    ' Runs against the instance Factura assigned just above, so that assignment
                    ' must stay before this call.
                    ModificaComprobanteAsientoFc(comprobante)
                    gettrn.Commit()
                Catch ex As Exception
                    gettrn.Rollback()
                    ' A failure rolls back only this id and the loop continues with the next one.
                    lstErrores.Add(procId)
                End Try
            Else
                lstErrores.Add(procId)
            End If
        Next

        ' Five ids with two failures report 3 fixed and 2 not fixed; the message box is shown even
        ' when the list was empty.
        Dim nroArreglados = lstProcIds.Count - lstErrores.Count
        Dim cantNoArreglados = lstErrores.Count
        Dim msg As String = ""
        If nroArreglados > 0 Then
            msg = $"Se corrigieron {nroArreglados} facturas."
        End If
        If cantNoArreglados > 0 Then
            msg += $"No se pudieron corregir {cantNoArreglados} facturas."
        End If

        MessageBox.Show(msg, "Atencion", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Replaces lstFactura with the invoices of one point of sale in the date range for the given
    ''' client and type, with their related data loaded.
    ''' </summary>
    Public Sub CargarFacturasAImprimir(ByVal Desde As Date, Hasta As Date, PtoVtaId As Integer, ClienteId As Integer, tipoFactura As String)
        lstFactura = Nothing
        Dim lst As New List(Of factura)
        Dim lst2 As New List(Of Integer)
        lst2.Add(PtoVtaId)

        lstFactura = modEntities.factura.FillListByPtoVenta(lst2, Desde, Hasta, False, tipoFactura, ClienteId)

        Dim lista As List(Of factura) = factura.CargarRelaciones(lstFactura, Nothing, True)
        lstFactura = lista

    End Sub

    ''' <summary>
    ''' Each selected row's bound invoice is moved to the new point of sale in number order, one
    ''' transaction per invoice, and the same objects are returned for printing. An error rolls back
    ''' the current invoice and rethrows only its message, so earlier invoices stay committed and
    ''' later ones are not processed.
    ''' </summary>
    Public Function ImrimirFacturasActualizarPtoVenta(ByVal grillaFacturas As DataGridView, NuevoPtoVta As pto_vta, unaSolaLinea As Boolean) As List(Of factura)
        Dim FacturasSeleccionadas As New List(Of factura)

        Try 'Tal vez controle eso despues
            For Each lin As DataGridViewRow In grillaFacturas.SelectedRows
                Dim fact As factura = CType(lin.DataBoundItem, factura)
                FacturasSeleccionadas.Add(fact)
            Next

            For Each fctr As factura In FacturasSeleccionadas.OrderBy(Function(x) x.nro_factura)
                Try

                    IniciarTrn()

                    ' The clone keeps the pre-change values that the log records as the previous
                    ' point of sale, type, number and date.
                    Dim fact As factura = fctr.Clone

                    fctr.pto_vta_id = NuevoPtoVta.id
                    fctr.Pto_vta = NuevoPtoVta
                    ' The type is recomputed from the invoice's entity, so a moved invoice may
                    ' change letter.
                    fctr.tipo = SeleccionarTipoComprobante(fctr.Entidad)
                    fctr.conciliado = NuevoPtoVta.conciliado

                    ControlarPtoVentaFiscalFacturaElectronica(fctr)

                    ' Runs in the open transaction, so receipt changes commit or roll back
                    ' together with the invoice.
                    ActualziarRecibo(fctr)

                    With New Log("ACTUALIZAR PTO VTA", "factura",
                                 "Impresion Factura (" & fact.tipo & ")" & fact.nro_factura & " -> (" & fctr.tipo & ")" & fctr.nro_factura)
                        .setAdicional("id", fctr.id)
                        .setAdicional("pto_vta_id_anterior", fact.pto_vta_id)
                        .setAdicional("tipo_anterior", fact.tipo)
                        .setAdicional("nro_anterior", fact.nro_factura)
                        .setAdicional("fecha_anterior", fact.fecha)
                        .Insert(getConn, gettrn)
                    End With

                    gettrn.Commit()

                Catch ex As Exception
                    gettrn.Rollback()
                    Throw New Exception(ex.Message)
                End Try
            Next
            ' Only the first selected invoice is collapsed, and only in memory; its line uses the
            ' first currency of the enumerations.
            If unaSolaLinea Then
                Dim firstFactura = FacturasSeleccionadas.First

                ' The precio values are multiplied by cantidad and added up. Lines at 100 and
                ' 50 become one line of quantity 1 at 150.
                Dim fcL As New factura_linea With
                        {
                            .descripcion = parametro.GetValor("Texto_factura_una_linea", "Productos Libros Varios", "Texto que va a la hora de imprimir las facturas consolidando todas las lineas en una sola"),
                            .cantidad = 1,
                            .precio = firstFactura.lst_FacturaLinea.Sum(Function(x) x.precio * x.cantidad),
                            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
                        }
                firstFactura.lst_FacturaLinea.Clear()
                firstFactura.lst_FacturaLinea.Add(fcL)
                ' Clears only the local reference; the returned list still holds the collapsed
                ' invoice.
                firstFactura = Nothing
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return FacturasSeleccionadas
    End Function

    ''' <summary>
    ''' Grouping by recibo_id updates each receipt once even when several of its lines pay this
    ''' invoice; three lines over two receipts give two updates.
    ''' </summary>
    Private Sub ActualziarRecibo(Factura As factura)
        Dim lstRecibos As IEnumerable(Of recibo) = From rl In recibo_linea.FillListByFactura(Factura.id, getConn)
                                                   Group By rl.recibo_id Into Group
                                                   Select Group.First.Recibo

        For Each rec As recibo In lstRecibos
            rec.conciliado = Factura.conciliado
            rec.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Points of sale marked with TIPO_FACTURA E go to the electronic-invoice PDF path; others open
    ''' the preprinted report viewer with invoices sorted by number.
    ''' </summary>
    Public Sub ImprimirFacturasBelvitix(ByVal lstFactura As List(Of factura), ptoVta As pto_vta, pathGuardar As String)

        If ptoVta.hasAdicional("TIPO_FACTURA", "E") Then
            Dim fclElec As New ClsFacturaElectronica
            fclElec.GuardarPDF(lstFactura, ptoVta)
        Else
            Dim frm As New FrmConsultaReports

            Dim rpt As New rptFacturaPreImpresoOyDBelvitix(ClsVariablesSesion.Instancia)
            rpt.CargarDatos(lstFactura.OrderBy(Function(x) x.nro_factura).ToList)

            frm.ReportViewer1.Report = rpt
            frm.ReportViewer1.RefreshReport()
            frm.Show()
        End If
    End Sub


    Private Function SeleccionarTipoComprobante(entidad As entidad) As String
        'Segun el proveedor tengo el comprobante de la transaccion y la letra de comprobante a generar
        Dim tipo As String
        ' Takes the first candidate type for the company's and entity's VAT conditions; First
        ' throws if no candidate is returned.
        tipo = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, entidad.iva, False, False, True, True, False).ToList.First
        Return tipo
    End Function

#End Region


#Region "FACTURAS CONTRATOS"

    ''' <summary>
    ''' The getter creates an empty list when unset, so it never returns Nothing, even after the
    ''' setter stores Nothing.
    ''' </summary>
    Public Property lstContratos() As List(Of contrato)
        Get
            If _lstContratos Is Nothing Then
                _lstContratos = New List(Of contrato)
            End If
            Return _lstContratos
        End Get
        Set(ByVal value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one invoice with its lines and a single payment per active contract not yet invoiced
    ''' in the period, appending them to lstFactura. Numbers are consecutive from PrimerNumeroFc in
    ''' contract order. Nothing here writes to the database.
    ''' </summary>
    Public Sub FacturasContratos(ByVal Fecha As Date, PeriodoDesde As Date, PeriodoHasta As Date, PtoVta As pto_vta, tipo As String, Observacion As String, Usuario As usuario, PrimerNumeroFc As Integer)

        lstContratos = contrato.FillListByActivos(getConn, PtoVta.conciliado, 0, 0, Date.MinValue, Date.MinValue)
        Dim FacturasExistentes = factura.FillListByTipoEntidadFecha(getConn, 0, "VENTA", False, PeriodoDesde, PeriodoHasta, 0, Nothing, 0)
        If FacturasExistentes.Any Then
            ' Iterates a copy because RemoveAll below changes lstContratos during the loop.
            For Each cont In lstContratos.Select(Function(t) t).ToList
                ' A contract counts as invoiced when an existing sale invoice has the same client
                ' and links that contract id.
                If FacturasExistentes.Find(Function(x) (cont.cliente_id = x.entidad_id AndAlso
                   x.Lst_factura_contrato.Any(Function(x2) cont.id = x2.contrato_id))
                   ) IsNot Nothing Then
                    'Quito el cont porque ya se fctro
                    lstContratos.RemoveAll(Function(s) s.id = cont.id)
                End If
            Next
        End If

        For Each cont As contrato In lstContratos
            Dim fctr As New factura
            fctr.tipo = tipo
            fctr.tipo_factura = "VENTA"
            fctr.entidad_id = cont.cliente_id
            fctr.conciliado = cont.conciliado
            fctr.ticket_proforma = cont.id
            ' The number is built before the counter is advanced, so the first contract gets
            ' PrimerNumeroFc itself.
            fctr.nro_factura = $"{FuncUtiles.CerosAIzq(PtoVta.nro, 4, "0", True)}-{FuncUtiles.CerosAIzq(PrimerNumeroFc, 8, "0", True)}"
            PrimerNumeroFc += 1

            With fctr
                .fecha = Fecha
                .usuario_id = Usuario.entidad_id
                .vencimiento = Fecha
                .observacion = Observacion
                .pto_vta_id = PtoVta.id
                .sucursal_id = PtoVta.sucursal_id
            End With

            Dim lineas As factura_linea
            For Each linCont In cont.lstContratoServicio
                lineas = New factura_linea
                With lineas
                    .descripcion = linCont.descripcion
                    .servicio_id = linCont.servicio_id
                    .cantidad = linCont.cantidad
                    .bonificacion = linCont.bonificacion
                    .promocion_linea_id = linCont.promocion_linea_id
                    .precio = linCont.importe
                    .iva = linCont.iva
                    .contrato_id = linCont.contrato_id
                End With
                fctr.lst_FacturaLinea.Add(lineas)
            Next
            lstFactura.Add(fctr)

            Dim pagoFC As New pago
            With pagoFC
                ' Taken after the lines are added, since the total is computed from them.
                .importe = fctr.v_TotalFactura
                .forma_pago_id = cont.forma_de_pago_id
                ' Current-account payments get one installment due on the invoice date.
                If .Forma_pago.tipo = "CTA CTE" Then
                    .PagoCtaCte = New pago_ctacte
                    .PagoCtaCte.cuotas = 1
                    .PagoCtaCte.vencimiento = Fecha
                End If

            End With
            fctr.lst_Pago.Add(pagoFC)
        Next
    End Sub
#End Region

End Class
