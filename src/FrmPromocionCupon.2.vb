' Maintains coupon promotions: search and pick a promotion, edit its description and dates, and
' manage its coupon codes, each of which can be assigned to several clients. Every coupon code is
' stored as one promocion_linea per client, or as one line with no client, and the grids show one
' row per code built by grouping those lines. All shared state lives in Cls (current promotion,
' selected line, current client, working client list) plus the editando flag, and edits stay in
' memory until Guardar or Baja persists them inside a transaction and then sends every code to the
' web sales system. Option Compare Text makes the plain = and <> string comparisons below
' case-insensitive, including coupon-code matching.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modEstilos
Imports modWebServices

Public Class FrmPromocionCupon
    ''' <summary>
    ''' Holds the current promotion, the selected coupon line, the current client and the working
    ''' client list of the coupon being edited; every handler reads and writes through it, so
    ''' changing the selection changes what later actions act on.
    ''' </summary>
    Private Cls As New ClsPromocion

    ''' <summary>
    ''' Accounting account read at load; stays Nothing when the parameter is not numeric or matches
    ''' no account, which blocks creating promotions and leaves cuenta_id unset on save.
    ''' </summary>
    Private ctaDesc As cuenta
    ''' <summary>
    ''' Start as plain red and blue and may be replaced by theme colours in AdecuarEstilos;
    ''' MensajeLinea and the legends use them.
    ''' </summary>
    Private colAzul, colRojo As Color
    Private tipoNuevo As String
    Private refrescar As Boolean = False
    ''' <summary>
    ''' True from btnLinModificar until btnLineaCancelar resets it; changes the editor caption, how
    ''' AgregarPromocionCupon writes lines and how LineaValida treats duplicate codes.
    ''' </summary>
    Private editando As Boolean = False

    ''' <summary>
    ''' Order matters: controls and combos must exist before the search runs, and the search selects
    ''' a row whose SelectionChanged loads the header through CargarPromocion.
    ''' </summary>
    Private Sub FrmPromocionProducto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarEstilos()
        CargarControles()

        Dim isb As String = parametro.GetValor("CUENTA PROMOCIONES VENTAS", "", "Cuenta contable para las promociones creadas de manera simple.", ClsEnumerados.Acceso.CONSULTA, "VENTAS")
        ' The lookup runs only for a numeric parameter value, so an empty or text value leaves
        ' ctaDesc as Nothing.
        If IsNumeric(isb) Then ctaDesc = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = isb)

        MostrarSeccionUnaLinea(False)
        HabilitarEdicion(False)
        btnBuscar_Click(Nothing, Nothing)
        txtBusTexto.Select()
    End Sub

    Private Sub AdecuarEstilos()
        'Adecuo los controles de la barra de herramientas
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        btnBuscar.Image = My.Resources.Resources.buscar

        btnPromNueva.Image = My.Resources.Resources.add
        btnPromModificar.Image = My.Resources.Resources.modif
        btnPromBaja.Image = My.Resources.Resources.borrar
        btnPromGuardar.Image = My.Resources.Resources.disk
        btnPromCancelar.Image = My.Resources.Resources.cross

        btnAgregarCliente.Image = My.Resources.Resources.add
        btnCliQuitar.Image = My.Resources.Resources.borrar

        btnLineaNueva.Image = My.Resources.Resources.add
        btnLineaConfirmar.Image = My.Resources.Resources.tilde_negra
        btnLineaCancelar.Image = My.Resources.Resources.cross

        colRojo = Color.Red
        colAzul = Color.Blue

        ' A throwaway label acts as a probe: the theme colour is applied to it, and only when the
        ' result differs from the target label's current colour is it adopted; otherwise the
        ' default Blue or Red stays.
        Dim lblAux As New Label
        ClsEstilo.AplicarPropiedad(lblAux, "ForeColor", "SEMAFORO_AZUL")
        If lblAux.ForeColor <> lblPromSinFin.ForeColor Then colAzul = lblAux.ForeColor

        ClsEstilo.AplicarPropiedad(lblAux, "ForeColor", "SEMAFORO_ROJO")
        If lblAux.ForeColor <> lblLeyendaLinea.ForeColor Then colRojo = lblAux.ForeColor

        lblPromSinFin.ForeColor = colAzul
        lblLeyendaLinea.ForeColor = colAzul
        lblLeyendaCli.ForeColor = colRojo
    End Sub

    Private Sub CargarControles()
        ' Tri-state filter: Nothing lists all promotions, True only deactivated ones, False only
        ' active ones; btnBuscar reads it as Boolean?, and it starts on active.
        Dim lst As New List(Of FuncUtiles.datoBooleano)
        lst.Add(New FuncUtiles.datoBooleano(Nothing, "Todas"))
        lst.Add(New FuncUtiles.datoBooleano(True, "Dadas de Baja"))
        lst.Add(New FuncUtiles.datoBooleano(False, "Activas"))
        With cbxBusBaja
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lst
            .SelectedValue = False
        End With

        ' These two strings become pl.tipo and are compared in
        ' cbxTipoDescuento_SelectedIndexChanged to choose the currency or percent label.
        Dim lstTiposDsc As New List(Of String)
        lstTiposDsc.Add("IMPORTE")
        lstTiposDsc.Add("PORCENTAJE")
        cbxTipoDescuento.DataSource = lstTiposDsc

        ' Toggling once here flips the clients panel from its designer state and sets the link
        ' text to match.
        lklVerClientes_LinkClicked(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Browsing and editing exclude each other: the promotions grid and its Nueva/Modificar/Baja
    ''' buttons work only when not editing, Guardar/Cancelar and the lines area only while editing,
    ''' and the lines context menu exists only while editing.
    ''' </summary>
    Private Sub HabilitarEdicion(habilitar As Boolean)
        spcPromociones.Panel1Collapsed = Not habilitar
        dgvPromociones.Enabled = Not habilitar
        btnPromNueva.Enabled = Not habilitar
        btnPromModificar.Enabled = Not habilitar
        btnPromBaja.Enabled = Not habilitar
        btnPromGuardar.Enabled = habilitar
        btnPromCancelar.Enabled = habilitar

        spcLineas.Enabled = habilitar
        If habilitar Then
            dgvLineas.ContextMenuStrip = cmsLineas
        Else
            dgvLineas.ContextMenuStrip = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies Cls.Promocion into the header; a promotion with id 0 shows today in both pickers
    ''' whatever dates the object holds.
    ''' </summary>
    Private Sub CargarPromocion()
        With Cls.Promocion
            txtPromDescripción.Text = .descripcion
            If .id > 0 Then
                dtpDesde.Value = .fecha_inicio
                dtpHasta.Value = .fecha_fin
            Else
                dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHoy
                dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
            End If

            If .vDadaDeBaja Then btnPromBaja.Text = "Reactivar" Else btnPromBaja.Text = "Dar de Baja"

            ' The box is checked only when fecha_fin differs from its type default, which here
            ' means "no end date"; the handler is called directly because assigning an unchanged
            ' Checked value raises no event.
            chkHasta.Checked = (.fecha_fin <> dbCOLUMNS.getDefaultValue(.fecha_fin.GetType))
            chkHasta_CheckedChanged(Nothing, Nothing)
            MostrarLineas()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the coupon grid from the promotion's lines: only non-deleted lines with a non-blank
    ''' aplicable and code and no product, rubro or marca are kept, and they are grouped by code.
    ''' Each row keeps its whole group in lstPromocionLinea so selection and validation can reach
    ''' the real lines. Example: code X with lines for two clients gives one row with vCantCli 2 and
    ''' vPara "Name1 | Name2". Clearing DataSource first forces the grid to rebind.
    ''' </summary>
    Private Sub MostrarLineas()
        MostrarTituloLineas()
        dgvLineas.DataSource = Nothing
        dgvLineas.DataSource = (From l As promocion_linea In Cls.Promocion.lstPromocionLinea
                                Where l.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(l.aplicable) AndAlso l.producto_id = 0 AndAlso l.rubro_id = 0 AndAlso l.marca_id = 0 AndAlso Not String.IsNullOrWhiteSpace(l.codigo)
                                Group By l.codigo Into Group
                                Select pl = Group.First,
                                       lstEnt = Group.ToList.FindAll(Function(x) x.entidad_id > 0).Select(Function(x) x.Entidad).ToList,
                                       lstPromocionLinea = Group.ToList
                                Select pl.codigo, pl.vDescuentoTipo, vCantCli = lstEnt.Count, pl.tope,
                                       pl.vLimiteUsoTotalAdic, pl.vLimiteUsoXCliAdic, vPara = String.Join(" | ", lstEnt.Select(Function(x) x.ApeyNom)), lstPromocionLinea).ToList
    End Sub

    ''' <summary>
    ''' Loads the one-coupon editor: Nothing gives a blank line and an empty client list (new coupon
    ''' or reset); otherwise the first line supplies code, type and amounts, and every line with a
    ''' client supplies the client list.
    ''' </summary>
    Private Sub CargarLinea(lstPL As List(Of promocion_linea))
        Dim pl = New promocion_linea
        If lstPL Is Nothing Then
            lstPL = New List(Of promocion_linea)
        Else
            pl = lstPL.First
        End If

        If editando Then
            gbxLineas.Text = "Modificar Cupón"
        Else
            gbxLineas.Text = "Agregar Cupón"
        End If

        With pl
            ' A blank type leaves the combo on its previous selection instead of clearing it.
            If Not String.IsNullOrEmpty(.tipo) Then cbxTipoDescuento.SelectedItem = .tipo
            txtCodigo.Text = .codigo
            txtDescuento.Text = .descuento
            txtTope.Text = .tope
            txtCantUsoTotal.Text = .vLimiteUsoTotalAdic
            txtCantUsoPorCli.Text = .vLimiteUsoXCliAdic
        End With

        ' ToList builds a new working list, so adding or removing clients in the editor touches no
        ' line until the coupon is confirmed.
        Cls.lstEntidad = lstPL.FindAll(Function(x) x.entidad_id > 0).Select(Function(x) x.Entidad).ToList

        MostrarEntidades()
    End Sub

    Private Sub MostrarTituloLineas()
        lblTitLineas.Text = String.Format("Detalle de la Promoción: {0}", txtPromDescripción.Text)
    End Sub

    ''' <summary>
    ''' Applies the editor to the promotion: validate, rename the old code's lines when editing,
    ''' copy the inputs, write one line per client (or one clientless line), then drop lines of
    ''' clients taken off the list.
    ''' </summary>
    Private Sub AgregarPromocionCupon()
        If Not LineaValida() Then Exit Sub

        Dim cant_cli As Integer = 0, lstCodigosExistentes As New List(Of String)
        Dim pl As New promocion_linea
        ' When editing, pl is the selected line, the first line of the selected grid row as set by
        ' dgvLineas_SelectionChanged.
        If editando Then pl = Cls.Promocion_linea
        ' The old code is read before pl.codigo is overwritten; otherwise the other client lines
        ' could not be found by their old code.
        If editando Then
            ' Every client line of the edited code takes the new code.
            Dim codigoAnterior As String = pl.codigo
            For Each plCod In Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = codigoAnterior AndAlso x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable))
                plCod.codigo = txtCodigo.Text
            Next
        End If
        pl.codigo = txtCodigo.Text
        ' The combo is bound to plain strings, so SelectedValue is the chosen string itself.
        pl.tipo = cbxTipoDescuento.SelectedValue
        ' Each numeric field is assigned by implicit conversion only when numeric; a non-numeric
        ' entry keeps the line's previous value.
        If IsNumeric(txtDescuento.Text) Then pl.descuento = txtDescuento.Text
        If IsNumeric(txtTope.Text) Then pl.tope = txtTope.Text
        If IsNumeric(txtCantUsoTotal.Text) Then pl.vLimiteUsoTotalAdic = txtCantUsoTotal.Text
        If IsNumeric(txtCantUsoPorCli.Text) Then pl.vLimiteUsoXCliAdic = txtCantUsoPorCli.Text

        If Cls.lstEntidad.Any Then
            ' Each call runs with Cls.Entidad set to the current client, and cant_cli counts the
            ' clients for the message.
            For Each ent As entidad In Cls.lstEntidad
                Cls.Entidad = ent
                cant_cli += 1

                If editando Then
                    ' Matches on the new code, since the rename loop has already moved every
                    ' client line to it.
                    Dim plEnt As promocion_linea = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.codigo = pl.codigo AndAlso x.entidad_id = ent.id)
                    If Not plEnt Is Nothing Then
                        Cls.AgregarPromocionLineaSimple(txtDescuento.Text, pl.tipo, "FACTURA CLIENTE", plEnt, editando)
                    Else
                        ' A client added during the edit has no line yet, so pl is passed with
                        ' False instead of editando.
                        Cls.AgregarPromocionLineaSimple(txtDescuento.Text, pl.tipo, "FACTURA CLIENTE", pl, False)
                    End If
                Else
                    Cls.AgregarPromocionLineaSimple(txtDescuento.Text, pl.tipo, "FACTURA CLIENTE", pl, editando)
                End If
            Next
        Else
            Cls.AgregarPromocionLineaSimple(txtDescuento.Text, pl.tipo, "FACTURA CLIENTE", pl, editando)
        End If

        ' FindAll returns a separate list, so removing from lstPromocionLinea inside this loop
        ' does not break the enumeration. Lines never saved (id 0) are removed outright; saved
        ' ones are flagged "D", which every filter in this form skips.
        For Each plEliminado In Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = pl.codigo AndAlso x.entidad_id > 0)
            If Not Cls.lstEntidad.Exists(Function(x) x.id = plEliminado.entidad_id) Then
                If plEliminado.id = 0 Then
                    Cls.Promocion.lstPromocionLinea.Remove(plEliminado)
                Else
                    plEliminado.EstadoFila = "D"c
                End If
            End If
        Next

        ' Example: editing code VERANO with three clients shows "Se modificó el cupón VERANO para
        ' 3 clientes."
        MensajeLinea(String.Format("Se {0} el cupón {1}{2}.", IIf(editando, "modificó", "agregó"), pl.codigo, IIf(Cls.lstEntidad.Any, String.Format(" para {0} clientes", cant_cli), "")), False)
        MostrarLineas()

        ' Resets editando and the editor so the next confirm starts as a new coupon.
        btnLineaCancelar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Switches between the coupon grid and the one-coupon editor: the editor panel and
    ''' confirm/cancel buttons show while the grid and its context menu are disabled, and the
    ''' reverse when hiding.
    ''' </summary>
    Private Sub MostrarSeccionUnaLinea(mostrar As Boolean)
        spcLineas.Panel1Collapsed = Not mostrar
        spcBotonesLineas.Panel1Collapsed = mostrar
        spcBotonesLineas.Panel2Collapsed = Not mostrar
        dgvLineas.Enabled = Not mostrar
        If mostrar Then
            txtCodigo.Select()
            txtCodigo.Focus()
            dgvLineas.ContextMenuStrip = Nothing
        Else
            dgvLineas.ContextMenuStrip = cmsLineas
        End If
    End Sub

    Private Sub MostrarEntidades()
        ' The Entidad column keeps the object itself, so btnCliQuitar and MostrarErrorClientes can
        ' reach the client from the row.
        dgvClientes.DataSource = (From c In Cls.lstEntidad Select c.nro_documento, c.ApeyNom, c.vUsuarioTodos.usuario, Entidad = c).ToList
    End Sub

    ''' <summary>
    ''' Lists the clients of the selected coupon's code straight from the promotion's lines, not
    ''' from the working list in the editor.
    ''' </summary>
    Private Sub MostrarClientesPromo()
        dgvClientesPromo.DataSource = (From l In Cls.Promocion.lstPromocionLinea
                                       Where l.codigo = Cls.Promocion_linea.codigo And l.entidad_id > 0
                                       Select l.Entidad.nro_documento, l.Entidad.ApeyNom, l.Entidad.vUsuarioTodos.usuario, l.Entidad).ToList
    End Sub

    ''' <summary>
    ''' Runs every check without stopping early so all errors show at once; the result starts True
    ''' and any failed check sets it False.
    ''' </summary>
    Private Function LineaValida() As Boolean
        LineaValida = True

        erpError.SetError(txtCodigo, Nothing)
        If String.IsNullOrWhiteSpace(txtCodigo.Text) Then
            erpError.SetError(txtCodigo, "Indique un código")
            LineaValida = False
        End If

        If Not String.IsNullOrWhiteSpace(txtCodigo.Text) Then
            ' Duplicate test ignores case and surrounding spaces against active coupon lines. When
            ' editing, a group that contains the line being edited is excluded, so keeping or
            ' re-casing its own code passes: editing "ABC" and typing " abc" is accepted, typing
            ' another coupon's code is not.
            If (From x In Cls.Promocion.lstPromocionLinea
                Where x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.codigo.Trim.ToUpper = txtCodigo.Text.Trim.ToUpper
                Group By x.codigo Into Group
                Where Not editando OrElse Not Group.ToList.Exists(Function(y) y Is Cls.Promocion_linea)).Any Then
                erpError.SetError(txtCodigo, "El código ya fue agregado a la promoción")
                LineaValida = False
            Else
                ' Other promotions are only queried once the code is unique inside this one.
                Dim strExiste As String = CuponExisteEnOtraPromocion(txtCodigo.Text)
                If Not String.IsNullOrWhiteSpace(strExiste) Then
                    erpError.SetError(txtCodigo, strExiste)
                    LineaValida = False
                End If
            End If
        End If

        erpError.SetError(txtDescuento, Nothing)
        ' OrElse keeps the numeric comparison with 0 from running on non-numeric text; zero counts
        ' as missing.
        If Not IsNumeric(txtDescuento.Text) OrElse txtDescuento.Text = 0 Then
            erpError.SetError(txtDescuento, "Indique el valor de descuento")
            LineaValida = False
        End If

    End Function
    ''' <summary>
    ''' Returns a message naming the promotion that already holds the code, or an empty string; a
    ''' found line counts only when saved (id &gt; 0).
    ''' </summary>
    Private Function CuponExisteEnOtraPromocion(cupon As String) As String
        Dim plAux = Cls.getPromocionLineaActualByCodigo(cupon, Nothing, Cls.Promocion)
        If Not plAux Is Nothing AndAlso plAux.id > 0 Then
            Return String.Format("El código de CUPÓN ya existe en la promoción: {0} → {1} por {2}.", plAux.Promocion.descripcion, plAux.codigo, plAux.vDescuentoTipo)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Duplicate clients are detected by id against the working list, and a red message explains
    ''' the rejection.
    ''' </summary>
    Private Function EntidadValida() As Boolean
        If Cls.lstEntidad.Exists(Function(x) x.id = Cls.Entidad.id) Then
            MensajeLinea("El cliente ya está agregado en la promoción", True)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shows a temporary legend in red for errors or blue otherwise; tmrLeyenda hides it on its
    ''' next tick.
    ''' </summary>
    Private Sub MensajeLinea(mje As String, esError As Boolean)
        If esError Then
            lblLeyendaLinea.ForeColor = colRojo
        Else
            lblLeyendaLinea.ForeColor = colAzul
        End If
        lblLeyendaLinea.Text = mje
        lblLeyendaLinea.Visible = True
        tmrLeyenda.Start()
    End Sub

    Private Function lstProductosEnPromocion() As List(Of producto)
        Return Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.producto_id > 0).Select(Function(x) x.Producto).ToList
    End Function

    ''' <summary>
    ''' Collects the underlying lines of every selected grid row, falls back to the current row, and
    ''' returns an empty list when there is neither. DataBoundItem is an anonymous type, so
    ''' lstPromocionLinea is read late-bound.
    ''' </summary>
    Private Function getLineasSeleccionadas() As List(Of promocion_linea)
        getLineasSeleccionadas = New List(Of promocion_linea)

        If dgvLineas.SelectedRows.Count > 0 Then
            For Each dgvr As DataGridViewRow In dgvLineas.SelectedRows
                getLineasSeleccionadas.AddRange(dgvr.DataBoundItem.lstPromocionLinea)
            Next
        Else
            If Not dgvLineas.CurrentRow Is Nothing Then getLineasSeleccionadas.AddRange(dgvLineas.CurrentRow.DataBoundItem.lstPromocionLinea)
        End If
        Return getLineasSeleccionadas
    End Function

    ''' <summary>
    ''' Marks the name cell of each client without id_web, whose coupons cannot be sent to the web.
    ''' </summary>
    Private Sub MostrarErrorClientes(ByRef dgv As DataGridView, NombreCol As String)
        For Each dgvr As DataGridViewRow In dgv.Rows
            dgvr.ErrorText &= ""

            If Not dgvr.DataBoundItem Is Nothing Then
                Dim ent As entidad = dgvr.DataBoundItem.Entidad
                If ent.id_web = 0 Then
                    dgvr.Cells(NombreCol).ErrorText = "El cliente no se encuentra sincronizado con la Web por lo que no se enviarán sus cupones."
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs only when web sales are enabled. A background task sends the first line of each
    ''' non-blank code, taken from all the promotion's lines grouped by code, while the UI thread
    ''' pumps events with DoEvents until the task completes and rethrows a fault.
    ''' ErrorSimpleCommerce is shared with the task and read after it ends.
    ''' </summary>
    Private Sub ActualizarSimpleCommerce()
        If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            Dim ErrorSimpleCommerce As String = ""
            Dim f As New Form
            Try
                f = FuncUtiles.CargarBarraDeProgreso()
                Dim tsk As New Task(Sub()
                                        Dim lstPlTodos As List(Of List(Of promocion_linea)) = (From pl In Cls.Promocion.lstPromocionLinea
                                                                                               Group By pl.codigo Into Group
                                                                                               Select Group.ToList).ToList
                                        For Each lstPl In lstPlTodos
                                            If Not String.IsNullOrWhiteSpace(lstPl.First.codigo) Then
                                                api_zalritix.SendCartRule(lstPl.First, ErrorSimpleCommerce)
                                                ' The first error stops the loop, so later codes are
                                                ' not sent.
                                                If Not String.IsNullOrWhiteSpace(ErrorSimpleCommerce) Then Exit For
                                            End If
                                        Next
                                    End Sub)
                tsk.Start()
                While tsk.Status <> TaskStatus.RanToCompletion
                    Application.DoEvents()
                    If tsk.IsFaulted Then Throw tsk.Exception
                End While

                ' The progress bar is closed on both the success and the exception path.
                FuncUtiles.CerrarBarraDeProgreso(f)
            Catch ex As Exception
                FuncUtiles.CerrarBarraDeProgreso(f)
                MessageBox.Show(ex.Message)
            End Try
            If Not String.IsNullOrWhiteSpace(ErrorSimpleCommerce) Then
                MessageBox.Show("Los cambios se guardaron en el sistema, pero no se pudieron subir al sistema de Venta Web. Intente nuevamente la actualización en otro momento." & vbCrLf & ErrorSimpleCommerce)
            End If
        End If
    End Sub

