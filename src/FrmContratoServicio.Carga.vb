' Loads the contract form. The constructors take a session and, optionally, a client or an
' existing contract. The Load handler fills every combo from ClsEnumerados and the parameters,
' then calls refrescarCombo and cargarContrato to show the contract held in Cls. For a renewal,
' the loaded contract is turned into an unsaved copy; for an amounts-only edit, most controls are
' locked. Services are added through cbxTipoServicio and btnAgregarServicio, which update
' Cls.ContratoServicio and the contract's service list, while dgvServicios_SelectionChanged picks
' the line that the button edits.
Option Compare Text

Imports modFunciones.FuncUtiles
Imports modPermisos.ClsPermisos
Imports modEntities
Imports modEntities.ClsVariablesSesion
Imports modEstilos.ClsEstilo
Imports modEntities.cfg_Configuracion
Imports System.ComponentModel

Partial Public Class FrmContratoServicio
    Inherits Form

    ''' <summary>
    ''' Holds the contract, client, client branch, chosen service and current service line that
    ''' every handler here reads and writes.
    ''' </summary>
    Dim Cls As New ClsContrato
    ''' <summary>
    ''' Bound to dgvServicios; its list is replaced, not edited, on load and after each add, and it
    ''' leaves out lines in state "D".
    ''' </summary>
    Dim bgsServicios As New BindingSource(GetType(contrato_servicio), "")
    Dim bgsProductos As New BindingSource(GetType(contrato_producto_stk), "")
    ''' <summary>
    ''' Set by cargarContrato from the "ENTREGA DE CONTRATO OBLIGATORIA" parameter, and only when
    ''' deliveries are in use.
    ''' </summary>
    Private EntregaObligatoria As Boolean = False
    Private backupRelacion As String = ""
    ''' <summary>
    ''' Renovar and soloImportes are set only by the constructor that takes an existing contract,
    ''' and are read in Load.
    ''' </summary>
    Dim Renovar As Boolean = False
    Dim soloImportes As Boolean = False
    Dim seEstaModificando As Boolean = False

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' This is the session-only entry point. Cls.Contrato is cleared here, yet Load later reads
    ''' Cls.Contrato.id and Cls.Cliente.AyN without a null check.
    ''' </summary>
    Sub New(clsVarSes As modEntities.ClsVariablesSesion)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Instancia = clsVarSes
        Cls.Contrato = Nothing
    End Sub

    Sub New(cli As cliente, varSes As modEntities.ClsVariablesSesion)

        ' Cls is built by its field initializer before this body runs, so the client can be set
        ' before InitializeComponent.
        Cls.Cliente = cli
        Cls.Contrato.Cliente = cli
        Instancia = varSes

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Edits an existing contract: state "U" marks it for update, renovar makes Load turn it into a
    ''' new copy, and soloModificarImportes makes Load lock everything but the amounts.
    ''' </summary>
    Public Sub New(contrato As contrato, varSes As modEntities.ClsVariablesSesion, Optional renovar As Boolean = False, Optional soloModificarImportes As Boolean = False)
        Cls.Contrato = contrato
        Cls.Cliente = contrato.Cliente
        Cls.Contrato.EstadoFila = "U"
        Me.Renovar = renovar
        Me.soloImportes = soloModificarImportes
        Instancia = varSes
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Private Sub FrmContratoServicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AplicarEstilo(Me, Instancia)
        lblCliente.Text = Cls.Cliente.AyN
        BonificacionToolStripMenuItem.Image = My.Resources.Resources.lock
        ModificarDescripcionToolStripMenuItem.Image = My.Resources.Resources.lock

        dgvServicios.AutoGenerateColumns = False
        dgvContratoEntrega.AutoGenerateColumns = False
        dgvProductos.AutoGenerateColumns = False
        dgvEntidad.AutoGenerateColumns = False

        dgvServicios.DataSource() = bgsServicios
        dgvProductos.DataSource() = bgsProductos

