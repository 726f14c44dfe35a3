' Handles the follow-up actions of the quick product sale screen: printing the comanda, and
' reprinting, voiding, reconciling or returning the most recent invoice of the current cash
' operation. Each "last invoice" action starts from getUltimaFactura, stops with a message when
' nothing is found or the invoice's state forbids the action, then confirms through FrmConfirmar
' before handing the work to another form or class. It also checks payments against the invoice
' total, picks a point of sale for test invoices and checks a fiscal printer's last number. Option
' Compare Text makes the string comparisons here case-insensitive.
Option Compare Text
Imports modEntities
Imports modReportes
Imports modFiscal
Imports modFunciones
Imports modPermisos
Imports modEstilos
Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain
#Region "Comanda"

    ''' <summary>
    ''' Prints only when ticket_proforma is filled in. When preview is on, the report opens in a
    ''' viewer and the method returns without printing directly; preview is on when the parameter is
    ''' "1", which is also the default when it is unset.
    ''' </summary>
    Friend Sub ImprimirComanda(Fac As factura)
        If String.IsNullOrWhiteSpace(Fac.ticket_proforma) Then
            MessageBox.Show($"El comprobante {Fac.v_PrefijoTipoNro} no tiene una comanda para imprimir.")
            Exit Sub
        End If
        Dim previsualizar As Boolean = "1" = parametro.GetValor(ParamNames.PREVISUALIZAR_IMPRESION_COMANDA, "1")
        Dim report = New rptComanda
        report.CargarDatos(Fac)
        If previsualizar Then
            Dim fReporting = New FrmConsultaReports
            fReporting.ReportViewer1.Report = report
            fReporting.ReportViewer1.RefreshReport()
            fReporting.Show()
            Exit Sub
        ElseIf String.IsNullOrWhiteSpace(My.Settings.ImpresoraComanda) Then
            ' No comanda printer is saved yet, so the user picks one before the direct print
            ' below.
            ConfigurarImpresoraDefectoComandas()
        End If

        ' A comanda type characteristic with id > 0 sets the copy count through its recordatorio
        ' value; for example, recordatorio 3 prints three copies. Otherwise one copy is printed.
        Dim nroCopias As Integer = 1
        If Fac.vCaracteristicaTipoComanda.id > 0 Then
            nroCopias = Fac.vCaracteristicaTipoComanda.recordatorio
        End If

        ' A print failure shows a message instead of propagating to the caller.
        Try
            ClsReportes.ImprimirDirecto(report, My.Settings.ImpresoraComanda, nroCopias)
        Catch ex As Exception
            MessageBox.Show("No se pudo realizar la impresión de la comanda.", "Atención", MessageBoxButtons.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the chosen printer to user settings, so later comandas print to it without asking
    ''' again.
    ''' </summary>
    Public Sub ConfigurarImpresoraDefectoComandas()
        My.Settings.ImpresoraComanda = FuncUtiles.ConfigurarImpresora(My.Settings.ImpresoraComanda)
        My.Settings.Save()
    End Sub
#End Region

    ''' <summary>
    ''' Opens the invoice list for the session's cash operation as a sibling MDI child, using the
    ''' caller's window state.
    ''' </summary>
    Friend Sub VerFacturasTurno(formSender As Form)
        Dim x = ClsPermisos.loadMForm(New FrmAdmFacturasVta(ClsVariablesSesion.Instancia.CajaOperacion))

        x.MdiParent = formSender.MdiParent
        x.WindowState = formSender.WindowState
        x.Show()
    End Sub

    Friend Sub ImprimirUltimaComanda()
        Dim fac = getUltimaFactura()
        ' An id of 0 means no invoice was found, because getUltimaFactura returns a new, empty
        ' factura in that case.
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Exit Sub
        End If

        If String.IsNullOrWhiteSpace(fac.ticket_proforma) Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} no tiene una comanda para imprimir.")
            Exit Sub
        End If
        Dim msg As String = $"Comanda de {fac.vTipoComandaAdic} Nro {fac.ticket_proforma}{vbCrLf}{fac.v_PrefijoTipoNro} {fac.vEntidadApeYNom} Importe: {fac.v_TotalFactura:c}"
        ' The default button is No (Button2), so pressing Enter does not reprint.
        Dim fc As New FrmConfirmar("¿Desea reimprimir la comanda del úlitmo comprobante?", msg, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)

        If fc.ShowDialog() = DialogResult.Yes Then
            ImprimirComanda(fac)
        End If
    End Sub
    Friend Sub AnularUltimaFactura()
        Dim fac = getUltimaFactura()
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Exit Sub
        End If

        ' Any anulado value above zero counts as already voided.
        If fac.anulado > 0 Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} ya ha sido anulado.")
            Exit Sub
        End If
        Dim msg As String = $"Nro: {fac.v_PrefijoTipoNro} {fac.vEntidadApeYNom} Importe: {fac.v_TotalFactura:c}"
        Dim fc As New FrmConfirmar("¿Está seguro de que desea anular el comprobante? Requiere autorización.", msg, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)

        If fc.ShowDialog() = DialogResult.Yes Then
            Dim cla = New ClsFacturaVta
            ' The void itself, including any checks it needs, is delegated to ClsFacturaVta.
            cla.AnularFacturaControles(fac)
        End If
    End Sub

    ''' <summary>
    ''' Loads the invoices filtered by the current cash operation id and returns the one with the
    ''' latest vFechahoraProceso. If there are none, it returns a new factura whose id is 0, which
    ''' every caller checks.
    ''' </summary>
    Friend Function getUltimaFactura() As factura
        Dim ult = New factura
        Dim ff = factura.FillListByParameters(getConn, "", Nothing, Nothing, 0, False, "CLIENTE", 0, "AMBOS", True, 0, 0, Nothing, 0, 0, False, 0, ClsVariablesSesion.Instancia.CajaOperacion.id, Nothing, 0, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        If ff.Count > 0 Then
            ' OrderBy is stable, so when process times tie, Last returns the tied invoice that
            ' came last in the loaded list.
            ult = ff.OrderBy(Function(x) x.vFechahoraProceso).Last
        End If
        Return ult
    End Function

    Friend Sub ConciliarUltimaFactura()
        Dim fac = getUltimaFactura()
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Exit Sub
        End If
        If fac.conciliado Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} ya ha sido conciliado.")
            Exit Sub
        End If
        ' The form is detached from any MDI parent because it is shown modally with ShowDialog.
        Dim x = ClsPermisos.loadMForm(New FrmConciliarPrueba(fac, True))
        x.MdiParent = Nothing
        x.ShowDialog()
    End Sub

    Friend Sub DevolverUltimaFactura()
        Dim fac = getUltimaFactura()
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Exit Sub
        End If
        ' Only sales can be returned with a credit note; credit notes and other types are rejected
        ' here.
        If fac.tipo_factura <> "VENTA" Then
            MessageBox.Show($"No se puede realizar la Nota de Crédito porque el último comprobante {fac.v_PrefijoTipoNro} no es una Factura de Venta.")
            Exit Sub
        End If
        Dim msg As String = $"Nro: {fac.v_PrefijoTipoNro} {fac.vEntidadApeYNom} Importe: {fac.v_TotalFactura:c}"
        Dim fc As New FrmConfirmar("¿Está seguro de que desea generar una Nota de Crédito por Devolución de la última Venta?", msg, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
        ClsEstilo.AplicarEstilo(fc, ClsVariablesSesion.Instancia)

        If fc.ShowDialog() = DialogResult.Yes Then
            ' The return is carried out by a new sale form built from the original invoice.
            Dim y = ClsPermisos.loadMForm(New FrmVentaAgilProdCant(fac))
            y.MdiParent = Nothing
            y.ShowDialog()
        End If

    End Sub
    ''' <summary>
    ''' A credit note needs payments exactly equal to its total at two decimals. A sale accepts
    ''' payments at or above the total minus interest; for example, a total of 110 with 10 of
    ''' interest and payments of 100 gives 100 &lt;= 100, so it is valid.
    ''' </summary>
    Friend Function PagosValidos() As Boolean

        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            Return Math.Round(Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero) = Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)
        Else ' Venta
            'No tenemos en cuenta el interes del proveedor que se suma en este caso
            Return Math.Round(Factura.v_TotalFactura - Factura.vTotalInteresesFactura, 2, MidpointRounding.AwayFromZero) <= Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)
        End If
    End Function

    Friend Sub PersistirFacturaVentaPrueba()

        ' A missing point of sale is raised as an exception rather than persisting without one.
        Dim ptoVta As pto_vta = ObtenerPtoVtaPrueba()
        If ptoVta Is Nothing Then
            Throw New Exception("No se encontró un punto de venta para esta operación.")
        End If
        ' Persists a type "B" invoice with False as the first argument, where the public overload
        ' passes True.
        PersistirFacturaVenta(False, "B", ptoVta, False, "")
    End Sub

    ''' <summary>
    ''' With cash control, this takes the first point of sale of the session's cash box whose box is
    ''' not deregistered and whose point of sale is not conciliado. Without cash control, it takes
    ''' the branch point of sale with the lowest orden that is neither conciliado nor v_Baja. It
    ''' returns Nothing when none qualifies.
    ''' </summary>
    Public Function ObtenerPtoVtaPrueba() As pto_vta
        If caja.UsaControlDeCaja() Then
            'si el usuario esta logueado con al menos una caja abierta preto los pdv de esas cajas
            'Verificar que el pdv no corresponda a una caja cerrada, sin dejar de lado aquellos pdv ficticios que se usan al instalar, en los que no hay caja
            Dim cpv = ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta.Find(Function(x) Not x.Caja.vDadaDeBaja AndAlso Not x.Pto_vta.conciliado)

            Return If(cpv Is Nothing, Nothing, cpv.Pto_vta)
        Else
            'Si no usa control de caja lo buscamos por sucursal y no tenido en cuenta la jurisdicción del usuario logueado
            Dim lst = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(x) Not x.conciliado And Not x.v_Baja)
            Return lst.OrderBy(Function(x) x.orden).FirstOrDefault()
        End If
    End Function

    Friend Sub PersistirFacturaVenta(tipo As String, ptoVta As pto_vta, Optional ByRef msgResponse As String = "")
        PersistirFacturaVenta(True, tipo, ptoVta, False, msgResponse)
    End Sub

    ''' <summary>
    ''' Reads the last number generated by the printer for the EPSON_TICKET, EPSON and HASAR brands,
    ''' returning True on a match and throwing on a mismatch. Any other brand returns True without
    ''' any check.
    ''' </summary>
    Public Function VerificarSiImprimioFiscal(Nro As Integer, ptoVta As pto_vta) As Boolean
        Dim UltimoNroGenerado As Integer = 0

        Select Case ptoVta.PtoVtaFiscal.marca
            Case "EPSON_TICKET"
                UltimoNroGenerado = (New ClsFiscalEPSONTICKET(ptoVta)).BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura)
            Case "EPSON", "HASAR"
                ' iFiscal is created on first use and kept on the instance for later calls.
                If iFiscal Is Nothing Then
                    iFiscal = New ClsFiscal()
                End If
                UltimoNroGenerado = iFiscal.getUltimoNroFactura(Me.Factura)
            Case Else
                Return True
        End Select


        If UltimoNroGenerado = Nro Then
            Return True
        Else
            Throw New Exception($"Es posible que la impresora no haya impreso el ultimo comprobante.{vbCrLf}Ultimo comprobante impreso {UltimoNroGenerado} y deberia ser el {Nro}")
        End If
    End Function

End Class