#Region "Controles del Form"
    Private Sub btnPromNueva_Click(sender As Object, e As EventArgs) Handles btnPromNueva.Click
        ' New promotions need the account from CUENTA PROMOCIONES VENTAS.
        If ctaDesc Is Nothing OrElse ctaDesc.id = 0 Then
            MessageBox.Show("No se encontró una cuenta contable para el parámetro CUENTA PROMOCIONES VENTAS. No podrá crear nuevas promociones hasta que se configure la cuenta.")
            Exit Sub
        End If

        gbxPromocion.Text = "Nueva Promoción"
        MostrarTituloLineas()
        Cls.Promocion = Nothing
        Cls.Promocion.fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy
        Cls.Promocion.fecha_fin = ClsVariablesSesion.Instancia.FechaHoy.AddDays(1)

        CargarPromocion()
        HabilitarEdicion(True)
        txtPromDescripción.Select()
    End Sub

    Private Sub btnPromModificar_Click(sender As Object, e As EventArgs) Handles btnPromModificar.Click
        ' When modifying, the start date cannot be moved past today, or past its own date if
        ' that is later.
        dtpDesde.MaxDate = If(Cls.Promocion.fecha_inicio > ClsVariablesSesion.Instancia.FechaHoy, Cls.Promocion.fecha_inicio, ClsVariablesSesion.Instancia.FechaHoy)
        ' btnPromCancelar later restores MaxDate to the picker's maximum.
        gbxPromocion.Text = "Modificar Promoción"
        CargarPromocion()
        HabilitarEdicion(True)
    End Sub

    ''' <summary>
    ''' Toggles the deactivation: deactivating stamps fecha_baja with the current date and time,
    ''' reactivating resets it to its type default. The change is saved at once in a session
    ''' transaction; on failure it rolls back and Refresh reloads the promotion to drop the changed
    ''' date. The dialog defaults to No.
    ''' </summary>
    Private Sub btnPromBaja_Click(sender As Object, e As EventArgs) Handles btnPromBaja.Click
        Dim darDeBaja As Boolean = Not Cls.Promocion.vDadaDeBaja
        If MessageBox.Show(String.Format("¿Está seguro de que desea {0} la promoción: {1}?", IIf(darDeBaja, "dar de baja", "reactivar"), Cls.Promocion.descripcion), "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            If darDeBaja Then
                Cls.Promocion.fecha_baja = ClsMain.FechaHora
            Else
                Cls.Promocion.fecha_baja = dbCOLUMNS.getDefaultValue(Cls.Promocion.fecha_baja.GetType)
            End If

            ClsVariablesSesion.Instancia.IniciarTrn()
            Dim res As Boolean = False
            Try
                Cls.PersistirPromocion()

                ClsVariablesSesion.Instancia.getTrn.Commit()
                res = True
            Catch myEx As Exception
                ClsVariablesSesion.Instancia.getTrn.Rollback()
                System.Windows.Forms.MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & myEx.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Cls.Promocion.Refresh()
                dgvPromociones.Refresh()
            End Try

            If res Then
                ' Upload happens only after a successful commit, then cancel refreshes the search.
                ActualizarSimpleCommerce()
                btnPromCancelar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ValidateChildren fires txtPromDescripción_Validating; LineasValidas blocks only on codes
    ''' used in other promotions, while unsynced-client warnings do not block.
    ''' </summary>
    Private Sub btnPromGuardar_Click(sender As Object, e As EventArgs) Handles btnPromGuardar.Click
        If Me.ValidateChildren Then
            If Not LineasValidas() Then Exit Sub

            With Cls.Promocion
                .descripcion = txtPromDescripción.Text.Trim
                ' End date rules: hidden picker or unchecked visible box store the type default
                ' (no end); a hidden box with a visible picker always stores the picker value.
                If dtpDesde.Visible Then .fecha_inicio = dtpDesde.Value Else .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy

                If dtpHasta.Visible Then
                    If chkHasta.Visible Then
                        If chkHasta.Checked Then .fecha_fin = dtpHasta.Value Else .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType)
                    Else
                        .fecha_fin = dtpHasta.Value
                    End If
                Else
                    .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType)
                End If

                .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                ' The account is only filled in when none is set, so an existing promotion keeps
                ' its account.
                If .cuenta_id = 0 AndAlso ctaDesc IsNot Nothing Then .cuenta_id = ctaDesc.id
                .tipo = "NORMAL"

                ' A promotion without an order goes after all active ones: active orders 1, 3 and
                ' 4 give 5; with no active promotion it gets 1.
                If .orden = 0 Then
                    Dim plist As List(Of promocion) = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)

                    If plist.Any Then
                        .orden = plist.Max(Function(x) x.orden) + 1
                    Else
                        .orden = 1
                    End If
                End If
            End With

            Dim res As Boolean = False
            ' This save uses Cls's own transaction, while Baja uses the session transaction.
            Cls.IniciarTrn()
            Try
                Cls.PersistirPromocion()

                Cls.gettrn.Commit()
                res = True
            Catch myEx As Exception
                Cls.gettrn.Rollback()
                System.Windows.Forms.MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & myEx.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            If res Then
                ActualizarSimpleCommerce()
                btnPromCancelar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Discards unsaved edits: resets the coupon editor, lifts the start-date limit, reloads the
    ''' promotion with Refresh, leaves edit mode and reruns the search.
    ''' </summary>
    Private Sub btnPromCancelar_Click(sender As Object, e As EventArgs) Handles btnPromCancelar.Click
        btnLineaCancelar_Click(Nothing, Nothing)
        dtpDesde.MaxDate = DateTimePicker.MaximumDateTime
        Dim promID As Integer = Cls.Promocion.id
        Cls.Promocion.Refresh()
        HabilitarEdicion(False)
        btnBuscar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' With several rows selected, their lines are combined: the first line supplies the editor
    ''' values and the clients of all the rows are loaded.
    ''' </summary>
    Private Sub btnLinModificar_Click(sender As Object, e As EventArgs) Handles btnLinModificar.Click
        editando = True
        Dim lstPromocionLinea As List(Of promocion_linea) = getLineasSeleccionadas()
        CargarLinea(lstPromocionLinea)
        MostrarSeccionUnaLinea(True)
    End Sub
    ''' <summary>
    ''' Unsaved lines are removed; saved ones get a blank aplicable and state "U", which hides them
    ''' from MostrarLineas while keeping them as updates rather than deletions.
    ''' </summary>
    Private Sub btnLinQuitar_Click(sender As Object, e As EventArgs) Handles btnLinQuitar.Click
        Dim lstPromocionLinea As List(Of promocion_linea) = getLineasSeleccionadas()

        For Each pl In lstPromocionLinea
            If pl.id = 0 Then
                Cls.Promocion.lstPromocionLinea.Remove(pl)
            Else
                pl.aplicable = ""
                pl.EstadoFila = "U"c
            End If
        Next
        MostrarLineas()
    End Sub

    Private Sub btnLineaNueva_Click(sender As Object, e As EventArgs) Handles btnLineaNueva.Click
        CargarLinea(Nothing)
        MostrarSeccionUnaLinea(True)
    End Sub

    Private Sub btnLineaConfirmar_Click(sender As Object, e As EventArgs) Handles btnLineaConfirmar.Click
        AgregarPromocionCupon()
    End Sub

    Private Sub btnLineaCancelar_Click(sender As Object, e As EventArgs) Handles btnLineaCancelar.Click
        editando = False
        CargarLinea(Nothing)
        MostrarSeccionUnaLinea(False)
    End Sub

    Private Sub chkVigentes_CheckedChanged(sender As Object, e As EventArgs) Handles chkVigentes.CheckedChanged
        dtpVigente.Enabled = chkVigentes.Checked
    End Sub

    ''' <summary>
    ''' A Date left as Nothing is its default value, passed when the validity filter is off.
    ''' refrescar is cleared during binding; SelectionChanged is called directly so the header
    ''' follows the new list's current row, or is cleared when the list is empty.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        refrescar = False
        Dim vig As Date = Nothing
        If chkVigentes.Checked Then vig = dtpVigente.Value
        Dim des As Boolean? = cbxBusBaja.SelectedValue
        Dim lst = Cls.FindPromocionesActuales(txtBusTexto.Text, vig, des, False, True, 0, False, "")
        dgvPromociones.DataSource = lst
        refrescar = True
        dgvPromociones_SelectionChanged(Nothing, Nothing)
    End Sub

    Private Sub txtBuscador_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBusTexto.KeyDown, cbxBusBaja.KeyDown, chkVigentes.KeyDown, dtpVigente.KeyDown
        If e.KeyCode = Keys.Enter Then btnBuscar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The current row's promotion becomes Cls.Promocion, or Nothing when there is no row, and the
    ''' header is reloaded from it.
    ''' </summary>
    Private Sub dgvPromociones_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromociones.SelectionChanged
        If Not dgvPromociones.CurrentRow Is Nothing Then
            Cls.Promocion = dgvPromociones.CurrentRow.DataBoundItem
        Else
            Cls.Promocion = Nothing
        End If

        CargarPromocion()
    End Sub

    Private Sub dgvLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvLineas.SelectionChanged
        ' The selected coupon is the first underlying line of the selection; the clients grid is
        ' refreshed only while it is visible.
        If Not dgvLineas.CurrentRow Is Nothing Then
            Cls.Promocion_linea = getLineasSeleccionadas.First
        Else
            Cls.Promocion_linea = Nothing
        End If
        If dgvClientesPromo.Visible Then MostrarClientesPromo()
    End Sub

    Private Sub tmrLeyenda_Tick(sender As Object, e As EventArgs) Handles tmrLeyenda.Tick
        lblLeyendaCli.Visible = False
        lblLeyendaLinea.Visible = False
        tmrLeyenda.Stop()
    End Sub

    Private Sub btnAgregarCliente_Click(sender As Object, e As EventArgs) Handles btnAgregarCliente.Click
        ' The dialog returns the chosen client in Tag.
        Using dlg = New modEntidad.DlgCliente
            dlg.MdiParent = Nothing
            If dlg.ShowDialog = DialogResult.OK Then
                Cls.Entidad = dlg.Tag
                If EntidadValida() Then Cls.lstEntidad.Add(dlg.Tag)
                MostrarEntidades()
            End If
        End Using
    End Sub

    Private Sub cmsClientes_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsClientes.Opening
        ' Cancels the clients context menu when there is no row to act on.
        If dgvClientes.CurrentRow Is Nothing AndAlso dgvClientes.SelectedRows.Count = 0 Then e.Cancel = True
    End Sub

    Private Sub btnCliQuitar_Click(sender As Object, e As EventArgs) Handles btnCliQuitar.Click
        For Each dgvr As DataGridViewRow In dgvClientes.SelectedRows
            ' Removes the bound Entidad objects, which are the same objects held in the working
            ' list.
            Cls.lstEntidad.Remove(dgvr.DataBoundItem.Entidad)
        Next

        MostrarEntidades()
    End Sub

    ''' <summary>
    ''' Bolds each coupon row whose lines match the search text in vPara (by words) or
    ''' vDescuentoTipo; String.Contains is case-sensitive despite Option Compare Text.
    ''' </summary>
    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        For Each dgvr As DataGridViewRow In dgvLineas.Rows
            Dim lstLineas As List(Of promocion_linea) = dgvr.DataBoundItem.lstPromocionLinea
            Dim font As FontStyle = FontStyle.Regular
            If Not String.IsNullOrWhiteSpace(txtBusTexto.Text) Then
                For Each pl In lstLineas
                    If FuncUtiles.ContienePalabras(pl.vPara, txtBusTexto.Text) OrElse pl.vDescuentoTipo.Contains(txtBusTexto.Text) Then
                        font = FontStyle.Bold
                        Exit For
                    End If
                Next
            End If
            For Each dgvc As DataGridViewCell In dgvr.Cells
                dgvc.Style.Font = New Font(dgvLineas.DefaultCellStyle.Font.FontFamily, dgvLineas.DefaultCellStyle.Font.Size, font)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Does nothing while the box is hidden. Checking it shows the end picker and, when the
    ''' promotion has no end date, starts it at today.
    ''' </summary>
    Private Sub chkHasta_CheckedChanged(sender As Object, e As EventArgs) Handles chkHasta.CheckedChanged
        If chkHasta.Visible Then
            If chkHasta.Checked Then
                lblPromSinFin.Visible = False
                dtpHasta.Visible = True

                If Cls.Promocion.fecha_fin = dbCOLUMNS.getDefaultValue(Cls.Promocion.fecha_inicio.GetType) Then
                    dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
                End If
            Else
                lblPromSinFin.Visible = True
                dtpHasta.Visible = False
            End If
        End If
    End Sub

    Private Sub txtPromDescripción_TextChanged(sender As Object, e As EventArgs) Handles txtPromDescripción.TextChanged
        MostrarTituloLineas()
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim sinDecimales As Boolean = sender IsNot txtTope
        Dim deci As Object = IIf(Not sinDecimales, 2, 0)
        FuncUtiles.contDecimal(sender, e.KeyChar, sinDecimales, deci)
    End Sub

    ''' <summary>
    ''' Text comparison is case-insensitive under Option Compare Text.
    ''' </summary>
    Private Sub cbxTipoDescuento_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipoDescuento.SelectedIndexChanged
        Dim pesos As Boolean = cbxTipoDescuento.Text = "IMPORTE"
        lblPesos.Visible = pesos
        lblPorcentaje.Visible = Not pesos
    End Sub

    Private Sub gbxLimites_Enter(sender As Object, e As EventArgs) Handles gbxLimites.Enter
        txtTope.Select()
    End Sub

    Private Sub spcBotonesLineas_Enter(sender As Object, e As EventArgs) Handles spcBotonesLineas.Enter
        If btnLineaNueva.Visible Then btnLineaNueva.Select() Else btnLineaConfirmar.Select()
    End Sub

    Private Sub lklVerClientes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lklVerClientes.LinkClicked
        spcLineasClientes.Panel2Collapsed = Not spcLineasClientes.Panel2Collapsed
        If spcLineasClientes.Panel2Collapsed Then
            lklVerClientes.Text = "Ver Clientes"
        Else
            lklVerClientes.Text = "Ocultar Clientes"
        End If
    End Sub

    Private Sub dgvClientesPromo_VisibleChanged(sender As Object, e As EventArgs) Handles dgvClientesPromo.VisibleChanged
        If dgvClientesPromo.Visible Then MostrarClientesPromo()
    End Sub

    Private Sub dgvClientes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvClientes.DataBindingComplete
        MostrarErrorClientes(dgvClientes, colCliApeYNom.Name)
    End Sub

    Private Sub dgvClientesPromo_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvClientesPromo.DataBindingComplete
        MostrarErrorClientes(dgvClientesPromo, colCliPromApeYNom.Name)
    End Sub

    ''' <summary>
    ''' Checks only while the field is enabled; cancelling makes ValidateChildren in btnPromGuardar
    ''' return False.
    ''' </summary>
    Private Sub txtPromDescripción_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPromDescripción.Validating
        erpError.SetError(sender, Nothing)
        If txtPromDescripción.Enabled AndAlso String.IsNullOrWhiteSpace(txtPromDescripción.Text) Then
            erpError.SetError(sender, "Indique el dato")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Amount fields pass False and usage-count fields True to contDecimal, and the returned
    ''' character replaces the typed one.
    ''' </summary>
    Private Sub txtDecimales_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDescuento.KeyPress, txtTope.KeyPress
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, False, 2)
    End Sub

    Private Sub txtEnteros_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCantUsoTotal.KeyPress, txtCantUsoPorCli.KeyPress
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, True, 2)
    End Sub
#End Region

    ''' <summary>
    ''' Checks every coupon row before saving: a code already saved in another promotion sets an
    ''' error on the code cell and blocks the save, while clients without id_web only set a warning
    ''' on the clients cell. The warning message counts affected client lines across the whole
    ''' promotion, not rows.
    ''' </summary>
    Private Function LineasValidas() As Boolean
        Dim lstErrores As New List(Of String), lstAdver As New List(Of String)
        For Each dgvr As DataGridViewRow In dgvLineas.Rows
            Dim lstPL As List(Of promocion_linea) = dgvr.DataBoundItem.lstPromocionLinea

            If Not lstPL Is Nothing AndAlso lstPL.Any Then
                Dim plAux As promocion_linea = lstPL.First
                Dim strExiste As String = CuponExisteEnOtraPromocion(plAux.codigo)
                If Not String.IsNullOrWhiteSpace(strExiste) Then
                    dgvr.Cells(colLinCodProd.Name).ErrorText = strExiste
                    lstErrores.Add(strExiste)
                Else
                    dgvr.ErrorText = ""
                End If
                If lstPL.Exists(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.entidad_id > 0 AndAlso x.Entidad.id_web = 0) Then
                    Dim strAdver As String = "Uno o más clientes no se encuentran sincronizados con la Web por lo que no se enviarán sus cupones."
                    lstAdver.Add(strAdver)
                    dgvr.Cells(colEntCantCli.Name).ErrorText = strAdver
                Else
                    dgvr.Cells(colEntCantCli.Name).ErrorText = ""
                End If
            End If
        Next
        If lstErrores.Any Then MessageBox.Show(String.Format("{0} Códigos ya existen en otras promociones.", lstErrores.Count), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        If lstAdver.Any Then
            Dim c As Integer = Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.entidad_id > 0 AndAlso x.Entidad.id_web = 0).Count
            MessageBox.Show(String.Format("{0} clientes no se encuentran sincronizados con la Web por lo que no se enviarán sus cupones.", c), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return lstErrores.Count = 0
    End Function
End Class