#Region "PTO VENTA"
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            Dim pVta As New List(Of pto_vta)
            ' Keeps only the points of sale with the COMPROBANTE adicional set to CONTRATO, in
            ' their configured order.
            pVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).Where(Function(pt) pt.hasAdicional("COMPROBANTE", "CONTRATO")).ToList
            .DataSource = pVta
            ' With no eligible point of sale the number panel is hidden; with exactly one, that
            ' one stays chosen and the combo is locked.
            If pVta.Count = 0 Then pnlNroComprobante.Visible = False
            If .DataSource.Count = 1 Then .Enabled = False
        End With
#End Region

        With cbxIva
            .ValueMember = "id"
            ' With no DisplayMember each VAT item shows its own text, and btnAgregarServicio reads
            ' that text back with CDec as the rate, so it must parse as a number.
            .DisplayMember = ""
            .DataSource = ClsEnumerados.Instancia.get_lst_iva(False)
        End With

        With cbxTipoServicio
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            ' Lists services whose aplicable contains CLIENTE and whose tipo contains CONTRATO,
            ' compared in upper case.
            .DataSource = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") And x.tipo.ToUpper.Contains("CONTRATO")).ToList
        End With

        With cbxFormaPago
            .ValueMember = "id"
            .DisplayMember = "nombre"
#Region "FORMAS ADMITIDAS EN CONTRATOS"
            .DataSource = ClsEnumerados.Instancia.Formas_Pago.Where(
                Function(f)
                    ' A payment form is listed only if it is enabled for the session's branch,
                    ' applies to clients and carries the CONTRATO comprobante adicional.
                    Return f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = Instancia.Sucursal.id) _
                    AndAlso f.aplicable.ToLower.Contains("cliente") _
                    AndAlso f.hasAdicional("comprobante", "CONTRATO")
                End Function).OrderBy(Function(f) f.orden).ToList
