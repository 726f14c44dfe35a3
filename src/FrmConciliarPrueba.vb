' Lets the user renumber an invoice or credit note into a conciliated point of sale, with its
' letter, fiscal controller and fiscal lot, and saves the change in one transaction. Load builds
' the point-of-sale list from the branch points or the open cash box, depending on cash control
' and permissions. Each change of point, controller or letter flows through
' cbxPV_Fis_SelectedIndexChanged, CargarLetraTipo and BuscarNumeroFc, and these write the letter,
' point and conciliado flag into Cls.Factura and propose the next number. btnAceptar validates,
' confirms and rewrites nro_factura, then persists the lot and the conciliation before committing,
' and prints only for points that are not fiscal printers. With Option Compare Text, "=" and "<>"
' string tests here ignore case, but Contains calls do not.
Option Compare Text

Imports modEntities.ClsMain
Imports modFunciones.FuncUtiles
Imports modPermisos.ClsPermisos

Public Class FrmConciliarPrueba

    ''' <summary>
    ''' Shared by every handler: it holds the invoice being renumbered, the chosen Fiscal and
    ''' FiscalLote, the iFiscal helper used for device queries, and the transaction btnAceptar
    ''' opens.
    ''' </summary>
    Dim Cls As New ClsFacturaVta
    Dim ClsR As New modStock.ClsRemito
    ''' <summary>
    ''' Only the first constructor sets this, so the second always opens with the original-data
    ''' panel collapsed.
    ''' </summary>
    Dim mostrarDatos As Boolean = False
    ''' <summary>
    ''' Set while the handler itself moves cbxPtoVta after a fiscal failure, so that the re-raised
    ''' event does not move the selection a second time.
    ''' </summary>
    Dim cambiandoPtoVta As Boolean = False

    Public Sub New(ByVal Fac As modEntities.factura, ByVal mostrarMasDatos As Boolean)
        InitializeComponent()
        Cls.Factura = Fac
        mostrarDatos = mostrarMasDatos
    End Sub

    ''' <summary>
    ''' Leaves mostrarDatos at False, so MostrarSeccionDatos collapses the upper panel.
    ''' </summary>
    Public Sub New(ByVal VariableSesion As modEntities.ClsVariablesSesion, ByVal Factura As modEntities.factura)
        InitializeComponent()
        Cls.Factura = Factura
    End Sub


    Private Sub FrmConciliarPrueba_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ClsFormatos As New modEstilos.ClsEstilo(Nothing)
        ClsFormatos.AplicarEstilo(Me, False)

        'Controles fijos
        modEstilos.ClsEstilo.AplicarPropiedad(lblTotal, "ForeColor", "ColorResaltado")


        ' Fixed to today and locked; btnAceptar copies this value into the invoice date.
        dtpFecha.Value = modEntities.ClsMain.FechaHoy
        dtpFecha.Enabled = False

        MostrarSeccionDatos()


        With cbxFiscal
            .ValueMember = "id"
            .DisplayMember = "nombre"
        End With


        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"

            Dim lista As New List(Of modEntities.pto_vta)
            Dim ghr As String = "FACTURA"
            ' Picks which COMPROBANTE adicional a point of sale must have: only "NOTA DE CREDITO"
            ' selects credit-note points, and any other type, including other NOTA types, uses
            ' "FACTURA".
            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then ghr = "NOTA DE CREDITO"


            ' Without cash control, or with the override permission, every conciliated branch
            ' point that accepts the type is offered, ordered by orden. Otherwise only points
            ' linked to the open cash box are offered, with v_Baja ones dropped, and with no valid
            ' box the form warns and closes.
            If Not modEntities.caja.UsaControlDeCaja() Then
                lista = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).Where(Function(pt) pt.conciliado And pt.hasAdicional("COMPROBANTE", ghr)).ToList()
            Else
                If modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "CONCILIAR FACTURA SIN CONTROL DE CAJA", False, "", "Permite al usuario conciliar una factura sin tener una caja abierta") Then
                    lista = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).Where(Function(pt) pt.conciliado And pt.hasAdicional("COMPROBANTE", ghr)).ToList()
                Else
                    If (modEntities.ClsVariablesSesion.Instancia.Usuario.CajaValida(False)) Then
                        lista = (From cpv In modEntities.ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta
                                 Where cpv.Pto_vta.conciliado AndAlso Not cpv.Pto_vta.v_Baja AndAlso cpv.Pto_vta.hasAdicional("COMPROBANTE", ghr)
                                 Order By cpv.Pto_vta.orden
                                 Select cpv.Pto_vta).ToList
                    Else
                        MessageBox.Show("No puede realizar la operación sin tener una caja abierta o autorizacion para CONCILIAR FACTURA SIN CONTROL DE CAJA", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Exit Sub is needed after Close so that nothing is bound or selected on a
                        ' form that is closing.
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' Binding the list raises SelectedIndexChanged, which runs
            ' cbxPV_Fis_SelectedIndexChanged, so the cbxFiscal members above must already be set.
            ' Its number lookup marks the invoice as conciliated, so the flag is read first.
            Dim facturaConciliada As Boolean = Cls.Factura.conciliado
            .DataSource = lista

            ' With exactly one point there is nothing to choose, so the combo is locked.
            If .DataSource.Count = 1 Then .Enabled = False

            ' Only an invoice that was not already conciliated gets the first conciliated fiscal
            ' point of the branch preselected; the chosen id is taken from the branch list, not
            ' from the filtered lista.
            If Not facturaConciliada AndAlso (modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt As modEntities.pto_vta) pt.conciliado And pt.fiscal).Count > 0) Then
                .SelectedValue = (From pt In modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal Where pt.conciliado And pt.fiscal).First.id
            End If

        End With


        ' Passing True lets CargarLetraTipo renumber when the previous letter is no longer
        ' offered.
        CargarLetraTipo(True)

        'Desde la UI
        If Not Cls.Factura.tipo_factura.Contains("NOTA") Then
            If cbxTipo.Items.Contains("A") Then
                cbxTipo.Text = "A"
            Else

                cbxTipo.Text = "T"
            End If
        End If

        ' A blank stored value leaves the checkbox as designed; anything else goes through
        ' Convert.ToBoolean.
        If Not String.IsNullOrWhiteSpace(Cls.Factura.vAdicImprimirObservaciones) Then
            chkImprimirObservasiones.Checked = Convert.ToBoolean(Cls.Factura.vAdicImprimirObservaciones)
        End If

    End Sub

    ''' <summary>
    ''' Rebinds cbxTipo with the letters allowed for the company and customer IVA conditions, where
    ''' the fiscal-printer flag is passed only for non-credit-note types with a point selected. If
    ''' the old text is still offered it is restored and no renumbering happens. Example: "A" with
    ''' new list {A, B} keeps "A"; "A" with {B, T} calls BuscarNumeroFc only when the argument is
    ''' True.
    ''' </summary>
    Private Sub CargarLetraTipo(ByVal recalcularNroSiEsNecesario As Boolean)
        Dim posTxt As String = cbxTipo.SelectedText

        'Límpiamos la letra de comprobante, coloca las letras disponibles
        Dim strListaLetra As List(Of String) = modEntities.factura.getTipoDeFactura(modEntities.ClsVariablesSesion.Instancia.Empresa.condicion_iva, Cls.Factura.Entidad.iva, Cls.Factura.tipo_factura <> "NOTA DE CREDITO" AndAlso cbxPtoVta.SelectedItem IsNot Nothing AndAlso CType(cbxPtoVta.SelectedItem, modEntities.pto_vta).vEsImpresoraFiscal, False, True, True)
        cbxTipo.DataSource = strListaLetra

        'Si está disponible la letra calculada, no la cargamos e indicamos luego que no hay que recalcular el nro de factura
        ' "No recalcular si está disponible la letra ya que es la misma"
        Dim recalcular As Boolean = True

        If strListaLetra.Contains(posTxt) Then
            cbxTipo.SelectedText = posTxt
            recalcular = False
        End If

        If Not recalcular Then Exit Sub

        If recalcularNroSiEsNecesario Then BuscarNumeroFc()

    End Sub

    ''' <summary>
    ''' When hidden, the form shrinks by the panel height plus the splitter, e.g. a 120-pixel panel
    ''' and a 4-pixel splitter make the form 124 pixels shorter.
    ''' </summary>
    Private Sub MostrarSeccionDatos()
        If mostrarDatos Then
            'Muestra datos de la Factura que se va a duplicar
            With Cls.Factura
                gbxDatosOrig.Text = String.Format("Datos Originales {0}", .v_TipoComprobante)
                lblNro.Text = .nro_factura
                lblFecha.Text = .fecha.ToShortDateString()
                lblCliente.Text = .vEntidadApeYNom
                lblTotal.Text = String.Format("{0:c}", .v_TotalFactura)
            End With
            'visualizar parte de arriba(spcTodo.Panel1)
            spcTodo.Panel1Collapsed = False
        Else
            'Oculta parte superior
            Dim alturaOcultar As Integer = spcTodo.Panel1.Height + spcTodo.SplitterWidth
            'Disminuir tamaño del formulario
            Me.Height -= alturaOcultar

            'Ocultar parte superior
            spcTodo.Panel1Collapsed = True
        End If
    End Sub

    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged
        BuscarNumeroFc()
    End Sub

    ''' <summary>
    ''' And binds tighter than OrElse, so the fiscal panel shows for letter "T", or for a fiscal
    ''' point that does not use the FE web service.
    ''' </summary>
    Private Sub cbxPV_Fis_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged, cbxFiscal.SelectedIndexChanged
        If cbxPtoVta.SelectedItem IsNot Nothing Then
            Dim ptoVta As modEntities.pto_vta = CType(cbxPtoVta.SelectedItem, modEntities.pto_vta)
            pnlFiscal.Visible = cbxTipo.Text = "T" OrElse ptoVta.vEsFiscal And ptoVta.v_FEWebService = False

            ' For EPSON_TICKET a missing controller returns at once, skipping the controller, lot
            ' and number refresh below.
            If ptoVta.vEsFiscal AndAlso ptoVta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                Dim fis_crl As New modFiscal.ClsFiscalEPSONTICKET(cbxPtoVta.SelectedItem)
                If fis_crl.ControlarSiTieneFiscal = True Then fis_crl.InicializarFinalizar(False) Else Exit Sub
            Else
                If ptoVta.vEsFiscal AndAlso ptoVta.PtoVtaFiscal.pto_vta_id > 0 Then
                    ' On a communication failure the selection moves once to a neighbouring point
                    ' of sale, which raises this handler again. With a single point it stays put.
                    If Not Cls.iFiscal.ControlarSiTieneFiscal(ptoVta.PtoVtaFiscal) Then
                        MessageBox.Show(Cls.iFiscal.oFiscalElectronica.Errmensaje, "Error Comunicacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        If cbxPtoVta.Items.Count > 1 AndAlso Not cambiandoPtoVta Then
                            cambiandoPtoVta = True
                            If cbxPtoVta.SelectedIndex = 0 Then
                                cbxPtoVta.SelectedIndex += 1
                            Else
                                cbxPtoVta.SelectedIndex -= 1
                            End If
                            cambiandoPtoVta = False
                        End If
                        Exit Sub
                    Else
                        ' Once the controller answers, a "T" letter is moved one step to a
                        ' neighbouring letter, and that selection change renumbers through
                        ' cbxTipo_SelectedIndexChanged.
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

            ptoVta = Nothing

            ' Skipped when cbxFiscal raised the event, so a rebind does not re-enter from the
            ' controller combo. FE web-service points always get an empty controller list.
            If sender IsNot cbxFiscal Then
                cbxFiscal.DataSource = (From f As modEntities.fiscal In modEntities.ClsEnumerados.Instancia.lst_Fiscal
                    Where (Not f.baja And Not CType(cbxPtoVta.SelectedItem, modEntities.pto_vta).v_FEWebService) And f.pto_vta_id = cbxPtoVta.SelectedValue).ToList

                cbxAjustaAncho(cbxFiscal)
            End If

            ' With no open lot on a fiscal point, a new lot is built in memory numbered one past
            ' the last generated lot or Z close (last Z 41 gives lot 42). btnAceptar later calls
            ' PersistirLoteFiscal inside its transaction.
            If cbxFiscal.SelectedItem IsNot Nothing Then
                'Cargar fiscal (incluyendo zeta y lotes abiertos)
                Cls.Fiscal = CType(cbxFiscal.SelectedItem, modEntities.fiscal)

                If Cls.Fiscal.LotesAbiertos.Count > 0 Then


                    lblNroLoteFiscal.Text = Cls.Fiscal.LotesAbiertos.Last.nro_lote
                Else
                    lblNroLoteFiscal.Text = ""

                    If Cls.Fiscal.Pto_vta.vEsFiscal Then
                        Dim nroLote As Integer

                        If Cls.Fiscal.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim fisctl As New modFiscal.ClsFiscalEPSONTICKET(Cls.Fiscal.Pto_vta)
                            nroLote = fisctl.BuscarUltimoNroGenerado(cbxTipo.Text, "LOTE") + 1
                        Else
                            If (Cls.iFiscal.ControlarSiTieneFiscal(Cls.Fiscal.Pto_vta.PtoVtaFiscal)) Then
                                nroLote = Cls.iFiscal.getUltimoCierreZ() + 1
                            End If
                        End If

                        'Preparamos el objeto para persistirlo.
                        With Cls.FiscalLote
                            .nro_lote = nroLote
                            .usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                            .fecha_apertura = modEntities.ClsMain.FechaHora
                            .fiscal_id = Cls.Fiscal.id

                        End With

                        Cls.Fiscal.LotesAbiertos.Add(Cls.FiscalLote)

                    End If
                End If

                ' Cleared before the member names are set, so the list, which may now hold the lot
                ' just added, is bound again under the new members.
                With cbxLoteFiscal
                    .DataSource = Nothing
                    .ValueMember = "id"
                    .DisplayMember = "nro_lote"

                    .DataSource = Cls.Fiscal.LotesAbiertos
                End With
            Else
                ' No controller means no fiscal or lot state is carried into btnAceptar.
                Cls.Fiscal = Nothing
                cbxLoteFiscal.DataSource = Nothing
                lblNroLoteFiscal.Text = ""
            End If

            BuscarNumeroFc()
        Else
            lblNroLoteFiscal.Text = ""
        End If

        ' Letters are rebuilt because the printer flag may have changed with the point; False is
        ' passed because the next line renumbers in any case.
        CargarLetraTipo(False)
        BuscarNumeroFc()

        ' Run directly so the missing-controller error icon appears or clears as soon as the
        ' selection changes, not only on focus loss.
        cbxFiscal_Validating(cbxFiscal, New System.ComponentModel.CancelEventArgs())
    End Sub

    ''' <summary>
    ''' Writes the letter, the point and conciliado = True into Cls.Factura, then proposes a number
    ''' padded to 8 digits. Fiscal points ask the device or service for the last number plus one
    ''' (1234 gives "00001235") and lock the box. Other points use ReturnLastNro against the
    ''' conciliated series and keep the box editable.
    ''' </summary>
    Private Sub BuscarNumeroFc()
        Cls.Factura.tipo = cbxTipo.Text
        Cls.Factura.Pto_vta = CType(cbxPtoVta.SelectedItem, modEntities.pto_vta)
        Cls.Factura.pto_vta_id = Cls.Factura.Pto_vta.id
        Cls.Factura.conciliado = True

        With Cls.Factura.Pto_vta
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                Try
                    If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                        Dim fisctl As New modFiscal.ClsFiscalEPSONTICKET(Cls.Factura.Pto_vta)
                        txtNroFact.Text = CerosAIzq((fisctl.BuscarUltimoNroGenerado(Cls.Factura.tipo, Cls.Factura.tipo_factura) + 1).ToString, 8, "0", True)
                    Else
                        txtNroFact.Text = CerosAIzq((Cls.iFiscal.getUltimoNroFactura(Cls.Factura) + 1).ToString, 8, "0", True)
                    End If

                    'Cargamos las controladoras
                    cbxFiscal.Text = .PtoVtaFiscal.nombre
                    txtNroFact.Enabled = False
                Catch ex As Exception
                    MessageBox.Show("Ha ocurrido un error al intentar conectarse al servicio de FACTURA ELECTRÓNICA. Por favor, intente nuevamente más tarde." & Environment.NewLine &
                                    "Error: " & ex.Message, "Error de conexión", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End Try
            Else
                txtNroFact.Enabled = True
                txtNroFact.Text = CerosAIzq(Cls.Factura.ReturnLastNro(Cls.Factura.sucursal_id, cbxTipo.Text, Cls.Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)

                ' conciliado was set to True above, so only the "T" letter decides whether the
                ' fiscal selectors are enabled.
                If Cls.Factura.conciliado And cbxTipo.Text = "T" Then
                    cbxFiscal.Enabled = True
                    cbxLoteFiscal.Enabled = True
                    lblNroLoteFiscal.Visible = True
                End If
            End If

            ' Every letter except "T" disables the controller and lot selectors, whichever branch
            ' ran.
            If cbxTipo.Text <> "T" Then
                cbxFiscal.Enabled = False
                cbxLoteFiscal.Enabled = False
                lblNroLoteFiscal.Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cls.FiscalLote follows the chosen lot and becomes Nothing when the list is empty.
    ''' </summary>
    Private Sub cbxLoteFiscal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxLoteFiscal.SelectedIndexChanged
        If cbxLoteFiscal.SelectedItem IsNot Nothing Then
            Cls.FiscalLote = CType(cbxLoteFiscal.SelectedItem, modEntities.fiscal_lote)
            lblNroLoteFiscal.Text = Cls.FiscalLote.nro_lote
        Else
            Cls.FiscalLote = Nothing
            lblNroLoteFiscal.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A cancelled validation makes ValidateChildren fail in btnAceptar, so saving needs a lot
    ''' whenever the lot combo is enabled.
    ''' </summary>
    Private Sub cbxLoteFiscal_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxLoteFiscal.Validating
        If cbxLoteFiscal.Enabled AndAlso cbxLoteFiscal.SelectedItem Is Nothing Then
            Me.erpError.SetError(lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True
        Else
            Me.erpError.SetError(lblNroLoteFiscal, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Needs a controller only when the combo is both enabled and visible.
    ''' </summary>
    Private Sub cbxFiscal_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxFiscal.Validating
        If cbxFiscal.Enabled AndAlso cbxFiscal.Visible AndAlso cbxFiscal.SelectedItem Is Nothing Then
            Me.erpError.SetError(cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True
        Else
            Me.erpError.SetError(cbxFiscal, Nothing)
        End If
    End Sub

    Private Sub cbxPtoVta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxPtoVta.Validating
        If cbxPtoVta.Visible AndAlso cbxPtoVta.SelectedItem Is Nothing Then
            Me.erpError.SetError(cbxPtoVta, "Debe indicar el Punto de Venta")
            e.Cancel = True
        Else
            Me.erpError.SetError(cbxPtoVta, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Order: validate the controls, parse the number, confirm, rewrite the invoice, check for a
    ''' duplicate, run AjustarFacturaCero, then save in one transaction and print.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        If Not Me.ValidateChildren() Then
            Exit Sub
        End If

        'Concile fc 

        Dim nroFacOriginal As String = Cls.Factura.nro_factura
        ' The old number is passed to ConciliarFacturaPrueba once nro_factura has been
        ' overwritten. The parse drops padding, e.g. "00001235" becomes 1235, and any non-numeric
        ' text stops here.
        Dim nroNuevo As Integer
        If Not Integer.TryParse(txtNroFact.Text, nroNuevo) Then
            MessageBox.Show("El número de factura indicado no es válido.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


        If MessageBox.Show(String.Format("¿Está seguro de que desea conciliar la {0}{1} Nro: {2}{3}al Nro: {4}-{5}?", vbNewLine, Cls.Factura.v_TipoComprobante, nroFacOriginal, vbNewLine, cbxPtoVta.Text, txtNroFact.Text), "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) = Windows.Forms.DialogResult.Yes Then

            With Cls.Factura
                .fecha = dtpFecha.Value
                ' Esto es necesario porque en el setter de la propiedad ya se está concatenando el pto_vta y el tipo de factura, de forma tal de no tener que grabar problemas en la BD de grabar sólo el número partido
                .nro_factura = cbxPtoVta.Text & "-" & CerosAIzq(nroNuevo, 8, 0, True)
                .tipo = cbxTipo.Text
                .pto_vta_id = CType(cbxPtoVta.SelectedValue, Integer)
            End With

            ' The composed number goes to get_nroRepetido; when it reports a repeat, the user is
            ' told and the form stays open to pick another number.
            If Not Cls.Factura.get_nroRepetido(0) Then

                ' Returning False aborts before any transaction is opened.
                If Not Cls.AjustarFacturaCero(True) Then Exit Sub

                ' Stored as 1 or 0 from the checkbox.
                Cls.Factura.vAdicImprimirObservaciones = IIf(chkImprimirObservasiones.Checked, 1, 0)

                Dim seGrabo As Boolean = False

                ' The print check, the lot and the conciliation share one transaction, so any
                ' exception rolls all three back. The in-memory changes to Cls.Factura remain and
                ' the form stays open.
                Cls.IniciarTrn()
                Try
                    Cls.iFiscal.puedeImprimir(Cls.Factura)
                    'Persistir Lote Fiscal de la Fc. (ESTO ES ZETA INCOMPLETO)
                    ' No cerrar lote manual para que no queden lotes abiertos quedan automaticos
                    Cls.PersistirLoteFiscal()
                    Cls.ConciliarFacturaPrueba(nroFacOriginal)
                    Cls.gettrn.Commit()
                    seGrabo = True

                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbNewLine & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try

                ' Setting DialogResult closes a modal form. The report is printed only when the
                ' point is not a fiscal printer.
                If seGrabo Then
                    'Sacar la hoja
                    MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.DialogResult = DialogResult.OK
                    If Not Cls.Factura.Pto_vta.vEsImpresoraFiscal Then
                        Cls.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, "", True, "")
                    End If
                End If
            Else
                MessageBox.Show("El número de factura " & Cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Cancel without touching the database, though BuscarNumeroFc may already have changed
    ''' Cls.Factura in memory.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
