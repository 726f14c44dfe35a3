Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modEstilos
Imports modStock
Imports modTesoreria
Imports modImagenes

Partial Public Class FrmFacturaExistencia

#Region "Formulario"

    ''' <summary>
    ''' Runs after whichever constructor filled Cls, so the header, client and lines shown here come
    ''' from the budget, pre-invoice, contract, delivery notes or invoice already loaded into it.
    ''' The steps are ordered so that the grid colours and the property list exist before the first
    ''' ActualizarLineas, and the main panel is enabled only after the grid and client are in place.
    ''' </summary>
    Private Sub FrmFacturaExistencia_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' The grid's default colours are captured once, before any row is drawn, so
        ' dgvLineas_DataBindingComplete can reset every row to them on each rebind and clear any
        ' per-row colouring from an earlier binding.
        colorFore = dgvLineas.DefaultCellStyle.ForeColor
        colorBack = dgvLineas.DefaultCellStyle.BackColor
        colorSelFore = dgvLineas.DefaultCellStyle.SelectionForeColor
        colorSelBack = dgvLineas.DefaultCellStyle.SelectionBackColor
        topOrgspcArriba = spcArriba.Top
        ' Parses the comma-separated parameter into lstNombrePropiedad. For example, the default
        ' "m2 por CAJA,UNIDAD POR CAJA" gives two names, and "a, ,b," gives only "a" and "b",
        ' because each piece is trimmed and blank pieces are dropped.
        lstNombrePropiedad = vNombrePropiedad.Split(","c).Select(Function(x) x.Trim).Where(Function(x) x <> "").ToList
        ' Calling the handler directly brings lblObservPie and the invoice's print-observations
        ' flag into line with the checkbox's initial state, because CheckedChanged does not fire
        ' when that state is never changed.
        chkObservaciones_CheckedChanged(chkObservaciones, EventArgs.Empty)
        ' El encabezado muestra el documento que cargó el constructor (presupuesto, prefactura o cliente dado).
        txtObservacion.Text = Cls.Factura.observacion
        ' Only a positive payment-form id is applied, so a budget without one leaves the combo at
        ' whatever it was bound to.
        If Cls.Presupuesto.forma_pago_id > 0 Then cbxFormasPagoPres.SelectedValue = Cls.Presupuesto.forma_pago_id
        ' No client counts as chosen when entidad_id is 0 or is the default client. In that case
        ' the search is opened later through tmrAbrir, unless the consumer is to be preloaded or
        ' the form is in payments-only mode, which skips it.
        If Cls.Factura.entidad_id = 0 OrElse Cls.Factura.entidad_id = Cls.GetClienteDefectoId Then
            ' The timer delays the modal client search until Load has returned and the form is
            ' visible, so the dialog does not open in the middle of Load.
            If Not precargarConsumidorFinal AndAlso Not soloPagos Then tmrAbrir.Start()
        Else
            ' A real client goes through AsignarCliente, which also fills the labels, debt,
            ' branches, points account and point of sale.
            AsignarCliente(Cls.Factura.Cliente)
        End If
        ActualizarLineas()
        ' Enabled last, so the user cannot act on the panel before the lines and client are
        ' loaded.
        PrincipalPanel.Enabled = True
    End Sub

    ''' <summary>
    ''' Stopping tmrMje first means its Tick cannot run on a form that is closing. Each open
    ''' utilities window is closed and the tracking list is emptied, so no window outlives this
    ''' form.
    ''' </summary>
    Private Sub FrmFacturaExistencia_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        tmrMje.Stop()
        lstFrmUPresupuesto.ForEach(Sub(f) f.Close())
        lstFrmUPresupuesto.Clear()
        ' The shared POS-terminal list is cleared on the singleton, so whatever this form loaded
        ' into it does not stay there after it closes.
        ClsEnumerados.Instancia.lst_Posnet = Nothing
    End Sub

    ''' <summary>
    ''' Resizing the form, the main panel or the observation box all change the room left for the
    ''' grid, so each one recomputes its height.
    ''' </summary>
    Private Sub FrmFacturaExistencia_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged, PrincipalPanel.SizeChanged, txtObservacion.SizeChanged
        AjustarAltoGrilla()
    End Sub

    ''' <summary>Al abrir sin cliente se pide uno; si no se elige, queda el consumidor final.</summary>
    Private Sub tmrAbrir_Tick(sender As Object, e As EventArgs) Handles tmrAbrir.Tick
        ' Stopped before the dialog opens, because a Windows Forms timer keeps firing until
        ' stopped and the search would otherwise reopen on every tick.
        tmrAbrir.Stop()
        ' If the user cancels the search, nothing is assigned and the invoice keeps the client it
        ' already had.
        btnBuscarCliente_Click(btnBuscarCliente, EventArgs.Empty)
    End Sub

    ''' <summary>Cierra el aviso de guardado que quedó abierto sin bloquear la pantalla.</summary>
    Private Sub tmrMje_Tick(sender As Object, e As EventArgs) Handles tmrMje.Tick
        tmrMje.Stop()
        ' The notice may already have been closed by the user, so it is closed only while it still
        ' exists. The field is then cleared so a later notice starts fresh.
        If frmMje IsNot Nothing AndAlso Not frmMje.IsDisposed Then frmMje.Close()
        frmMje = Nothing
    End Sub

    ''' <summary>
    ''' Picks the save path from the selected document type. A budget is saved with no payment
    ''' check. A pre-invoice and every other type (the invoice) are saved only when ControlarPagos
    ''' returns True. In payments-only mode New(factura) detaches this handler.
    ''' </summary>
    Private Sub btnAceptar_ButtonClick(sender As Object, e As EventArgs) Handles btnAceptar.ButtonClick
        Select Case tipoComprobanteSeleccionado
            Case "PRESUPUESTO"
                persistirPresupuesto(False, False)
            Case "PREFACTURA"
                If ControlarPagos(sender, e) Then persistirPrefactura(sender, e)
            Case Else
                If ControlarPagos(sender, e) Then persistirFactura(sender, e)
        End Select
    End Sub

    ''' <summary>Guarda sólo los pagos de una factura ya guardada (pantalla abierta con New(factura)).</summary>
    Private Sub btnGuardarSoloPagos_Click(sender As Object, e As EventArgs)
        ' The payments must match the total exactly. Any non-zero difference, whether short or
        ' over, stops the save before anything is written.
        If CalcularDiferencia() <> 0 Then
            MessageBox.Show("Los pagos deben igualar el total de la factura.", "Pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' When SePuedenModificarPagos refuses, this method returns without showing a message of
        ' its own.
        If Not Cls.SePuedenModificarPagos(Cls.Factura) Then Exit Sub
        ' The default button is No (Button2), so pressing Enter on the prompt does not save.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        ' The transaction opens before the payments are written, so a failure inside
        ' PersistirFacturaSoloPagos can be rolled back as a whole.
        Cls.IniciarTrn()
        Try
            Cls.PersistirFacturaSoloPagos()
            Cls.gettrn.Commit()
            ' Commit happens before DialogResult is set, so the caller sees OK only after the
            ' payments are stored.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' On any exception the work is rolled back and the form stays open with its data, so
            ' the user can correct it and accept again.
            Cls.gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' These three buttons only call SeleccionarTipoComprobante, which sets what
    ''' btnAceptar_ButtonClick later saves.
    ''' </summary>
    Private Sub btnPresupuesto_Click(sender As Object, e As EventArgs) Handles btnPresupuesto.Click
        SeleccionarTipoComprobante("PRESUPUESTO")
    End Sub

    Private Sub btnPrefactura_Click(sender As Object, e As EventArgs) Handles btnPrefactura.Click
        SeleccionarTipoComprobante("PREFACTURA")
    End Sub

    Private Sub btnFactura_Click(sender As Object, e As EventArgs) Handles btnFactura.Click
        SeleccionarTipoComprobante("FACTURA")
    End Sub

    Private Sub btnGenerarOrden_Click(sender As Object, e As EventArgs) Handles btnGenerarOrden.Click
        ' Both order buttons save through the budget path. The first flag is True here, the second
        ' is True for the quick order, and the plain accept passes False for both.
        persistirPresupuesto(True, False)
    End Sub

    Private Sub btnGenerarOrdenAgil_Click(sender As Object, e As EventArgs) Handles btnGenerarOrdenAgil.Click
        persistirPresupuesto(False, True)
    End Sub

#End Region

#Region "Cliente y encabezado"

    Private Sub btnBuscarCliente_Click(sender As Object, e As EventArgs) Handles btnBuscarCliente.Click
        ' The dialog is taken out of the MDI parent because Windows Forms does not allow an MDI
        ' child to be shown modally.
        Using frm As Form = ClsPermisos.loadForm(New modEntidad.DlgCliente, False)
            frm.MdiParent = Nothing
            ' The result is used only when the dialog returns OK and its Tag is a cliente. Any
            ' other Tag is ignored.
            If frm.ShowDialog = DialogResult.OK AndAlso TypeOf frm.Tag Is cliente Then
                AsignarCliente(CType(frm.Tag, cliente))
            End If
        End Using
    End Sub

    Private Sub AsignarCliente(cli As cliente)
        ' Cliente, Entidad and entidad_id are set together, so any of them read later refer to the
        ' same client.
        With Cls.Factura
            .Cliente = cli
            .Entidad = cli
            .entidad_id = cli.id
        End With
        ' Setting Checked fires chkConsumidorFinal_CheckedChanged. For the default client,
        ' entidad_id already equals the default id, so that handler does not reload it and only
        ' disables btnModificarCliente. Any other client unchecks the box and enables the button.
        chkConsumidorFinal.Checked = cli.id = Cls.GetClienteDefectoId
        lblDatosCliente.Text = cli.ApeyNom
        MostrarDeuda(cli)
        ' The branch combo is shown only when the client has branches. A stored branch id is read
        ' with Val: "12" selects branch 12, while "" or "0" gives 0 and leaves the combo's first
        ' bound item.
        cbxSucursalCliente.Visible = cli.lst_Cliente_sucursal.Any
        If cbxSucursalCliente.Visible Then
            cbxSucursalCliente.DisplayMember = "direccion"
            cbxSucursalCliente.ValueMember = "id"
            cbxSucursalCliente.DataSource = cli.lst_Cliente_sucursal
            If Val(Cls.Factura.vIdClienteSucAdic) > 0 Then cbxSucursalCliente.SelectedValue = CInt(Val(Cls.Factura.vIdClienteSucAdic))
        End If
        ' La cuenta del cliente en la tienda de puntos, a la que se suman los puntos al guardar.
        If cfg_Configuracion.Param_USA_TIENDA_DE_PUNTOS Then apiTiendaDePuntos.BuscarCliente(cli.v_FirstMail, "")
        ' Calling the validating handler directly updates the blocked or missing-data icon at
        ' once, instead of waiting for focus to leave the button.
        btnModificarCliente_Validating(btnModificarCliente, New CancelEventArgs)
        ' Runs last, so the point-of-sale load already sees the new client on the invoice.
        CargarPtoVta()
    End Sub

    ''' <summary>La deuda en cuenta corriente del cliente: la que vence después de hoy y el resto, ya vencida.</summary>
    Private Sub MostrarDeuda(cli As cliente)
        ' Example: a balance of 1500 with 400 not yet due shows 400 and 1100. A balance of 300
        ' with 400 not yet due shows 0 overdue, because Math.Max keeps that figure from going
        ' negative.
        Dim aVencer = cli.DeudaAVencer(ClsMain.FechaHoy)
        lblDeudaAVencer.Text = aVencer.ToString("N2")
        lblDeudaVencida.Text = Math.Max(0D, cli.Saldo() - aVencer).ToString("N2")
    End Sub

    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click
        ' With no client there is nothing to edit. The client is reloaded from the database into a
        ' new object, so the invoice's copy is replaced only if the editor returns OK.
        If Cls.Factura.entidad_id = 0 Then Exit Sub
        Dim c As New cliente
        c.FillBycliente(Cls.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        If ClsPermisos.loadForm(New modEntidad.FrmAsociado(c, ClsVariablesSesion.Instancia), True).ShowDialog() = DialogResult.OK Then
            ' Only Cliente and the name label change. entidad_id already points at the same
            ' record, and the error icon is re-evaluated for the edited data.
            Cls.Factura.Cliente = c
            lblDatosCliente.Text = c.ApeyNom
            btnModificarCliente_Validating(btnModificarCliente, New CancelEventArgs)
        End If
    End Sub

    ''' <summary>Marca en la pantalla el cliente bloqueado o al que le faltan datos obligatorios.</summary>
    Private Sub btnModificarCliente_Validating(sender As Object, e As CancelEventArgs) Handles btnModificarCliente.Validating
        Dim err As String = ""
        ' A blocked client is checked first, so a client that is both blocked and missing data
        ' shows only the blocked message. With id 0 the icon is cleared. e.Cancel is never set, so
        ' this only marks the control and never holds focus.
        If Cls.Factura.Cliente.id > 0 AndAlso Cls.Factura.Cliente.EstaBloqueado() Then
            erpInfoCliente.SetError(btnModificarCliente, "El cliente está bloqueado.")
        ElseIf Cls.Factura.Cliente.id > 0 AndAlso Not cliente.TieneDatosObligatorios(Cls.Factura.Cliente, err) Then
            erpInfoCliente.SetError(btnModificarCliente, err)
        Else
            erpInfoCliente.SetError(btnModificarCliente, Nothing)
        End If
    End Sub

    Private Sub chkConsumidorFinal_CheckedChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.CheckedChanged
        ' Checking the box loads the default client fresh and assigns it. The entidad_id guard
        ' stops a reload when AsignarCliente itself checked the box for that client. Unchecking
        ' does not bring back an earlier client; it only enables the edit button.
        If chkConsumidorFinal.Checked AndAlso Cls.Factura.entidad_id <> Cls.GetClienteDefectoId Then
            Dim cli As New cliente
            cli.Fill(Cls.GetClienteDefectoId, ClsVariablesSesion.Instancia.getConn)
            AsignarCliente(cli)
        End If
        btnModificarCliente.Enabled = Not chkConsumidorFinal.Checked
    End Sub

    Private Sub chkConsumidorFinal_Validating(sender As Object, e As CancelEventArgs) Handles chkConsumidorFinal.Validating
        ' Leaving the box is blocked only while it is visible and unchecked and the client's tax
        ' condition fails CondicionIvaValida(False), so a client without a valid tax id must be
        ' billed as final consumer.
        If chkConsumidorFinal.Visible AndAlso Not chkConsumidorFinal.Checked AndAlso Not Cls.Factura.Cliente.CondicionIvaValida(False) Then
            erpError.SetError(chkConsumidorFinal, "Verifique que el cliente tenga cargado el CUIT o facture a Consumidor Final")
            e.Cancel = True
        Else
            erpError.SetError(chkConsumidorFinal, Nothing)
        End If
    End Sub

    Private Sub chkConsumidorFinal_VisibleChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.VisibleChanged
        lblConsumidorFinal.Visible = chkConsumidorFinal.Visible
    End Sub

    Private Sub chkObservaciones_CheckedChanged(sender As Object, e As EventArgs) Handles chkObservaciones.CheckedChanged
        lblObservPie.Visible = chkObservaciones.Checked
        ' The flag on the invoice follows the checkbox, so whatever is saved or printed uses the
        ' state shown on screen.
        Cls.Factura.vAdicImprimirObservaciones = chkObservaciones.Checked
    End Sub

    Private Sub chkOrdenEntrega_CheckedChanged(sender As Object, e As EventArgs) Handles chkOrdenEntrega.CheckedChanged
        lblInfoRetiroPosterior.Visible = chkOrdenEntrega.Checked
    End Sub

    Private Sub cbxVendedor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxVendedor.SelectedIndexChanged
        ' During data binding SelectedValue can briefly be the bound item instead of an integer
        ' id, so the type check skips those moments and leaves usuario_id as it was.
        If cbxVendedor.SelectedValue IsNot Nothing AndAlso TypeOf cbxVendedor.SelectedValue Is Integer Then Cls.Factura.usuario_id = CInt(cbxVendedor.SelectedValue)
    End Sub

    Private Sub cbxPie_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPie.SelectedIndexChanged
        If TypeOf cbxPie.SelectedItem Is caracteristica Then Cls.AsignarPie(CType(cbxPie.SelectedItem, caracteristica))
    End Sub

    ''' <summary>Al cambiar la lista de precios se vuelven a tomar los precios de los productos de las líneas.</summary>
    Private Sub cbxListaPrecios_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxListaPrecios.SelectedIndexChanged
        ' Nothing happens while refrescarListaPrecio is off or the value is not yet an integer id.
        ' Re-selecting the same list exits early through listaPrecioIdAnterior, so prices the user
        ' typed are not overwritten without need.
        If Not refrescarListaPrecio OrElse cbxListaPrecios.SelectedValue Is Nothing OrElse Not TypeOf cbxListaPrecios.SelectedValue Is Integer Then Exit Sub
        Dim id As Integer = CInt(cbxListaPrecios.SelectedValue)
        If id = listaPrecioIdAnterior Then Exit Sub
        listaPrecioIdAnterior = id
        ' Only active product lines without a per-line promotion are repriced. Deleted lines,
        ' services, promotion lines and lines carrying a discount or surcharge keep their price.
        ' Moving from list 1 to list 2 re-reads each product's sale price for list 2 and rounds
        ' it.
        For Each fl In Cls.Factura.lst_FacturaLinea.Where(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id > 0 AndAlso x.promocion_linea_id = 0)
            fl.vAdicListaPrecioId = id
            fl.precio = ObtenerPrecioRedondo(fl.Producto.ObtenerPrecioVta(fl.Producto.lstProductoCalculo, False, 0, id))
        Next
        ActualizarLineas()
    End Sub

    Private Sub cbxListaPrecios_Validating(sender As Object, e As CancelEventArgs) Handles cbxListaPrecios.Validating
        ' The price list is required only when its combo is visible and has items. The customer
        ' branch is required only when visible, and the point of sale is always required.
        ValidarCombo(cbxListaPrecios, cbxListaPrecios.Visible AndAlso cbxListaPrecios.Items.Count > 0, "Debe indicar la lista de precios", e)
    End Sub

    Private Sub cbxCondicionVenta_Validating(sender As Object, e As CancelEventArgs) Handles cbxCondicionVenta.Validating
        ValidarCombo(cbxCondicionVenta, cbxCondicionVenta.Visible AndAlso cbxCondicionVenta.Items.Count > 0, "Debe indicar la condición de venta", e)
    End Sub

    Private Sub cbxSucursalCliente_Validating(sender As Object, e As CancelEventArgs) Handles cbxSucursalCliente.Validating
        ValidarCombo(cbxSucursalCliente, cbxSucursalCliente.Visible, "Debe indicar la sucursal del cliente", e)
    End Sub

    Private Sub cbxPtoVta_Validating(sender As Object, e As CancelEventArgs) Handles cbxPtoVta.Validating
        ValidarCombo(cbxPtoVta, True, "Debe indicar el punto de venta", e)
    End Sub

    Private Sub ValidarCombo(cbx As ComboBox, obligatorio As Boolean, mensaje As String, e As CancelEventArgs)
        ' Fails only when the combo is required, nothing is selected and no text was typed. Typed
        ' text counts as filled even when SelectedIndex is -1.
        If obligatorio AndAlso cbx.SelectedIndex < 0 AndAlso cbx.Text.Trim = "" Then
            erpError.SetError(cbx, mensaje)
            e.Cancel = True
        Else
            erpError.SetError(cbx, Nothing)
        End If
    End Sub

    Private Sub cbxTipo_Validating(sender As Object, e As CancelEventArgs) Handles cbxTipo.Validating
        ' Under Option Compare Text the "A" test ignores case, so "a" also requires a valid tax id
        ' on the client.
        If cbxTipo.Text = "" Then
            erpError.SetError(cbxTipo, "Debe indicar el tipo de comprobante")
            e.Cancel = True
        ElseIf cbxTipo.Text = "A" AndAlso Not FuncUtiles.CuitValido(Cls.Factura.Cliente.cuil) Then
            erpError.SetError(cbxTipo, "El cliente tiene un CUIT no válido")
            e.Cancel = True
        Else
            erpError.SetError(cbxTipo, Nothing)
        End If
    End Sub

    Private Sub dtpFecha_Validating(sender As Object, e As CancelEventArgs) Handles dtpFecha.Validating
        ' A future date blocks leaving the picker. The date is copied to the invoice only here, on
        ' successful validation, not when the picker value changes.
        If dtpFecha.Value.Date > ClsMain.FechaHoy.Date Then
            erpError.SetError(dtpFecha, "La fecha del comprobante no puede ser posterior a hoy")
            e.Cancel = True
        Else
            erpError.SetError(dtpFecha, Nothing)
            Cls.Factura.fecha = dtpFecha.Value.Date
        End If
    End Sub

    Private Sub txtNroFact_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroFact.KeyPress
        ' Only digits and control keys such as Backspace pass. Pasted text is not filtered here,
        ' which is why the Validating handler checks the value again.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub txtNroFact_Leave(sender As Object, e As EventArgs) Handles txtNroFact.Leave
        ' Only numeric text goes to CerosAIzq, with width 8 and fill "0". Anything else is left as
        ' typed.
        If IsNumeric(txtNroFact.Text) Then txtNroFact.Text = FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0")
    End Sub

    Private Sub txtNroFact_Validating(sender As Object, e As CancelEventArgs) Handles txtNroFact.Validating
        ' Checked only while a save is being attempted. Text that is not numeric, or that is all
        ' zeros such as "00000000", blocks leaving the box.
        If intentaGuardar AndAlso (Not IsNumeric(txtNroFact.Text) OrElse CLng(txtNroFact.Text) = 0) Then
            erpError.SetError(txtNroFact, "Indique el número del comprobante")
            e.Cancel = True
        Else
            erpError.SetError(txtNroFact, Nothing)
        End If
    End Sub

    ''' <summary>Desbloquea (o vuelve a bloquear) un control pidiendo el permiso de la acción.</summary>
    Private Sub AlternarBloqueo(ctrl As Control, accion As String)
        ' Works as a toggle. An enabled control is locked again without asking anything, and a
        ' locked one is unlocked and focused only when the user has the permission named in
        ' accion.
        If ctrl.Enabled Then
            ctrl.Enabled = False
        ElseIf ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, accion, True) Then
            ctrl.Enabled = True
            ctrl.Focus()
        End If
    End Sub

    Private Sub pbxAutorizarVendedor_Click(sender As Object, e As EventArgs) Handles pbxAutorizarVendedor.Click
        ' Each padlock passes its control and the permission action that unlocks it.
        AlternarBloqueo(cbxVendedor, "INDICAR VENDEDOR FACTURA")
    End Sub

    Private Sub pbxAutorizarModFecha_Click(sender As Object, e As EventArgs) Handles pbxAutorizarModFecha.Click
        AlternarBloqueo(dtpFecha, "MODIFICAR FECHA FACTURA")
    End Sub

    Private Sub pbxAutorizarNroFactura_Click(sender As Object, e As EventArgs) Handles pbxAutorizarNroFactura.Click
        AlternarBloqueo(txtNroFact, "MODIFICAR NRO FACTURA")
    End Sub

    Private Sub pbxAutorizarModifVencimientoPresu_Click(sender As Object, e As EventArgs) Handles pbxAutorizarModifVencimientoPresu.Click
        AlternarBloqueo(dtpVencimiento, "MODIFICAR VENCIMIENTO PRESUPUESTO")
    End Sub

    Private Sub pbxAutorizarTomarUltLote_Click(sender As Object, e As EventArgs) Handles pbxAutorizarTomarUltLote.Click
        AlternarBloqueo(chkUltimoLote, "TOMAR ULTIMO LOTE")
    End Sub

    Private Sub btnAutorizarLP_Click(sender As Object, e As EventArgs) Handles btnAutorizarLP.Click
        AlternarBloqueo(cbxListaPrecios, "MODIFICAR LISTA DE PRECIOS")
    End Sub

#End Region

#Region "Líneas"

    ''' <summary>Las líneas agrupadas de la fila elegida.</summary>
    Private Function LineasDeFila(row As DataGridViewRow) As List(Of factura_linea)
        ' A grid row can stand for several grouped lines, held as a list in colLstLineas.
        ' Otherwise the row's single line is wrapped in a one-item list, so the delete, price,
        ' discount, description and move handlers can always loop.
        Dim v = row.Cells(colLstLineas.Index).Value
        If TypeOf v Is List(Of factura_linea) Then Return CType(v, List(Of factura_linea))
        Return New List(Of factura_linea) From {CType(row.Cells(colFacturaLinea.Index).Value, factura_linea)}
    End Function

    Private Sub txtCodigoProducto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCodigoProducto.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Marking the key handled stops Enter from reaching the text box, and the search runs
            ' as if its button had been clicked.
            e.Handled = True
            btnBuscarProductoStk_Click(sender, e)
        End If
    End Sub

    ''' <summary>Busca productos por código o descripción entre las existencias y agrega las líneas elegidas.</summary>
    Private Sub btnBuscarProductoStk_Click(sender As Object, e As EventArgs) Handles btnBuscarProductoStk.Click
        ' The combo's list is used when it holds an integer id; otherwise the configured default
        ' price list is used.
        Dim listaPrecioId As Integer = If(TypeOf cbxListaPrecios.SelectedValue Is Integer, CInt(cbxListaPrecios.SelectedValue), cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id)
        ' The blacklist built from the current invoice is passed to the selector, and the typed
        ' code or text is its starting search.
        Dim frm As Form = New DlgProductoExistencias(npProductoExistencia.GetBlackList(Cls.Factura), True, txtCodigoProducto.Text.Trim, True, TryCast(cbxDeposito.SelectedItem, deposito),
                                                     True, True, False, cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK, True,
                                                     1D, Nothing, False, False, Nothing, listaPrecioId, False, False, "", False)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        For Each pe As npProductoExistencia In CType(frm.Tag, List(Of npProductoExistencia))
            ' Each selected stock entry becomes a new line. Its quantity is the chosen one, or 1
            ' when that is 0 or less: a pick of 0 still adds one unit.
            Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos,
                                              .Producto = pe.Producto, .producto_id = pe.Producto.id,
                                              .descripcion = pe.Producto.descripcion, .cod_bar = pe.Producto.cod_bar,
                                              .deposito_id = pe.deposito_id, .cantidad = If(pe.cantidad > 0, pe.cantidad, 1)}
            ' A line tied to a specific stock unit is forced to quantity 1, and
            ' btnModificarCantidad refuses such lines, so it always stays at 1.
            If pe.ProductoStk IsNot Nothing AndAlso pe.ProductoStk.id > 0 Then
                fl.Producto_stk = pe.ProductoStk
                fl.producto_stk_id = pe.ProductoStk.id
                fl.cantidad = 1
            End If
            fl.vAdicListaPrecioId = listaPrecioId
            fl.precio = ObtenerPrecioRedondo(pe.Producto.ObtenerPrecioVta(pe.Producto.lstProductoCalculo, False, 0, listaPrecioId))
            ' IVA is filled only on a conciliado invoice. Otherwise the line keeps its default
            ' IVA.
            If Cls.Factura.conciliado Then fl.iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
            Cls.Factura.lst_FacturaLinea.Add(fl)
            ' The last line added becomes the current line for the actions that follow.
            Cls.FacturaLinea = fl
        Next
        txtCodigoProducto.Text = ""
        ActualizarLineas()
    End Sub

    Private Sub txtCodigoTrabajo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCodigoTrabajo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            btnTrabajo_Click(sender, e)
        End If
    End Sub

    ''' <summary>Agrega un trabajo (servicio de mano de obra) por su código o descripción, con su precio.</summary>
    Private Sub btnTrabajo_Click(sender As Object, e As EventArgs) Handles btnTrabajo.Click, btnTrabajo2.Click
        ' Only TRABAJO services are offered, and btnTrabajo2 shares this handler. The code box is
        ' cleared whether or not a line was added.
        AgregarServicio(ClsEnumerados.Instancia.lstServicio.FindAll(Function(s) s.tipo = "TRABAJO"), txtCodigoTrabajo.Text.Trim, "Trabajo")
        txtCodigoTrabajo.Text = ""
    End Sub

    ''' <summary>Agrega un concepto (servicio) con su importe.</summary>
    Private Sub btnConcepto_Click(sender As Object, e As EventArgs) Handles btnConcepto.Click
        ' Every service whose type is not TRABAJO is offered as a concept, with no text filter, so
        ' the full list is shown.
        AgregarServicio(ClsEnumerados.Instancia.lstServicio.FindAll(Function(s) s.tipo <> "TRABAJO"), "", "Concepto")
    End Sub

    Private Sub AgregarServicio(lstServ As List(Of servicio), texto As String, titulo As String)
        ' Matches on a description substring or the exact id as text. String.Contains compares
        ' case-sensitively. For example "12" matches id 12 and any description that contains "12".
        If texto <> "" Then lstServ = lstServ.FindAll(Function(s) s.descripcion.Contains(texto) OrElse CStr(s.id) = texto)
        If lstServ.Count = 0 Then
            MessageBox.Show("No se encontraron servicios para """ & texto & """.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' A single match is used at once. With more than one, the user picks from a chooser, and
        ' cancelling it adds nothing.
        Dim serv As servicio = lstServ.First
        If lstServ.Count > 1 Then
            Dim frm As New FrmIngresar("Indique el " & titulo.ToLower & ":", titulo, lstServ, "id", "descripcion")
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub
            serv = frm.Tag
        End If
        ' The amount prompt starts at the service's own amount. Cancelling adds no line, and a
        ' line that is added always has quantity 1 with the entered price.
        Dim frmImporte As New FrmIngresar("Importe de: " & serv.descripcion, "Importe", serv.importe, "D"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frmImporte, ClsVariablesSesion.Instancia)
        If frmImporte.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                          .Servicio = serv, .servicio_id = serv.id, .descripcion = serv.descripcion,
                                          .precio = CDec(frmImporte.Tag), .iva = If(Cls.Factura.conciliado, serv.iva, 0)}
        Cls.Factura.lst_FacturaLinea.Add(fl)
        Cls.FacturaLinea = fl
        ActualizarLineas()
    End Sub

    ''' <summary>Agrega la garantía (servicio de garantía) del producto de la línea elegida.</summary>
    Private Sub btnAgregarGarantia_Click(sender As Object, e As EventArgs) Handles btnAgregarGarantia.Click
        ' Needs a current product line. It is kept in prodLinea because AgregarServicio makes the
        ' new guarantee line the current one.
        If Cls.FacturaLinea Is Nothing OrElse Cls.FacturaLinea.producto_id = 0 Then Exit Sub
        Dim prodLinea = Cls.FacturaLinea
        Dim lstGar = ClsEnumerados.Instancia.lstServicio.FindAll(Function(s) s.tipo = "GARANTIA")
        If lstGar.Count = 0 Then
            MessageBox.Show("No hay servicios de garantía cargados.", "Garantía", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The line count before and after shows whether the user actually added the guarantee.
        ' Only then is the new last line linked to the product it covers.
        Dim cant = Cls.Factura.lst_FacturaLinea.Count
        AgregarServicio(lstGar, "", "Garantía")
        If Cls.Factura.lst_FacturaLinea.Count > cant Then Cls.Factura.lst_FacturaLinea.Last.vAdicGarantiaProductoID = prodLinea.producto_id
    End Sub

    ''' <summary>Un contrato del cliente se factura con su cuota.</summary>
    Private Sub btnContrato_Click(sender As Object, e As EventArgs) Handles btnContrato.Click
        ' Contracts are read by cliente_id using the invoice's entidad_id, so with no client
        ' chosen the search uses id 0.
        Dim lst = TablaDB.ClsEntidadAbstract.FillListBy(Of contrato)(ClsVariablesSesion.Instancia.getConn, "cliente_id", Cls.Factura.entidad_id)
        If lst.Count = 0 Then
            MessageBox.Show("El cliente no tiene contratos.", "Contratos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim frm As New FrmIngresar("Indique el contrato:", "Contrato", lst, "id", "numero")
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        Cls.Contrato = frm.Tag
        ' The chosen contract is loaded with the current conciliado flag, no guarantee, the
        ' instalment included and one instalment to add.
        Cls.CargarFacturaFromContrato(Cls.Factura.conciliado, False, True, 1)
        ActualizarLineas()
    End Sub

    ''' <summary>Las líneas pendientes de facturar de un remito del cliente.</summary>
    Private Sub btnRemito_Click(sender As Object, e As EventArgs) Handles btnRemito.Click
        ' Only delivery notes that are not cancelled and have at least one line with something
        ' still pending are offered. Each candidate's lines are queried to test this, and the
        ' chosen note's lines are queried again below.
        Dim lst = TablaDB.ClsEntidadAbstract.FillListBy(Of remito)(ClsVariablesSesion.Instancia.getConn, "entidad_id", Cls.Factura.entidad_id).
            FindAll(Function(r) r.anulado = 0 AndAlso remito_linea.FillListByRemito(r.id, ClsVariablesSesion.Instancia.getConn).Exists(Function(x) x.v_CantidadPendienteFacturaLinea > 0))
        If lst.Count = 0 Then
            MessageBox.Show("El cliente no tiene remitos pendientes de facturar.", "Remitos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim frm As New FrmIngresar("Indique el remito:", "Remito", lst, "id", "id")
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        ' Only pending lines are copied, with quantity equal to the pending amount and the note
        ' line's price. For example, a line with 6 pending becomes an invoice line of 6.
        For Each rl In remito_linea.FillListByRemito(CType(frm.Tag, remito).id, ClsVariablesSesion.Instancia.getConn).Where(Function(x) x.v_CantidadPendienteFacturaLinea > 0)
            Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .Producto = rl.Producto, .producto_id = rl.producto_id,
                                              .descripcion = rl.Producto.descripcion, .cod_bar = rl.Producto.cod_bar, .deposito_id = rl.deposito_id,
                                              .cantidad = rl.v_CantidadPendienteFacturaLinea, .precio = rl.precio}
            ' vRemitoLineaIdAdic keeps the link from the invoice line back to the delivery-note
            ' line it came from.
            fl.vRemitoLineaIdAdic = rl.id
            Cls.Factura.lst_FacturaLinea.Add(fl)
        Next
        ActualizarLineas()
    End Sub

    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click
        ' The default button is No, so Enter does not remove lines.
        If dgvLineas.SelectedRows.Count = 0 Then Exit Sub
        If MessageBox.Show("¿Quita las líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        For Each row As DataGridViewRow In dgvLineas.SelectedRows
            For Each fl In LineasDeFila(row)
                ' Lines not yet saved (id 0) are simply dropped from the list. Saved lines are
                ' kept and marked "D", so persistence can delete them.
                If fl.id = 0 Then Cls.Factura.lst_FacturaLinea.Remove(fl) Else fl.EstadoFila = "D"
            Next
        Next
        ' Clearing the current line stops single-line actions from pointing at a removed line.
        ' Promotions are spread again because the lines they cover have changed.
        Cls.FacturaLinea = Nothing
        Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
        ActualizarLineas()
    End Sub

    Private Sub btnModificarCantidad_Click(sender As Object, e As EventArgs) Handles btnModificarCantidad.Click
        ' Lines tied to a stock unit stay at quantity 1.
        If Cls.FacturaLinea Is Nothing OrElse Cls.FacturaLinea.producto_stk_id > 0 Then Exit Sub
        Dim frm As New FrmIngresar("Indique la cantidad:", "Cantidad", Cls.FacturaLinea.cantidad, "D"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        ' Only a positive quantity is accepted, and 0 is ignored. Afterwards promotions are spread
        ' again and every open utilities window is told about the changed line.
        If frm.ShowDialog = DialogResult.OK AndAlso CDec(frm.Tag) > 0 Then
            Cls.FacturaLinea.cantidad = CDec(frm.Tag)
            Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
            ActualizarLineas()
            For Each frmU In lstFrmUPresupuesto
                frmU.ActualizarDatos(Cls.FacturaLinea)
            Next
        End If
    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        If dgvLineas.CurrentRow Is Nothing OrElse Cls.FacturaLinea Is Nothing Then Exit Sub
        Dim frm As New FrmIngresar("Indique el precio unitario:", "Precio", Cls.FacturaLinea.precio, "D"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            ' The new price goes to every line of the grouped row, rounded by
            ' ObtenerPrecioRedondo, and AdecuarImporteLinea then adjusts each line.
            For Each fl In LineasDeFila(dgvLineas.CurrentRow)
                fl.precio = ObtenerPrecioRedondo(CDec(frm.Tag))
                Cls.AdecuarImporteLinea(fl)
            Next
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>Bonifica el precio de la línea: el precio queda y la diferencia va como bonificación.</summary>
    Private Sub btnBonificarPrecio_Click(sender As Object, e As EventArgs) Handles btnBonificarPrecio.Click
        If dgvLineas.CurrentRow Is Nothing OrElse Cls.FacturaLinea Is Nothing Then Exit Sub
        ' The prompt opens on the current final unit price, which is the price minus the unit
        ' discount, and the line price is passed as the fourth argument.
        Dim frm As New FrmIngresar("Indique el precio final unitario:", "Precio", Cls.FacturaLinea.precio - Cls.FacturaLinea.vBonificacionUnitaria, "D"c, Cls.FacturaLinea.precio, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            For Each fl In LineasDeFila(dgvLineas.CurrentRow)
                ' The list price stays and the difference becomes the line discount. Example:
                ' price 100, final 85 and quantity 3 give a discount of 45.
                fl.bonificacion = Math.Round((fl.precio - CDec(frm.Tag)) * fl.cantidad, 2)
            Next
            ActualizarLineas()
        End If
    End Sub

    Private Sub btnModificarDescuento_Click(sender As Object, e As EventArgs) Handles btnModificarDescuento.Click
        ' Works only on promotion lines. Math.Abs stores a negative entry as a positive discount
        ' before it is spread over the lines.
        If Cls.FacturaLinea Is Nothing OrElse Not Cls.FacturaLinea.vEsLineaPromocion Then Exit Sub
        Dim frm As New FrmIngresar("Indique el importe del descuento:", "Descuento", Cls.FacturaLinea.bonificacion, "D"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            Cls.FacturaLinea.bonificacion = Math.Abs(CDec(frm.Tag))
            Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
            ActualizarLineas()
        End If
    End Sub

    Private Sub btnAgregarDesc_Click(sender As Object, e As EventArgs) Handles btnAgregarDesc.Click
        If dgvLineas.CurrentRow Is Nothing OrElse Cls.FacturaLinea Is Nothing Then Exit Sub
        ' AndAlso asks for the permission only when the product's description is not editable by
        ' its category. A permitted category edits with no prompt.
        If Not ClsPresupuesto.ProductoDescripcionModificable(Cls.FacturaLinea.vProducto) AndAlso
            Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION DE LINEA", True) Then Exit Sub
        Dim frm As New FrmIngresar("Ingrese la nueva descripción:", "Descripción", Cls.FacturaLinea.descripcion, "S"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            For Each fl In LineasDeFila(dgvLineas.CurrentRow)
                fl.descripcion = CStr(frm.Tag)
            Next
            ActualizarLineas()
        End If
    End Sub

    Private Sub btnModificarCodBarraServicio_Click(sender As Object, e As EventArgs) Handles btnModificarCodBarraServicio.Click
        ' Only service lines can have their code changed.
        If Cls.FacturaLinea Is Nothing OrElse Cls.FacturaLinea.servicio_id = 0 Then Exit Sub
        Dim frm As New FrmIngresar("Indique el código del servicio:", "Código", Cls.FacturaLinea.cod_bar, "S"c, 0, False, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            Cls.FacturaLinea.cod_bar = CStr(frm.Tag)
            ActualizarLineas()
        End If
    End Sub

    Private Sub btnDescuento_Click(sender As Object, e As EventArgs) Handles btnDescuento.Click
        AgregarPromocionLinea(True)
    End Sub

    Private Sub btnRecargo_Click(sender As Object, e As EventArgs) Handles btnRecargo.Click
        AgregarPromocionLinea(False)
    End Sub

    ''' <summary>Descuento o recargo sobre las unidades de la línea elegida; si la línea ya lo tiene, lo quita.</summary>
    Private Sub AgregarPromocionLinea(descuento As Boolean)
        If dgvLineas.CurrentRow Is Nothing OrElse Cls.FacturaLinea Is Nothing Then Exit Sub
        Dim lineas = LineasDeFila(dgvLineas.CurrentRow)
        ' Works as a toggle. When the current line already has a promotion, every line of the row
        ' loses its discount or surcharge instead of getting a new one.
        If Cls.FacturaLinea.promocion_linea_id > 0 Then
            For Each fl In lineas
                fl.bonificacion = 0
                fl.promocion_linea_id = 0
                fl.Promocion_linea = Nothing
            Next
        Else
            Dim frm As Form = ClsPermisos.loadForm(New DlgPromocion("FACTURA CLIENTE", Cls.FacturaLinea.vBonificacionUnitaria, Cls.FacturaLinea.precio, Cls.FacturaLinea.Promocion_linea,
                                                                    descuento, Not descuento, Cls.FacturaLinea.Producto, Cls.FacturaLinea.Servicio, Cls.Factura.Entidad, Nothing, True, Nothing, Nothing, False), False)
            frm.MdiParent = Nothing
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim pl As promocion_linea = frm.Tag
            ' The user chooses how many of the row's grouped lines get the promotion, and only
            ' that many lines, counting from the first, are changed.
            Dim cant As Integer = ClsFacturaVta.getCantidad(lineas, "Indicar Promoción", "Indique a cuántas unidades de la línea desea indicar " & If(descuento, "el descuento", "el recargo"))
            For i As Integer = 1 To cant
                With lineas(i - 1)
                    .Promocion_linea = pl
                    .promocion_linea_id = pl.id
                    ' Percentage example: 10 percent on a price of 200 and quantity 1 gives 20
                    ' off. Fixed example: 15 times quantity 2 gives 30. A surcharge stores the
                    ' same amount negated, such as -20.
                    .bonificacion = If(pl.tipo.ToUpper = "PORCENTAJE", Math.Round(pl.descuento * .precio * .cantidad / 100, 2), pl.descuento * .cantidad) * If(descuento, 1, -1)
                End With
            Next
        End If
        ActualizarLineas()
    End Sub

    ''' <summary>Promoción general del comprobante: una línea de descuento que se reparte entre las líneas.</summary>
    Private Sub btnPromocion_Click(sender As Object, e As EventArgs) Handles btnPromocion.Click
        ' Only one general promotion may be active. Deleted promotion lines do not count.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion) Then
            MessageBox.Show("El comprobante ya tiene una promoción general.", "Atención")
            Exit Sub
        End If
        Dim frm As Form = ClsPermisos.loadForm(New DlgPromocion("FACTURA CLIENTE", 0, Cls.Factura.v_TotalFactura, Nothing, True, True, Nothing, Nothing, Cls.Factura.Entidad, Nothing, True, Nothing, Nothing, False), False)
        frm.MdiParent = Nothing
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim pl As promocion_linea = frm.Tag
        ' A percentage is taken from the invoice total: 5 percent of 2000 gives 100. Any other
        ' type uses the promotion's amount as it is.
        Dim importe As Decimal = If(pl.tipo.ToUpper = "PORCENTAJE", Math.Round(pl.descuento * Cls.Factura.v_TotalFactura / 100, 2), pl.descuento)
        ' The promotion is stored as a single line with quantity 1 and the amount as its discount,
        ' then DistribuirPromocionEnLineas spreads it over the other lines.
        Cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                                                .Promocion_linea = pl, .promocion_linea_id = pl.id,
                                                                .descripcion = pl.descripcion, .bonificacion = importe,
                                                                .iva = If(Cls.Factura.conciliado, cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO, 0), .vTipoIvaAdic = "G"})
        Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
        ActualizarLineas()
    End Sub

    ''' <summary>Sube o baja la fila elegida en el orden de las líneas.</summary>
    Private Sub btnArriba_Click(sender As Object, e As EventArgs) Handles btnArriba.Click
        MoverLinea(-1)
    End Sub

    Private Sub btnAbajo_Click(sender As Object, e As EventArgs) Handles btnAbajo.Click
        MoverLinea(1)
    End Sub

    ''' <summary>
    ''' Grid rows can group several list entries, so moving a row relocates its whole group of list
    ''' entries rather than one grid index.
    ''' </summary>
    Private Sub MoverLinea(paso As Integer)
        If dgvLineas.CurrentRow Is Nothing Then Exit Sub
        Dim fila As Integer = dgvLineas.CurrentRow.Index
        Dim destino As Integer = fila + paso
        If destino < 0 OrElse destino >= dgvLineas.RowCount Then Exit Sub
        Dim lst = Cls.Factura.lst_FacturaLinea
        Dim mover = LineasDeFila(dgvLineas.CurrentRow)
        Dim otras = LineasDeFila(dgvLineas.Rows(destino))
        ' The position is computed before removal. Example with [A,B,C], each in its own row:
        ' moving A down gives 1+1-1=1, removal leaves [B,C] and insertion gives [B,A,C]. Moving C
        ' up gives index 1 and [A,C,B].
        Dim pos As Integer = If(paso < 0, lst.IndexOf(otras.First), lst.IndexOf(otras.Last) + 1 - mover.Count)
        mover.ForEach(Sub(fl) lst.Remove(fl))
        ' The clamp keeps the insert position inside the list after the moved lines are taken out.
        lst.InsertRange(Math.Max(0, Math.Min(pos, lst.Count)), mover)
        ActualizarLineas()
        ' After the rebuild, the moved row is selected again at its new position.
        If destino < dgvLineas.RowCount Then dgvLineas.CurrentCell = dgvLineas.Rows(destino).Cells(descripcion.Index)
    End Sub

    Private Sub btnVerAgrupacion_Click(sender As Object, e As EventArgs) Handles btnVerAgrupacion.Click
        If dgvLineas.CurrentRow Is Nothing Then Exit Sub
        Dim lineas = LineasDeFila(dgvLineas.CurrentRow)
        ' Lists each grouped line's code, description and quantity, one line of text per grouped
        ' line.
        MessageBox.Show(String.Join(vbNewLine, lineas.Select(Function(fl) fl.cod_bar & "  " & fl.descripcion & "  x " & fl.cantidad.ToString("N2"))),
                        "Líneas agrupadas", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>Copia las propiedades (bultos, medidas) del producto a la descripción de las líneas.</summary>
    Private Sub btnCopiarPropProductos_Click(sender As Object, e As EventArgs) Handles btnCopiarPropProductos.Click
        If dgvLineas.CurrentRow Is Nothing OrElse Cls.FacturaLinea Is Nothing OrElse Cls.FacturaLinea.producto_id = 0 Then Exit Sub
        For Each fl In LineasDeFila(dgvLineas.CurrentRow)
            ' The product's details are appended only when there are some and the description does
            ' not already contain them, so pressing twice does not duplicate them.
            If fl.Producto.detalles <> "" AndAlso Not fl.descripcion.Contains(fl.Producto.detalles) Then fl.descripcion &= " " & fl.Producto.detalles
        Next
        ActualizarLineas()
    End Sub

    Private Sub btnVerUtilidades_Click(sender As Object, e As EventArgs) Handles btnVerUtilidades.Click
        ' The window is not modal and is tracked in lstFrmUPresupuesto, so quantity changes can
        ' update it and closing this form closes it. It removes itself from the list when it
        ' closes.
        Dim frm As New FrmUtilidadesPresupuesto(Cls.Factura.lst_FacturaLinea)
        AddHandler frm.FormClosed, Sub() lstFrmUPresupuesto.Remove(frm)
        lstFrmUPresupuesto.Add(frm)
        frm.Show(Me)
    End Sub

    Private Sub cmsLinea_Opening(sender As Object, e As CancelEventArgs) Handles cmsLinea.Opening
        ' Most line actions need exactly one selected row. Product actions also need a product or
        ' stock-unit line, and deleting works with any selection.
        Dim una As Boolean = dgvLineas.SelectedRows.Count = 1 AndAlso Cls.FacturaLinea IsNot Nothing
        Dim esProducto As Boolean = una AndAlso (Cls.FacturaLinea.producto_id > 0 OrElse Cls.FacturaLinea.producto_stk_id > 0)
        btnEliminarLinea.Enabled = dgvLineas.SelectedRows.Count > 0
        btnModificarCantidad.Enabled = una AndAlso Cls.FacturaLinea.producto_stk_id = 0 AndAlso Not Cls.FacturaLinea.vEsLineaPromocion
        btnModificarImporte.Enabled = una AndAlso (Cls.FacturaLinea.servicio_id > 0 OrElse (esProducto AndAlso ClsPresupuesto.ProductoPrecioModificable(Cls.FacturaLinea.vProducto)))
        btnBonificarPrecio.Enabled = esProducto
        btnAgregarDesc.Enabled = una
        btnDescuento.Enabled = esProducto
        btnRecargo.Enabled = esProducto
        ' The discount and surcharge captions read "Quitar" when the line already has a promotion,
        ' matching the toggle in AgregarPromocionLinea.
        btnDescuento.Text = If(una AndAlso Cls.FacturaLinea.promocion_linea_id > 0, "Quitar Descuento", "Agregar Descuento")
        btnRecargo.Text = If(una AndAlso Cls.FacturaLinea.promocion_linea_id > 0, "Quitar Recargo", "Agregar Recargo")
        btnModificarDescuento.Enabled = una AndAlso Cls.FacturaLinea.vEsLineaPromocion
        btnModificarCodBarraServicio.Enabled = una AndAlso Cls.FacturaLinea.servicio_id > 0
        btnAgregarGarantia.Enabled = esProducto
        btnVerAgrupacion.Enabled = una
        btnCopiarPropProductos.Enabled = esProducto
        btnVerUtilidades.Enabled = Cls.Factura.lst_FacturaLinea.Any
    End Sub

    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        For Each row As DataGridViewRow In dgvLineas.Rows
            ' Every row is reset to the captured default colours on each rebind.
            row.DefaultCellStyle.ForeColor = colorFore
            row.DefaultCellStyle.BackColor = colorBack
            row.DefaultCellStyle.SelectionForeColor = colorSelFore
            row.DefaultCellStyle.SelectionBackColor = colorSelBack
        Next
        Precio.Visible = mostrarPrecios
        SubTotal.Visible = mostrarPrecios
        ' The interest column is shown only when some active line has interest.
        colInteres.Visible = Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.interes <> 0)
        btnPromocion.Enabled = dgvLineas.RowCount > 0
        ' IVA type and value are checked again after each rebind, once the lines are final.
        VerificarTipoYValorIVA()
    End Sub

    Private Sub dgvLineas_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvLineas.RowsAdded
        ' Adding any line enables accept.
        btnAceptar.Enabled = True
        lblCantLineas.Text = "Líneas: " & dgvLineas.RowCount
    End Sub

    Private Sub dgvLineas_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvLineas.RowsRemoved
        ' After removals, accept stays enabled in payments-only mode even with an empty grid;
        ' otherwise it needs at least one row.
        btnAceptar.Enabled = soloPagos OrElse dgvLineas.RowCount > 0
        lblCantLineas.Text = "Líneas: " & dgvLineas.RowCount
    End Sub

    Private Sub dgvLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvLineas.SelectionChanged
        ' A current line is set only for a single selected row. Multi-selection clears it, so
        ' single-line actions exit early.
        If dgvLineas.CurrentRow IsNot Nothing AndAlso dgvLineas.SelectedRows.Count = 1 Then
            Cls.FacturaLinea = CType(dgvLineas.CurrentRow.Cells(colFacturaLinea.Index).Value, factura_linea)
        Else
            Cls.FacturaLinea = Nothing
        End If
    End Sub

#End Region

#Region "Equipo y vehículo"

    Private Sub btnModificarEquipoVehiculo_Click(sender As Object, e As EventArgs) Handles btnModificarEquipoVehiculo.Click
        ' When both the equipment and vehicle flags are on, both editors run one after the other.
        If usaEquipo Then PedirDatosEquipo(True, False, False)
        If usaVehiculo Then PedirDatosVehiculo(True, False, False, False)
    End Sub

    ''' <summary>Relevamiento del estado del equipo: una observación que se guarda con el presupuesto.</summary>
    Private Sub btnEstadoEquipo_Click(sender As Object, e As EventArgs) Handles btnEstadoEquipo.Click
        ' The state is stored on the budget under a fixed key, and the flag is set even when the
        ' prompt is cancelled.
        PedirEstado("estado_equipo", "Estado del equipo")
        cargarEstadoEquipo = True
    End Sub

    ''' <summary>Vuelta al vehículo: su estado al recibirlo, que se guarda con el presupuesto.</summary>
    Private Sub btnVueltaAuto_Click(sender As Object, e As EventArgs) Handles btnVueltaAuto.Click
        PedirEstado("vuelta_auto", "Vuelta al vehículo")
    End Sub

    Private Sub PedirEstado(clave As String, titulo As String)
        ' The prompt starts from the value already stored under the key, and only OK writes it
        ' back.
        Dim frm As New FrmIngresar(titulo & ":", titulo, Cls.Presupuesto.getAdicional(clave), "S"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then Cls.Presupuesto.setAdicional(clave, CStr(frm.Tag))
    End Sub

    Private Sub btnImagenesEquipoVehiculo_Click(sender As Object, e As EventArgs) Handles btnImagenesEquipoVehiculo.Click
        ' Taken out of the MDI parent so it can be shown modally.
        frmImg.MdiParent = Nothing
        frmImg.ShowDialog(Me)
    End Sub

    Private Sub txtEquipoVehiculo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtEquipoVehiculo.KeyDown
        ' F2 opens the edit dialogs as if their button had been pressed.
        If e.KeyCode = Keys.F2 Then
            e.Handled = True
            btnModificarEquipoVehiculo_Click(sender, e)
        End If
    End Sub

    Private Sub txtEquipoVehiculo_KeyUp(sender As Object, e As KeyEventArgs) Handles txtEquipoVehiculo.KeyUp
        ' Enter is handled on KeyUp and runs the lookup variant, with the second flag set.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            If usaEquipo Then PedirDatosEquipo(False, True, False)
            If usaVehiculo Then PedirDatosVehiculo(False, True, False, False)
        End If
    End Sub

#End Region

#Region "Pagos"

    Private Sub ConfigurarFrmPago(frm As FrmPago)
        ' For a pre-invoice the conciliado mode comes from its payments. Any payment whose form is
        ' conciliated ("SI") wins, else any "NO", else no mode is set. An invoice uses its own
        ' flag.
        If Cls.Factura.v_isPreFactura Then
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                frm.Conciliado = True
            ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                frm.Conciliado = False
            Else
                frm.Conciliado = Nothing
            End If
        Else
            frm.Conciliado = Cls.Factura.conciliado
        End If
        ' A "VENTA" invoice is shown to the payment form as "FACTURA". Any other type, such as a
        ' credit note, is passed as it is.
        frm.ComprobanteFormaPago = If(Cls.Factura.tipo_factura = "VENTA", "FACTURA", Cls.Factura.tipo_factura)
    End Sub

    Private Sub btnAgregarPago_Click(sender As Object, e As EventArgs) Handles btnAgregarPago.Click, btnAgregarPago2.Click
        ' An invoice made from a pre-invoice needs the permission before its payments can change.
        ' A pre-invoice itself does not.
        If Cls.Factura.prefactura_id > 0 AndAlso Not Cls.Factura.v_isPreFactura AndAlso
            Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PAGO DE PREFACTURA", True) Then Exit Sub
        ' The suggested amount is CalcularDiferencia. loadForm returns a Form, so the type check
        ' guards the payment-specific setup.
        Dim frmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Cls.Factura.v_isPreFactura, CalcularDiferencia, Cls.Factura.lst_Pago, dtpFecha.Value, True, Cls.Factura.Cliente, 1), False)
        If TypeOf frmF Is FrmPago Then ConfigurarFrmPago(CType(frmF, FrmPago))
        frmF.MdiParent = Nothing
        If frmF.ShowDialog = DialogResult.OK Then
            Dim vPago As pago = frmF.Tag
            vPago.Factura = Cls.Factura
            Cls.Pago = vPago
            ' The new payment is linked to the invoice and adjusted before it is added, then the
            ' grid and totals are refreshed.
            Cls.AdecuarImportePago()
            Cls.Factura.lst_Pago.Add(vPago)
            bgsPagos.ResetBindings(False)
            CalcularTotales()
        End If
    End Sub

    Private Sub btnModificarPago_Click(sender As Object, e As EventArgs) Handles btnModificarPago.Click
        If dgvPago.CurrentRow Is Nothing OrElse Cls.Pago Is Nothing Then Exit Sub
        ' The payment is edited in place, so no add is needed. It is adjusted again and the totals
        ' are recalculated.
        Dim frmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Cls.Pago, Cls.Factura.v_isPreFactura, Cls.Pago.importe, Cls.Factura.lst_Pago,
                                                            False, False, dtpFecha.Value, True, Cls.Factura.Cliente), False)
        If TypeOf frmF Is FrmPago Then ConfigurarFrmPago(CType(frmF, FrmPago))
        frmF.MdiParent = Nothing
        If frmF.ShowDialog = DialogResult.OK Then
            Cls.AdecuarImportePago()
            bgsPagos.ResetBindings(False)
            CalcularTotales()
        End If
    End Sub

    Private Sub btnEliminarPago_Click(sender As Object, e As EventArgs) Handles btnEliminarPago.Click
        If dgvPago.CurrentRow Is Nothing OrElse Cls.Pago Is Nothing Then Exit Sub
        If Cls.Factura.prefactura_id > 0 AndAlso Not Cls.Factura.v_isPreFactura AndAlso
            Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PAGO DE PREFACTURA", True) Then Exit Sub
        ' When a conciliado invoice drops a payment that comes from another, non-conciliado
        ' document, that document is also removed from lstNCAnticipos, so it does not remain
        ' listed as applied.
        If Cls.Factura.conciliado AndAlso Cls.Pago.Factura IsNot Nothing AndAlso Cls.Pago.Factura.id <> Cls.Factura.id AndAlso Not Cls.Pago.Factura.conciliado Then
            Cls.lstNCAnticipos.RemoveAll(Function(x) x.id = Cls.Pago.Factura.id)
        End If
        ' A payment not yet saved is dropped from the list. A saved one is marked "D" for
        ' deletion.
        If Cls.Pago.id = 0 Then Cls.Factura.lst_Pago.Remove(Cls.Pago) Else Cls.Pago.EstadoFila = "D"
        bgsPagos.ResetBindings(False)
        CalcularTotales()
    End Sub

    ''' <summary>Cuando los pagos pasan el total, el excedente se devuelve como vuelto en efectivo.</summary>
    Private Sub btnVuelto_Click(sender As Object, e As EventArgs) Handles btnVuelto.Click
        Dim dif = CalcularDiferencia()
        ' Runs only when CalcularDiferencia is negative, the same case the payments validator
        ' reports as payments exceeding the total.
        If dif >= 0 Then Exit Sub
        If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "AREGAR VUELTO", True) Then Exit Sub
        Dim frmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, dif, True), False)
        frmF.MdiParent = Nothing
        If frmF.ShowDialog = DialogResult.OK Then
            Dim vPago As pago = frmF.Tag
            vPago.Factura = Cls.Factura
            ' El vuelto se guarda negativo, así baja el total pagado.
            vPago.importe = -Math.Abs(vPago.importe)
            Cls.Factura.lst_Pago.Add(vPago)
            bgsPagos.ResetBindings(False)
            CalcularTotales()
        End If
    End Sub

    ''' <summary>Anula el cupón de tarjeta del pago elegido con un pago negativo por el mismo importe.</summary>
    Private Sub btnAnularCupon_Click(sender As Object, e As EventArgs) Handles btnAnularCupon.Click
        ' A coupon of 0 means the payment has no card coupon to cancel.
        If Cls.Pago Is Nothing OrElse Cls.Pago.PagoTarjeta.cupon = 0 Then Exit Sub
        If MessageBox.Show("¿Anula el cupón " & Cls.Pago.PagoTarjeta.cupon & "?", "Anular cupón", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        ' The reversal copies the form, coupon and batch, with the amount negated: 500 becomes
        ' -500, so the two net to zero. The original payment stays.
        Dim anula As New pago With {.EstadoFila = "N", .Factura = Cls.Factura, .Forma_pago = Cls.Pago.Forma_pago, .forma_pago_id = Cls.Pago.forma_pago_id, .importe = -Cls.Pago.importe}
        With anula.PagoTarjeta
            .cupon = Cls.Pago.PagoTarjeta.cupon
            .Lote_ = Cls.Pago.PagoTarjeta.Lote_
            .Pago = anula
            .EstadoFila = "N"
        End With
        Cls.Factura.lst_Pago.Add(anula)
        bgsPagos.ResetBindings(False)
        CalcularTotales()
    End Sub

    ''' <summary>Pago con cheques de terceros.</summary>
    Private Sub btnCheques_Click(sender As Object, e As EventArgs) Handles btnCheques.Click
        ' Takes the first payment form whose type contains CHEQUE TERCERO. If there is none,
        ' nothing happens.
        Dim fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper.Contains("CHEQUE TERCERO"))
        If fp Is Nothing Then Exit Sub
        ' The suggested amount is the remaining difference, never below 0, and the payment is
        ' added only when the form returns OK.
        Dim nuevo As New pago With {.EstadoFila = "N", .Factura = Cls.Factura, .Forma_pago = fp, .forma_pago_id = fp.id, .importe = Math.Max(CalcularDiferencia, 0)}
        Dim frmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, nuevo, Cls.Factura.v_isPreFactura, nuevo.importe, Cls.Factura.lst_Pago,
                                                            False, False, dtpFecha.Value, True, Cls.Factura.Cliente), False)
        If TypeOf frmF Is FrmPago Then ConfigurarFrmPago(CType(frmF, FrmPago))
        frmF.MdiParent = Nothing
        If frmF.ShowDialog = DialogResult.OK Then
            Cls.Factura.lst_Pago.Add(nuevo)
            bgsPagos.ResetBindings(False)
            CalcularTotales()
        End If
    End Sub

    ''' <summary>Señas y anticipos del cliente que se descuentan de esta venta.</summary>
    Private Sub btnAgregarAnticipo_Click(sender As Object, e As EventArgs) Handles btnAgregarAnticipo.Click
        ' Deposit lines already on the invoice (the deposit service with a negative price) are
        ' passed, so the dialog knows what has been applied. iva is Nothing on a conciliado
        ' invoice and False otherwise.
        Dim lstAnticipos As List(Of factura_linea) = Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.servicio_id = Cls.ServicioSenia.id AndAlso x.precio < 0)
        Dim iva As Boolean? = If(Cls.Factura.conciliado, CType(Nothing, Boolean?), False)
        Dim frm As New DlgAnticiposCliente(Cls.Factura.Cliente, iva, lstAnticipos)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        For Each linea In CType(frm.Tag, List(Of factura_linea))
            ' A deposit from a document whose conciliado flag differs is added as a payment
            ' through NotaCreditoDeAnticipo, unless this is a pre-invoice. Otherwise it becomes a
            ' negative line: 300 becomes -300.
            If linea.Factura.conciliado <> Cls.Factura.conciliado AndAlso Not Cls.Factura.v_isPreFactura Then Cls.Factura.lst_Pago.Add(Cls.NotaCreditoDeAnticipo(linea)) : Continue For
            Cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                                                    .Servicio = Cls.ServicioSenia, .servicio_id = Cls.ServicioSenia.id,
                                                                    .descripcion = linea.descripcion, .precio = -Math.Abs(linea.precio), .iva = If(Cls.Factura.conciliado, linea.iva, 0)})
        Next
        bgsPagos.ResetBindings(False)
        ActualizarLineas()
    End Sub

    Private Sub cmsPagos_Opening(sender As Object, e As CancelEventArgs) Handles cmsPagos.Opening
        Dim hayPago As Boolean = dgvPago.CurrentRow IsNot Nothing AndAlso Cls.Pago IsNot Nothing
        btnAgregarPago.Enabled = True
        ' Changing a current-account payment on a credit note is not offered.
        btnModificarPago.Enabled = hayPago AndAlso Not (Cls.Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Cls.Pago.Forma_pago.tipo = "CTA CTE")
        btnEliminarPago.Enabled = hayPago
        btnVuelto.Enabled = CalcularDiferencia() < 0
        ' Coupon cancellation appears only for positive card payments, so the negative reversal
        ' rows never offer it.
        btnAnularCupon.Visible = hayPago AndAlso Cls.Pago.PagoTarjeta.cupon <> 0 AndAlso Cls.Pago.importe > 0
        ' Cheques are allowed when no OPERA CON characteristic exists at all, or when CHEQUE
        ' TERCERO is one of them.
        btnCheques.Enabled = Not existeCarOperaCon OrElse existeCarOperaConCheque
        ' Deposits apply only to sales with a client.
        btnAgregarAnticipo.Enabled = Cls.Factura.tipo_factura = "VENTA" AndAlso Cls.Factura.entidad_id > 0
    End Sub

    Private Sub dgvPago_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvPago.RowsAdded
        ' Any change in the payment rows recalculates the totals.
        CalcularTotales()
    End Sub

    Private Sub dgvPago_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvPago.RowsRemoved
        CalcularTotales()
    End Sub

    Private Sub dgvPago_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPago.SelectionChanged
        ' The current payment is read from the binding source position. An empty source clears it.
        If dgvPago.CurrentRow IsNot Nothing AndAlso bgsPagos.Position >= 0 AndAlso bgsPagos.Count > 0 Then
            Cls.Pago = CType(bgsPagos(bgsPagos.Position), pago)
        Else
            Cls.Pago = Nothing
        End If
    End Sub

    Private Sub dgvPago_Validating(sender As Object, e As CancelEventArgs) Handles dgvPago.Validating
        ' While saving anything but a budget, payments above the total block until change is
        ' given.
        If intentaGuardar AndAlso tipoComprobanteSeleccionado <> "PRESUPUESTO" AndAlso CalcularDiferencia() < 0 Then
            erpFormasPago.SetError(dgvPago, "Los pagos superan el total; indique el vuelto.")
            e.Cancel = True
        Else
            erpFormasPago.SetError(dgvPago, Nothing)
        End If
    End Sub

#End Region

#Region "Totales"

    ''' <summary>El texto de los totales se achica hasta entrar en el ancho de su etiqueta.</summary>
    Private Sub AjustarFuente(lbl As Label, ByRef ajustando As Boolean)
        ' The ajustando flag is passed by reference and kept per label, because setting Font
        ' raises Resize, which calls this method again while the size is still being fitted.
        If ajustando OrElse lbl.Width <= 0 OrElse lbl.Text = "" Then Exit Sub
        ajustando = True
        Try
            Dim tam As Single = 14
            Using g = lbl.CreateGraphics
                ' Starts at 14 points and steps down by 0.5 while the text is too wide, stopping
                ' at 7. Text that fits at 12.5 tries 14, 13.5, 13 and then settles on 12.5.
                Do While tam > 7 AndAlso g.MeasureString(lbl.Text, New Font(lbl.Font.FontFamily, tam, lbl.Font.Style)).Width > lbl.Width
                    tam -= 0.5F
                Loop
            End Using
            ' The font is replaced only when the size changed, which avoids a needless Resize.
            If lbl.Font.Size <> tam Then lbl.Font = New Font(lbl.Font.FontFamily, tam, lbl.Font.Style)
        Finally
            ajustando = False
        End Try
    End Sub

    Private Sub lblDiferencia_TextChanged(sender As Object, e As EventArgs) Handles lblDiferencia.TextChanged, lblDiferencia.Resize
        AjustarFuente(lblDiferencia, ajustandoFuenteDif)
        ' Green only when total and payments match exactly; any difference shows red.
        lblDiferencia.ForeColor = If(Total - TotalPago = 0, Color.DarkGreen, Color.DarkRed)
    End Sub

    Private Sub lblPromocion_TextChanged(sender As Object, e As EventArgs) Handles lblPromocion.TextChanged, lblPromocion.Resize
        AjustarFuente(lblPromocion, ajustandoFuentePromo)
    End Sub

    Private Sub lblFinanciacion_TextChanged(sender As Object, e As EventArgs) Handles lblFinanciacion.TextChanged, lblFinanciacion.Resize
        AjustarFuente(lblFinanciacion, ajustandoFuenteFin)
    End Sub

    Private Sub lblTotalFactura_TextChanged(sender As Object, e As EventArgs) Handles lblTotalFactura.TextChanged, lblTotalFactura.Resize
        AjustarFuente(lblTotalFactura, ajustandoFuenteFact)
    End Sub

#End Region

End Class