#End Region
        End With

        With cbxMoneda
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_Moneda
        End With

        Me.cbxTipoPago.DataSource = ClsEnumerados.Instancia.lst_tipo_pago
        ' The default day comes from the parameter, which defaults to "1". A stored 0 means
        ' today's day, so a 0 read on the 17th starts the box at 17.
        Dim dia_cobro As String = parametro.GetValor("DIA COBRO CONTRATO", "1", "Día del mes que debe abonarse la cuota del contrato.")
        If CInt(dia_cobro) = 0 Then dia_cobro = Instancia.FechaHoy.Day
        Me.nudDiaCobro.Value() = CInt(dia_cobro)

        cbxTipoRelacion.DataSource = ClsEnumerados.Instancia.lst_Relacion

        refrescarCombo()

        ' cargarContrato runs while the contract still has its saved id, so a renewal first loads
        ' the old lines, dates and number, and only then becomes a copy.
        cargarContrato()
        If Renovar Then
            ' The original id follows the chain. Renewing contract 40, itself renewed from 12,
            ' keeps 12; renewing 12, which has no original, stores 12. The renewed id records
            ' which contract this copy comes from.
            Cls.Contrato.setAdicional("contrato_original_id", If(Cls.Contrato.vAdicContratoOriginalId <> 0, Cls.Contrato.vAdicContratoOriginalId, Cls.Contrato.id))
            Cls.Contrato.setAdicional("contrato_renovado_id", Cls.Contrato.id)
            ' Clearing every id and marking the contract and each entity, product, delivery and
            ' service line as "N" makes the copy save as new rows.
            Cls.Contrato.id = 0
            Cls.Contrato.EstadoFila = "N"
            For Each ent As contrato_entidad In Cls.Contrato.lstContratoEntidad
                ent.EstadoFila = "N"
                ent.id = 0
            Next
            For Each cps In Cls.Contrato.lstContratoProductoStk
                cps.EstadoFila = "N"
                cps.id = 0
            Next
            For Each cpe In Cls.Contrato.lstContratoEntrega
                cpe.EstadoFila = "N"
                cpe.id = 0
            Next
            For Each cse In Cls.Contrato.lstContratoServicio
                cse.EstadoFila = "N"
                cse.id = 0
            Next
        End If
        ' A new or renewed contract starts today and cannot start earlier; a saved one shows its
        ' own start date, locked.
        If Cls.Contrato.id = 0 Then
            dtpFechaInicio.Value = Instancia.FechaHoy
            dtpFechaInicio.MinDate = Instancia.FechaHoy
        Else
            dtpFechaInicio.Value = Cls.Contrato.fecha_inicio
            dtpFechaInicio.Enabled = False
            btnModificarFechaInicio.Enabled = False
        End If

        ' This runs after cargarContrato, which may remove every tab depending on the parameters.
        ' Moving it earlier would leave an empty panel showing. Mono leaves hidden the page that
        ' takes the place of a removed selected page, so the selected page is shown.
        If tbcContrato.TabPages.Count = 0 Then spcTodo.Panel2Collapsed = True Else tbcContrato.SelectedTab.Show()

        ' Without this permission the start date stays locked, even for a new contract.
        If Not modPermisos.ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "MODIFICAR FECHA INICIO CONTRATO", False, "", "Creado dinamicamente, agregar descripcion") Then
            dtpFechaInicio.Enabled = False
        End If
        If soloImportes Then
            soloHabilitarModificacionImportes()
        End If
        lblDiasCarenciaServ.Visible = Param_CONTRATOS_DE_ENTIDADES
        nudDiasCarenciaServ.Visible = lblDiasCarenciaServ.Visible

        ' With one currency or none, the currency combo is hidden and the amount box gets a fixed
        ' size of 90 by 20.
        If ClsEnumerados.Instancia.lst_Moneda.Count <= 1 Then
            cbxMoneda.Visible = False
            txtImporteServ.Size = New Size(90, 20)
        End If
        ' The screen starts on the service to add. The form lets the focus move while a check fails
        ' (AutoValidate), which Mono does not honour: a cancelled Validating keeps the focus and drops
        ' the click. So the services grid is checked on Agregar and Guardar, not when it loses the focus.
        cbxTipoServicio.Select()
        dgvServicios.CausesValidation = False
    End Sub

    ''' <summary>
    ''' For a saved contract (id above 0) it fills the grids and fields from Cls.Contrato, leaving
    ''' out lines in state "D". For a new one it proposes the next number and the default conciliado
    ''' value. Both paths then drop tabs according to the parameters.
    ''' </summary>
    Public Sub cargarContrato()
        If Cls.Contrato.id > 0 Then
            With Cls.Contrato
                bgsServicios.DataSource() = .lstContratoServicio.Where(Function(cs) cs.EstadoFila <> "D").ToList

                bgsProductos.DataSource() = .lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
                txtObservacion.Text = .observacion
                chkConciliado.Checked = .conciliado
                ' The end date defaults to a year from today and is replaced by fecha_baja when
                ' one is set; a fecha_baja of 1900-01-01 leaves the end-date box unchecked.
                dtpFechaFin.Value = ClsMain.FechaHoy.AddYears(1)
                If .fecha_baja = #1900-01-01 00:00:00# Then ' si la fecha de baja
                    chkFechaFin.Checked = False
                Else
                    chkFechaFin.Checked = True
                    dtpFechaFin.Value = .fecha_baja
                End If
                Me.dgvContratoEntrega.DataSource = .lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")
                If .forma_de_pago_id > 0 Then
                    cbxFormaPago.SelectedValue = .forma_de_pago_id
                    ' The stored day is used only when it is at least the box's minimum; otherwise
                    ' the day set in Load stays.
                    If .fecha_a_pagar >= nudDiaCobro.Minimum Then nudDiaCobro.Value = .fecha_a_pagar
                End If

                dgvEntidad.DataSource = .lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")

                ' The number is stored as "<point of sale number>-<number>". For example, "0003-125"
                ' selects the point of sale numbered 0003 and puts "125" in the number box. A number
                ' without a dash leaves both fields as they are.
                Dim aux = .numero.IndexOf("-")
                If aux > -1 Then
                    Dim sucFac As String = .numero.Substring(0, aux)
                    Dim nroF As String = .numero.Substring(aux + 1)
                    txtNroComprobante.Text = CerosAIzq(nroF, 8, "0", True)
                    ' Casting the bound items back to pto_vta finds the point of sale whose vNro
                    ' equals the prefix. If none matches, the combo stays enabled so one can be
                    ' picked, while the number box is locked either way.
                    Dim vta = From ptovta In cbxPtoVta.Items.Cast(Of Object).Select(Function(ptovta) CType(ptovta, pto_vta)) Where ptovta.vNro = sucFac
                    If vta IsNot Nothing AndAlso vta.Any Then
                        cbxPtoVta.SelectedValue = vta.First.id
                        cbxPtoVta.Enabled = False
                    Else
                        cbxPtoVta.Enabled = True
                    End If
                    txtNroComprobante.Enabled = False

                End If

            End With
        Else
            ' AndAlso binds tighter than OrElse. So either a visible panel with an empty box, or a
            ' box holding "00000000", asks ReturnLastNro for the next number of the branch and
            ' selected point of sale.
            If pnlNroComprobante.Visible AndAlso txtNroComprobante.Text = "" OrElse txtNroComprobante.Text = "00000000" Then
                Dim new_numero As Integer = Cls.Contrato.ReturnLastNro(Instancia.Sucursal.id, DirectCast(cbxPtoVta.SelectedItem, pto_vta).id)
                Me.txtNroComprobante.Text() = CerosAIzq(new_numero, 8, "0", True)
            End If
            Me.chkConciliado.Checked = Param_CONTRATO_CONCILIADO_DEFECTO

        End If

        ' Each optional tab is removed when its parameter is off. When entities are on, the entity
        ' tab calls PrecargarTitularEnEntidad instead.
        If Not CType(parametro.GetValor("CONTRATOS DE PRODUCTOS", "0", "Si se permite cargar productos en un contrato o no."), Boolean) Then _
            tbcContrato.TabPages.Remove(tabProducto)

        If Not Param_CONTRATOS_DE_ENTIDADES Then
            tbcContrato.TabPages.Remove(tabEntidad)
        Else
            PrecargarTitularEnEntidad()
        End If

        If CType(parametro.GetValor("USA ENTREGA EN CONTRATO", "0", "Si usa entrega en un contrato o no."), Boolean) Then
            EntregaObligatoria = CType(parametro.GetValor("ENTREGA DE CONTRATO OBLIGATORIA", "0", "Si es obligatorio cargar la modalidad de entrega para un contrato, o no."), Boolean)
            ' Removing the Validating handler only stops the check when the grid loses focus;
            ' ValidarContrato still calls dgvContratoEntrega_Validating directly.
            If Not EntregaObligatoria Then RemoveHandler dgvContratoEntrega.Validating, AddressOf dgvContratoEntrega_Validating

        Else
            tbcContrato.TabPages.Remove(tabEntrega)
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the client-branch combo with a "Retira en el local" entry first, followed by the
    ''' client's branches.
    ''' </summary>
    Sub refrescarCombo()
        cbxClienteSuc.DataSource() = Nothing

        ' The client's branch list, Cls.ClienteSucursal and Cls.lstClienteSucursal are set to
        ' Nothing and used straight after. This relies on those properties giving back fresh
        ' objects once cleared.
        Cls.Cliente.lst_Cliente_sucursal = Nothing


        'agregar sucursal retiro en el local 
        Cls.ClienteSucursal = Nothing

        Cls.lstClienteSucursal = Nothing
        Cls.ClienteSucursal.direccion = "Retira en el local"

        Cls.lstClienteSucursal.Add(Cls.ClienteSucursal.Clone)


        Cls.lstClienteSucursal.AddRange(Cls.Cliente.lst_Cliente_sucursal)

        With cbxClienteSuc
            .ValueMember = "id"
            .DisplayMember = "v_NombreDireccion"
            .DataSource() = Cls.lstClienteSucursal

            ' Because the pickup entry sits at index 0, index Count selects the client's last
            ' branch: with two branches the list holds three, and index 2 is the second branch. A
            ' client with no branches keeps the pickup entry.
            If Cls.Cliente.lst_Cliente_sucursal.Count > 0 Then .SelectedIndex = Cls.Cliente.lst_Cliente_sucursal.Count
        End With

    End Sub

    ''' <summary>
    ''' Locks every field but the service amounts, then calls resguardarPreciosAnteriores once the
    ''' form is in that state.
    ''' </summary>
    Private Sub soloHabilitarModificacionImportes()
        pnlNroComprobante.Enabled = False
        Panel1.Enabled = False
        tbcContrato.Enabled = False
        cbxFormaPago.Enabled = False
        nudDiaCobro.Enabled = False
        chkConciliado.Enabled = False
        chkFechaFin.Enabled = False
        dtpFechaFin.Enabled = False
        txtObservacion.Enabled = False
        dtpFechaInicio.Enabled = False
        btnModificarFechaInicio.Enabled = False
        resguardarPreciosAnteriores()
    End Sub

    Private Sub chkFechaFin_CheckedChanged(sender As Object, e As EventArgs) Handles chkFechaFin.CheckedChanged
        dtpFechaFin.Enabled = chkFechaFin.Checked
    End Sub

    Private Sub txtImporte_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtImporteServ.KeyPress, txtImporteEntr.KeyPress
        ' Each key is passed through contDecimal, with 2 as the decimals argument, before it
        ' reaches the service or delivery amount box.
        e.KeyChar = contDecimal(sender, e.KeyChar, False, 2)
    End Sub

    Private Sub Total()
        ' Shows the contract total in the current culture's currency format.
        lblTotal.Text = String.Format("Total: {0:c}", Cls.Contrato.vTotalImporteContrato)
    End Sub

    ''' <summary>
    ''' Calls the three grid checks directly, each with its own CancelEventArgs, so all three run
    ''' regardless of focus, CausesValidation or removed handlers. The contract passes only if none
    ''' of them cancelled.
    ''' </summary>
    Private Function ValidarContrato() As Boolean
        Dim cancelarServ As New CancelEventArgs()
        Dim cancelarEntr As New CancelEventArgs()
        Dim cancelarEntid As New CancelEventArgs()
        dgvServicios_Validating(Me.dgvServicios, cancelarServ)
        dgvContratoEntrega_Validating(Me.dgvContratoEntrega, cancelarEntr)
        dgvEntidad_Validating(Me.dgvEntidad, cancelarEntid)
        Return Not (cancelarServ.Cancel Or cancelarEntr.Cancel Or cancelarEntid.Cancel)


    End Function

    Private Sub cbxTipoServicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipoServicio.SelectedIndexChanged

        If cbxTipoServicio.SelectedItem IsNot Nothing Then
            Cls.Servicio = cbxTipoServicio.SelectedItem
            txtImporteServ.Text = Cls.Servicio.importe

            ' The amount can be edited when the service has no set price (importe 0) or the user
            ' has the price permission; otherwise the catalogue price is fixed.
            If Cls.Servicio.importe = 0 OrElse EstaAutorizadoPara(Instancia.Usuario, "MODIFICAR PRECIO EN CONTRATO", False, "", "Creado dinamicamente, agregar descripcion") Then
                txtImporteServ.Enabled = True
            Else
                txtImporteServ.Enabled = False
            End If
            ' The grace days start from the chosen service's value each time the service changes.
            nudDiasCarenciaServ.Value = Cls.Servicio.vDiasCarenciaAdic
        End If
    End Sub

    Private Sub btnAgregarServicio_Click(sender As Object, e As EventArgs) Handles btnAgregarServicio.Click
        If Me.cbxTipoServicio.SelectedItem IsNot Nothing Then
            ' A line in state "U" is a saved line picked in the grid, which is edited in place;
            ' otherwise the code looks up a line with the same service and description.
            If Cls.ContratoServicio.EstadoFila <> "U" Then 'choca EN CASO DE MODIFICACION
                ' If no line matches, Find gives Nothing. The With block then needs
                ' Cls.ContratoServicio to hold a blank line whose servicio_id is 0, which the code
                ' treats as new.
                Cls.ContratoServicio = Cls.Contrato.lstContratoServicio.Find(Function(x) x.servicio_id = Cls.Servicio.id And x.descripcion = Cls.Servicio.descripcion)
                With Cls.ContratoServicio
                    .importe = CDec(Me.txtImporteServ.Text())
                    .iva = CDec(Me.cbxIva.Text())
                    .moneda_id = CInt(Me.cbxMoneda.SelectedValue)
                    If Cls.ContratoServicio.descripcion.Length > 0 Then
                        .descripcion = Cls.ContratoServicio.descripcion
                    Else
                        .descripcion = Cls.Servicio.descripcion
                    End If

                    ' For a match already in the list, a line deleted earlier ("D") is revived
                    ' with the chosen quantity; otherwise the quantity is added, so 2 already
                    ' present plus 3 gives 5.
                    If .servicio_id <> 0 Then 'NO ES NUEVO, ESTA SIENDO MODIFICADO EN ESTA SESION
                        If (.EstadoFila = "D") Then
                            .EstadoFila = "N"
                            .cantidad = CInt(nudCant.Value)
                        Else
                            .cantidad += nudCant.Value
                        End If
                    Else 'ES NUEVO Y SE AGREGA POR PRIMERA VEZ
                        ' A new line takes the selected service and quantity and is appended to
                        ' the contract's list, so the grid shows it after the rebind below.
                        .Servicio = Me.cbxTipoServicio.SelectedItem
                        .servicio_id = Me.cbxTipoServicio.SelectedValue
                        .cantidad = CInt(nudCant.Value)
                        .EstadoFila = "N"
                        Cls.Contrato.lstContratoServicio.Add(Cls.ContratoServicio)
                    End If
                    .dias_carencia = CInt(Me.nudDiasCarenciaServ.Value)
                End With
            Else
                ' Editing a selected saved line replaces its quantity instead of adding to it, and
                ' also writes the amount onto its Servicio.
                With Cls.ContratoServicio
                    .importe = CDec(Me.txtImporteServ.Text())
                    .Servicio.importe = CDec(Me.txtImporteServ.Text())
                    .iva = CDec(Me.cbxIva.Text())
                    .cantidad = CInt(nudCant.Value)
                    .servicio_id = Me.cbxTipoServicio.SelectedValue
                    .dias_carencia = CInt(Me.nudDiasCarenciaServ.Value)
                End With
            End If

            ' After either branch a line not yet saved is left in state "N", a saved one in "U".
            Cls.ContratoServicio.EstadoFila = If(Cls.ContratoServicio.id = 0, "N", "U")
            ' The inputs go back to one unit at the chosen service's price.
            nudCant.Value = 1
            txtImporteServ.Text = Cls.Servicio.importe
        End If
        ' The grid check is called only for its effects; its CancelEventArgs is thrown away, so a
        ' failing check does not stop the line from being kept.
        dgvServicios_Validating(dgvServicios, New CancelEventArgs())
        ' Rebinding from the contract list keeps lines marked "D" out of the grid and shows the
        ' new or changed line; Total then recomputes from the contract.
        bgsServicios.DataSource() = Cls.Contrato.lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").ToList
        bgsServicios.ResetBindings(False)
        Total()
    End Sub

    ''' <summary>
    ''' The selected row becomes Cls.ContratoServicio, which decides whether the next Agregar edits
    ''' that line; with no row selected, it is cleared.
    ''' </summary>
    Private Sub dgvServicios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvServicios.SelectionChanged
        If bgsServicios.Position > -1 Then
            Cls.ContratoServicio = DirectCast(bgsServicios.Item(bgsServicios.Position), contrato_servicio)
        Else
            Cls.ContratoServicio = Nothing
        End If
    End Sub

End Class
