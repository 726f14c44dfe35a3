' Lets the user conciliate the sales document held in Cls.Factura by choosing a point of sale, a
' letter and a number, plus a fiscal controller and an open batch for fiscal points of sale, and
' then saves it. Loading binds the point-of-sale combo, and its selection change drives the rest:
' it refreshes the controller and batch combos, CargarLetraTipo rebuilds the letters, and
' BuscarNumeroFc writes letter, point of sale and conciliado into the invoice and proposes a
' number. Accepting validates the children, rejects repeated numbers, and persists the batch and
' the conciliation in one transaction. Option Compare Text makes each = and <> between strings
' here case-insensitive, while String.Contains stays case-sensitive.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modPermisos
Imports modFunciones
Imports modFiscal
Imports modStock

Public Class FrmConciliarPrueba


    ''' <summary>
    ''' Holds the invoice being conciliated plus the chosen controller and batch; every handler
    ''' reads and writes through it, so its state when Aceptar is pressed is what gets saved.
    ''' </summary>
    Dim Cls As New ClsFacturaVta
    Dim ClsR As New ClsRemito

    ''' <summary>
    ''' Only the constructor with mostrarMasDatos sets this; when False, MostrarSeccionDatos
    ''' collapses the original-data panel on load.
    ''' </summary>
    Dim mostrarDatos As Boolean = False

    Sub New(ByVal Fac As factura, ByVal mostrarMasDatos As Boolean)

        InitializeComponent()

        Cls.Factura = Fac
        mostrarDatos = mostrarMasDatos
    End Sub

    ''' <summary>
    ''' VariableSesion is not used, and mostrarDatos keeps False here.
    ''' </summary>
    Sub New(VariableSesion As ClsVariablesSesion, Factura As factura)

        InitializeComponent()

        Cls.Factura = Factura
    End Sub

    Private Sub FrmConciliarPrueba_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim EstiloForm As New modEstilos.ClsEstilo(Nothing)
        EstiloForm.AplicarEstilo(Me, False)
        modEstilos.ClsEstilo.AplicarPropiedad(lblTotal, "ForeColor", "ColorResaltado")

        ' The date is fixed to today and locked; btnAceptar copies it into the invoice.
        dtpFecha.Value = ClsMain.FechaHoy
        dtpFecha.Enabled = False

        Me.MostrarSeccionDatos()

        ' Read before binding the points of sale, because the number lookup marks the invoice as conciliated.
        Dim facturaConciliada As Boolean = Cls.Factura.conciliado

        Dim cbxf As ComboBox = cbxFiscal
        With cbxf
            .ValueMember = "id"
            .DisplayMember = "nombre"
        End With
        Dim cbxPV As ComboBox = cbxPtoVta
        With cbxPV

            .ValueMember = "id"
            .DisplayMember = "vNro"

            Dim lst As New List(Of pto_vta)
            Dim Tipo = "FACTURA"
            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Tipo = "NOTA DE CREDITO"
            End If
            ' Without cash control, or with the permission, the list holds every branch point of
            ' sale flagged conciliado that has the COMPROBANTE extra for this document type;
            ' otherwise only the points of sale of the user's open cash box, also dropping those
            ' with v_Baja, and with no open box the form closes.
            If Not caja.UsaControlDeCaja() Then
                lst = (From pt In ClsEnumerados.Instancia.lstPtoVtaSucursal Order By pt.orden Where pt.conciliado And pt.hasAdicional("COMPROBANTE", Tipo)).ToList
            Else
                If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "CONCILIAR FACTURA SIN CONTROL DE CAJA", False, "",
                                            "Permite al usuario conciliar una factura sin tener una caja abierta") Then
                    lst = (From pt In ClsEnumerados.Instancia.lstPtoVtaSucursal Order By pt.orden Where pt.conciliado And pt.hasAdicional("COMPROBANTE", Tipo)).ToList
                Else
                    If ClsVariablesSesion.Instancia.Usuario.CajaValida(False) Then
                        lst = (From cpv In ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta Where cpv.Pto_vta.conciliado AndAlso Not cpv.Pto_vta.v_Baja AndAlso cpv.Pto_vta.hasAdicional("COMPROBANTE", Tipo) Order By cpv.Pto_vta.orden Select cpv.Pto_vta).ToList
                    Else
                        MessageBox.Show("No puede realizar la operación sin tener una caja abierta o autorizacion para CONCILIAR FACTURA SIN CONTROL DE CAJA", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' Binding raises the selection-change handler, so the first number lookup already runs
            ' here.
            .DataSource = lst

            ' A single choice leaves nothing to pick, so the combo is locked.
            If .DataSource.Count = 1 Then .Enabled = False
        End With

        ' Only a document not already conciliated gets a preselection: the first conciliated
        ' fiscal point of sale of the whole branch list, not of lst.
        If Not facturaConciliada Then
            If ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.conciliado And pt.fiscal).Count > 0 Then
                cbxPV.SelectedValue = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.conciliado And pt.fiscal).First.id
            End If
        End If

        cbxPV = Nothing

        Call CargarLetraTipo(True)

        ' Any tipo_factura without NOTA defaults to letter A when offered and to T otherwise;
        ' Items.Contains compares case-sensitively.
        If Not Cls.Factura.tipo_factura.Contains("NOTA") Then
            If cbxTipo.Items.Contains("A") Then
                cbxTipo.Text = "A"
            Else
                cbxTipo.Text = "T"
            End If
        End If

        ' A blank value leaves the checkbox as designed; otherwise the stored text is parsed with
        ' Convert.ToBoolean.
        If Not String.IsNullOrWhiteSpace(Cls.Factura.vAdicImprimirObservaciones) Then
            chkImprimirObservasiones.Checked = Convert.ToBoolean(Cls.Factura.vAdicImprimirObservaciones)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the letters allowed for the company's and the customer's IVA condition, passing the
    ''' electronic flag only for non credit notes on a point of sale that is a fiscal printer. If
    ''' the previous SelectedText is still in the list it is restored and the number is kept;
    ''' otherwise a new number is looked up only when recalcularNroSiEsNecesario is True.
    ''' </summary>
    Private Sub CargarLetraTipo(ByVal recalcularNroSiEsNecesario As Boolean)

        Dim sel = cbxTipo.SelectedText
        Dim facturaElectronica As Boolean = Cls.Factura.tipo_factura <> "NOTA DE CREDITO" AndAlso cbxPtoVta.SelectedItem IsNot Nothing AndAlso DirectCast(cbxPtoVta.SelectedItem, pto_vta).vEsImpresoraFiscal
        Dim lstTipo = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Cls.Factura.Entidad.iva, facturaElectronica, False, True, True, False)
        cbxTipo.DataSource = lstTipo

        Dim cambiarNumero As Boolean = True
        If lstTipo.Contains(sel) Then
            cbxTipo.SelectedText = sel
            cambiarNumero = False
        End If

        If cambiarNumero Then
            If recalcularNroSiEsNecesario Then BuscarNumeroFc()
        End If

    End Sub
    ''' <summary>
    ''' With mostrarDatos it fills the original-data labels; otherwise it measures the hidden panel
    ''' before collapsing it and shrinks the form by that much, e.g. a 120-pixel panel and 4-pixel
    ''' splitter make the form 124 pixels shorter.
    ''' </summary>
    Private Sub MostrarSeccionDatos()

        If mostrarDatos Then

            With Cls.Factura

                gbxDatosOrig.Text = String.Format("Datos Originales {0}", .v_TipoComprobante)
                lblNro.Text = .nro_factura
                lblFecha.Text = .fecha.ToShortDateString
                lblCliente.Text = .vEntidadApeYNom
                lblTotal.Text = String.Format("{0:c}", .v_TotalFactura)

            End With

            spcTodo.Panel1Collapsed = False

        Else

            Dim Alto As Integer = spcTodo.Panel1.Height + spcTodo.SplitterWidth

            Me.Height -= Alto
            spcTodo.Panel1Collapsed = True

        End If

    End Sub

    Private Sub cbxTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxTipo.SelectedIndexChanged

        Call BuscarNumeroFc()

    End Sub

    ''' <summary>
    ''' Shared by both combos; sender tells which one fired.
    ''' </summary>
    Private Sub cbxPV_Fis_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged, cbxFiscal.SelectedIndexChanged

        If cbxPtoVta.SelectedItem IsNot Nothing Then

            Dim pto As pto_vta = cbxPtoVta.SelectedItem

            ' The fiscal panel shows for letter T, or for a fiscal point of sale that does not use
            ' the web service.
            pnlFiscal.Visible = cbxTipo.Text = "T" OrElse (pto.vEsFiscal And Not pto.v_FEWebService)

            If pto.vEsFiscal Then
                ' When no EPSON_TICKET controller answers, the handler stops here, skipping
                ' controller, batch and number updates.
                If pto.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                    Dim Ctr As New modFiscal.ClsFiscalEPSONTICKET(DirectCast(cbxPtoVta.SelectedItem, pto_vta))
                    If Not Ctr.ControlarSiTieneFiscal() Then Exit Sub
                    Ctr.InicializarFinalizar(False)
                ElseIf pto.vEsFiscal Then
                    If pto.PtoVtaFiscal.pto_vta_id > 0 Then
                        ' On a communication failure the selection moves to a neighbouring point
                        ' of sale (the next one from the first entry, the previous one otherwise),
                        ' which re-enters this handler; with one entry the selection stays.
                        If Not Cls.iFiscal.ControlarSiTieneFiscal(pto.PtoVtaFiscal) Then
                            MessageBox.Show(Cls.iFiscal.oFiscalElectronica.Errmensaje, "Error Comunicacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            If cbxPtoVta.Items.Count > 1 Then
                                If cbxPtoVta.SelectedIndex = 0 Then
                                    cbxPtoVta.SelectedIndex += 1
                                Else
                                    cbxPtoVta.SelectedIndex -= 1
                                End If
                            End If
                            Exit Sub
                        Else
                            ' With the device reachable, the letter is stepped off T to its
                            ' neighbouring entry.
                            If cbxTipo.Text = "T" And cbxTipo.Items.Count > 1 Then
                                If cbxTipo.SelectedIndex = 0 Then
                                    cbxTipo.SelectedIndex += 1
                                Else
                                    cbxTipo.SelectedIndex -= 1
                                End If
                            End If
                        End If
                    End If

                End If

            End If


            ' Skipped when cbxFiscal fired, so its list is not rebound from its own change; it
            ' lists controllers not in baja linked to the selected point of sale, and none when
            ' that point of sale uses the web service.
            If sender IsNot cbxFiscal Then
                cbxFiscal.DataSource = (From f In ClsEnumerados.Instancia.lst_Fiscal Where (Not f.baja And Not DirectCast(cbxPtoVta.SelectedItem, pto_vta).v_FEWebService) And f.pto_vta_id = cbxPtoVta.SelectedValue).ToList
                FuncUtiles.cbxAjustaAncho(cbxFiscal)
            End If

            If cbxFiscal.SelectedItem IsNot Nothing Then

                Cls.Fiscal = cbxFiscal.SelectedItem

                ' The last open batch is reused; otherwise a new one is numbered from the device:
                ' EPSON uses its last LOTE plus one, others the last Z close plus one (last Z 57
                ' gives 58). With the device unreachable the number stays 0. Cls.FiscalLote is
                ' filled and appended to the open batches.
                If Cls.Fiscal.LotesAbiertos.Count > 0 Then

                    lblNroLoteFiscal.Text = Cls.Fiscal.LotesAbiertos.Last.nro_lote

                Else
                    Dim UltimoLote As Integer
                    lblNroLoteFiscal.Text = ""

                    If Cls.Fiscal.Pto_vta.vEsFiscal Then

                        If Cls.Fiscal.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            UltimoLote = New modFiscal.ClsFiscalEPSONTICKET(Cls.Fiscal.Pto_vta).BuscarUltimoNroGenerado(cbxTipo.Text, "LOTE") + 1
                        Else
                            If Cls.iFiscal.ControlarSiTieneFiscal(Cls.Fiscal.Pto_vta.PtoVtaFiscal) Then
                                UltimoLote = Cls.iFiscal.getUltimoCierreZ() + 1
                            End If
                        End If
                        With Cls.FiscalLote
                            .nro_lote = UltimoLote
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .fecha_apertura = ClsMain.FechaHora
                            .fiscal_id = Cls.Fiscal.id
                            Cls.Fiscal.LotesAbiertos.Add(Cls.FiscalLote)
                        End With

                    End If

                End If

                With cbxLoteFiscal
                    ' Clearing the source first makes the combo re-read LotesAbiertos, which may
                    ' be the same list just extended.
                    .DataSource = Nothing
                    .ValueMember = "id"
                    .DisplayMember = "nro_lote"
                    .DataSource = Cls.Fiscal.LotesAbiertos
                End With

            Else
                Cls.Fiscal = Nothing
                cbxLoteFiscal.DataSource = Nothing
                lblNroLoteFiscal.Text = ""
            End If

            ' The number is looked up here and again after the letters are rebuilt, so it matches
            ' the final letter.
            Call BuscarNumeroFc()

        Else

            lblNroLoteFiscal.Text = ""

        End If

        CargarLetraTipo(False)
        BuscarNumeroFc()

        ' Calling the validator directly updates the error icon at once instead of waiting for
        ' focus to leave.
        cbxFiscal_Validating(cbxFiscal, New CancelEventArgs)

    End Sub


    ''' <summary>
    ''' Writes letter and point of sale into the invoice and sets conciliado True before numbering,
    ''' so both branches number within the conciliated series. A fiscal point of sale linked to a
    ''' device gets the device's last number plus one, padded to 8 digits (1234 becomes "00001234")
    ''' and locked; any other uses ReturnLastNro as returned and stays editable.
    ''' </summary>
    Private Sub BuscarNumeroFc()

        Cls.Factura.tipo = cbxTipo.Text

        Cls.Factura.Pto_vta = cbxPtoVta.SelectedItem
        Cls.Factura.pto_vta_id = Cls.Factura.Pto_vta.id

        Cls.Factura.conciliado = True

        With Cls.Factura.Pto_vta

            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then

                Try

                    If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                        Dim Ctr As New ClsFiscalEPSONTICKET(Cls.Factura.Pto_vta)
                        txtNroFact.Text = FuncUtiles.CerosAIzq(Ctr.BuscarUltimoNroGenerado(Cls.Factura.tipo, Cls.Factura.tipo_factura) + 1, 8, "0", True)
                    Else
                        txtNroFact.Text = FuncUtiles.CerosAIzq(Cls.iFiscal.getUltimoNroFactura(Cls.Factura) + 1, 8, "0", True)

                    End If

                    cbxFiscal.Text = .PtoVtaFiscal.nombre
                    txtNroFact.Enabled = False

                Catch ex As Exception

                    MessageBox.Show("Ha ocurrido un error al intentar conectarse al servicio de FACTURA ELECTRÓNICA. " &
                                    "Por favor, intente nuevamente más tarde." & vbNewLine &
                                    "Error: " & ex.Message, "Error de conexión", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End Try

            Else

                txtNroFact.Enabled = True
                txtNroFact.Text = FuncUtiles.CerosAIzq(Cls.Factura.ReturnLastNro(Cls.Factura.sucursal_id, cbxTipo.Text, Cls.Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)

                If Cls.Factura.conciliado And Cls.Factura.tipo = "T" Then

                    cbxFiscal.Enabled = True
                    cbxLoteFiscal.Enabled = True
                    lblNroLoteFiscal.Visible = True

                End If

            End If

            ' Any letter other than T disables the controller and batch choices.
            If Cls.Factura.tipo <> "T" Then

                cbxFiscal.Enabled = False
                cbxLoteFiscal.Enabled = False
                lblNroLoteFiscal.Enabled = False

            End If

        End With

    End Sub

    ''' <summary>
    ''' The batch picked here replaces Cls.FiscalLote, and the label mirrors its number.
    ''' </summary>
    Private Sub cbxLoteFiscal_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxLoteFiscal.SelectedIndexChanged

        If cbxLoteFiscal.SelectedItem IsNot Nothing Then
            Cls.FiscalLote = cbxLoteFiscal.SelectedItem
            lblNroLoteFiscal.Text = Cls.FiscalLote.nro_lote
        Else
            Cls.FiscalLote = Nothing
            lblNroLoteFiscal.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' A batch is required only while the combo is enabled; cancelling makes ValidateChildren in
    ''' btnAceptar return False.
    ''' </summary>
    Private Sub cbxLoteFiscal_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cbxLoteFiscal.Validating

        If cbxLoteFiscal.Enabled AndAlso cbxLoteFiscal.SelectedItem Is Nothing Then

            erpError.SetError(lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True

        Else

            erpError.SetError(lblNroLoteFiscal, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' A controller is required only when the combo is both enabled and visible.
    ''' </summary>
    Private Sub cbxFiscal_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cbxFiscal.Validating

        If cbxFiscal.Enabled AndAlso cbxFiscal.Visible AndAlso cbxFiscal.SelectedItem Is Nothing Then

            erpError.SetError(cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True

        Else

            erpError.SetError(cbxFiscal, Nothing)

        End If

    End Sub

    Private Sub cbxPtoVta_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cbxPtoVta.Validating

        If cbxPtoVta.Visible AndAlso cbxPtoVta.SelectedItem Is Nothing Then

            erpError.SetError(cbxPtoVta, "Debe indicar el Punto de Venta")
            e.Cancel = True

        Else

            erpError.SetError(cbxPtoVta, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Nothing happens unless every Validating handler above passes.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click

        If ValidateChildren() Then

            ' The old number is kept because ConciliarFacturaPrueba receives it after the invoice
            ' takes the new one.
            Dim Nrofactvj = Cls.Factura.nro_factura

            Dim nroNuevo As Integer
            ' "00001234" parses to 1234; text with letters or beyond Integer range is rejected.
            If Not Integer.TryParse(txtNroFact.Text, nroNuevo) Then
                MessageBox.Show("El número de factura indicado no es válido.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim rta = MessageBox.Show(String.Format("¿Está seguro de que desea conciliar la {0}{1} " &
                                                    "Nro: {2}{3}al Nro: {4}-{5}?", vbNewLine, Cls.Factura.v_TipoComprobante, Nrofactvj,
                                                    vbNewLine, cbxPtoVta.Text, txtNroFact.Text), "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If rta = DialogResult.Yes Then

                ' These fields are overwritten before the duplicate check and stay changed in
                ' memory if a later step stops.
                With Cls.Factura

                    .fecha = dtpFecha.Value
                    ' The stored number is the point-of-sale text, a hyphen and the padded number,
                    ' e.g. "0003" and 1234 give "0003-00001234".
                    .nro_factura = cbxPtoVta.Text & "-" & modFunciones.FuncUtiles.CerosAIzq(nroNuevo, 8, 0, True)
                    .tipo = cbxTipo.Text
                    .pto_vta_id = cbxPtoVta.SelectedValue

                    If Not Cls.Factura.get_nroRepetido(0) Then

                        ' If this returns False nothing is saved and no transaction is opened.
                        If Not Cls.AjustarFacturaCero(True) Then Exit Sub

                        Cls.Factura.vAdicImprimirObservaciones = IIf(chkImprimirObservasiones.Checked, 1, 0)
                        Dim resultadoTransaccion As Boolean = False

                        ' Inside the transaction the order is the printing check, batch
                        ' persistence, then conciliation; an exception from any of them rolls back
                        ' all three and leaves the form open.
                        Cls.IniciarTrn()

                        Try

                            Cls.iFiscal.puedeImprimir(Cls.Factura)
                            Cls.PersistirLoteFiscal()
                            Cls.ConciliarFacturaPrueba(Nrofactvj)
                            Cls.gettrn.Commit()
                            resultadoTransaccion = True

                        Catch ex As Exception

                            Cls.gettrn.Rollback()

                            MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbNewLine &
                                            ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        End Try

                        If resultadoTransaccion Then
                            MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' For a form shown as a dialog this closes it once the handler
                            ' returns, so the report still prints, and only for points of sale
                            ' that are not fiscal printers.
                            DialogResult = Windows.Forms.DialogResult.OK
                            If Not Cls.Factura.Pto_vta.vEsImpresoraFiscal Then
                                Cls.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, "", True, "")
                            End If
                        End If
                    Else
                        MessageBox.Show("El número de factura " & Cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
                    End If

                End With

            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes without touching the database, though BuscarNumeroFc has already changed the invoice
    ''' object in memory.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

End Class
