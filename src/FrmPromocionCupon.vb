' Lists promotions by search filters and lets the user create, modify, deactivate or reactivate a
' promotion built from coupon codes, each code tied to zero or more customers. State is shared
' through Cls: selecting a promotion row sets Cls.Promocion, selecting a coupon row sets
' Cls.Promocion_linea, and the coupon editor keeps its customers in Cls.lstEntidad until the
' coupon is confirmed. On confirm, one promocion_linea per customer is added or reused, and
' leftover customer lines are removed or marked "D". Saving validates, fills the header, persists
' inside a transaction and then, if web sales are enabled, sends each code with SendCartRule. The
' editando flag must be set before CargarLinea and is cleared only by btnLineaCancelar_Click.
Option Compare Text
Imports modEntities
Imports modFunciones
Public Class FrmPromocionCupon

    ''' <summary>
    ''' Holds the promotion shown or edited (Promocion), the selected coupon line (Promocion_linea),
    ''' the customer being handled (Entidad) and the coupon editor's customer list (lstEntidad);
    ''' nearly every method reads or writes these.
    ''' </summary>
    Private Cls As New ClsPromocion
    ''' <summary>
    ''' Stays Nothing when the parameter is not numeric or matches no account; btnPromNueva then
    ''' refuses to create promotions, and saving copies its id only onto promotions that have no
    ''' account yet.
    ''' </summary>
    Private ctaDesc As cuenta
    ''' <summary>
    ''' Start as plain blue and red and are replaced in AdecuarEstilos by the style's colours;
    ''' MensajeLinea picks between them for info and error messages.
    ''' </summary>
    Private colAzul As Color
    Private colRojo As Color
    Private tipoNuevo As String

    ''' <summary>
    ''' False only while btnBuscar_Click rebinds the promotions grid, True the rest of the time.
    ''' </summary>
    Private refrescar As Boolean = False
    ''' <summary>
    ''' True from btnLinModificar_Click until btnLineaCancelar_Click. It decides the editor title,
    ''' whether AgregarPromocionCupon reuses the selected line and its customer lines, and whether
    ''' LineaValida ignores the edited code's own group.
    ''' </summary>
    Private editando As Boolean = False

#Region "Inicial"

    ''' <summary>
    ''' The initial search at the end binds the grid and loads its current row through
    ''' dgvPromociones_SelectionChanged, so the form opens with a promotion already shown.
    ''' </summary>
    Private Sub FrmPromocionProducto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarEstilos()
        CargarControles()

        Dim cuentaProm As String
        cuentaProm = parametro.GetValor("CUENTA PROMOCIONES VENTAS", "", "Cuenta contable para las promociones creadas de manera simple.", ClsEnumerados.Acceso.USUARIO, "VENTAS")
        ' A blank or non-numeric parameter leaves ctaDesc as Nothing; Find also returns Nothing
        ' when no account has that id.
        If (IsNumeric(cuentaProm)) Then
            ctaDesc = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = cuentaProm)
        End If

        ' The coupon editor starts collapsed and edit mode off. HabilitarEdicion runs second, so
        ' the lines grid ends up without a context menu even though MostrarSeccionUnaLinea(False)
        ' had just set one.
        MostrarSeccionUnaLinea(False)
        HabilitarEdicion(False)
        btnBuscar_Click(Nothing, Nothing)
        txtBusTexto.Select()
    End Sub

    Private Sub AdecuarEstilos()
        Dim frm As Form = Me
        modEstilos.ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)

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

        ' A throwaway label is used to read the style's colour keys. A key replaces the default
        ' only when it yields a colour different from the one the already styled labels have;
        ' otherwise plain blue or red stays.
        Dim lblTest As New Label
        modEstilos.ClsEstilo.AplicarPropiedad(lblTest, "ForeColor", "SEMAFORO_AZUL")
        If lblTest.ForeColor <> lblPromSinFin.ForeColor Then colAzul = lblTest.ForeColor

        modEstilos.ClsEstilo.AplicarPropiedad(lblTest, "ForeColor", "SEMAFORO_ROJO")
        If lblTest.ForeColor <> lblLeyendaLinea.ForeColor Then colRojo = lblTest.ForeColor

        'Seteo los colores de labels en especial
        lblPromSinFin.ForeColor = colAzul
        lblLeyendaLinea.ForeColor = colAzul
        lblLeyendaCli.ForeColor = colRojo
    End Sub

    Private Sub CargarControles()

        ' Nothing means all, True deactivated and False active. SelectedValue False makes the
        ' first search show active promotions only; btnBuscar_Click reads the value back as a
        ' Nullable(Of Boolean).
        Dim ldb As New List(Of FuncUtiles.datoBooleano)
        ldb.Add(New FuncUtiles.datoBooleano(Nothing, "Todas"))
        ldb.Add(New FuncUtiles.datoBooleano(True, "Dadas de Baja"))
        ldb.Add(New FuncUtiles.datoBooleano(False, "Activas"))
        With cbxBusBaja
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = ldb
            .SelectedValue = False
        End With


        ' These strings are the tipo values written to coupon lines and compared in
        ' cbxTipoDescuento_SelectedIndexChanged.
        Dim listTipoDesc As New List(Of String)
        listTipoDesc.Add("IMPORTE")
        listTipoDesc.Add("PORCENTAJE")
        cbxTipoDescuento.DataSource = listTipoDesc

        ' Toggles the customers panel once from its designer state and sets the link text to
        ' match.
        lklVerClientes_LinkClicked(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' In edit mode Panel1 of spcPromociones is shown and the promotions grid is locked, so no
    ''' selection change can replace Cls.Promocion in the middle of an edit.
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
        ' The lines context menu exists only in edit mode. Since MostrarSeccionUnaLinea also sets
        ' it, callers that leave edit mode run HabilitarEdicion last.
        If habilitar Then
            dgvLineas.ContextMenuStrip = cmsLineas
        Else
            dgvLineas.ContextMenuStrip = Nothing
        End If
    End Sub

#End Region

#Region "Promocion"

    ''' <summary>
    ''' Copies Cls.Promocion into the header controls, sets the deactivate button's caption and
    ''' end-date check, and rebinds the coupon grid.
    ''' </summary>
    Private Sub CargarPromocion()
        Dim prom As promocion = Cls.Promocion
        txtPromDescripción.Text = prom.descripcion
        ' Only a saved promotion (id > 0) shows its stored dates; a new one shows FechaHoy in both
        ' pickers.
        If prom.id > 0 Then
            dtpDesde.Value = prom.fecha_inicio
            dtpHasta.Value = prom.fecha_fin
        Else
            dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHoy
            dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
        End If

        'habilita los botones de baja y reactivar
        If prom.vDadaDeBaja Then
            btnPromBaja.Text = "Reactivar"
        Else
            btnPromBaja.Text = "Dar de Baja"
        End If

        'Habilita el check de 
        chkHasta.Checked = (prom.fecha_fin <> dbCOLUMNS.getDefaultValue(prom.fecha_fin.GetType))
        ' Called directly because assigning Checked its current value raises no CheckedChanged,
        ' and the picker and label must still be switched.
        chkHasta_CheckedChanged(Nothing, Nothing)

        MostrarLineas()

        prom = Nothing
    End Sub

    Private Sub MostrarLineas()
        MostrarTituloLineas()
        'Para que no se repitan las líneas
        dgvLineas.DataSource = Nothing
        ' One row per coupon code. Deleted lines, lines with blank aplicable, product, rubro or
        ' marca lines, and lines without a code are left out. The first line of a group gives the
        ' shared values, and customers come from lines with entidad_id > 0. Example: code "A" with
        ' lines for two customers gives one row with vCantCli 2 and vClientes "name1 | name2". The
        ' group's lines travel in lstPromocionLinea for getLineasSeleccionadas.
        dgvLineas.DataSource = Cls.Promocion.lstPromocionLinea _
            .Where(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) _
                AndAlso (x.producto_id = 0 AndAlso x.rubro_id = 0 AndAlso x.marca_id = 0 AndAlso Not String.IsNullOrWhiteSpace(x.codigo))) _
            .GroupBy(Function(x) x.codigo, Function(codigo, a) New With {.codigo = codigo, .Group = a}) _
            .Select(Function(a) New With {.pl = a.Group.First(), .lstEnt = a.Group.ToList().FindAll(Function(x) x.entidad_id > 0).Select(Function(x) x.Entidad).ToList(), .lstPromocionLinea = a.Group.ToList()}) _
            .Select(Function(a) New With {.codigo = a.pl.codigo, .vDescuentoTipo = a.pl.vDescuentoTipo, .vCantCli = a.lstEnt.Count, .tope = a.pl.tope, .vLimiteUsoTotalAdic = a.pl.vLimiteUsoTotalAdic, .vLimiteUsoXCliAdic = a.pl.vLimiteUsoXCliAdic, .vClientes = String.Join(" | ", a.lstEnt.Select(Function(x) x.ApeyNom)), .lstPromocionLinea = a.lstPromocionLinea}) _
            .ToList()
    End Sub

    ''' <summary>
    ''' Nothing gives a blank coupon with no customers. Otherwise the first line of the group fills
    ''' the fields and lstEntidad is rebuilt from the group's customer lines, as a new list, so
    ''' customer changes reach the lines only on confirm.
    ''' </summary>
    Private Sub CargarLinea(lstPL As List(Of promocion_linea))
        Dim pl As New promocion_linea
        If lstPL Is Nothing Then lstPL = New List(Of promocion_linea) Else pl = lstPL.First()

        ' Relies on editando being set before the call, as btnLinModificar_Click does.
        If editando Then gbxLineas.Text = "Modificar Cupón" Else gbxLineas.Text = "Agregar Cupón"

        With pl
            txtCodigo.Text = .codigo
            ' El cupón que se modifica muestra su tipo; uno nuevo deja el tipo elegido.
            If .tipo <> "" Then cbxTipoDescuento.SelectedItem = .tipo
            txtDescuento.Text = .descuento
            txtTope.Text = .tope
            txtCantUsoTotal.Text = .vLimiteUsoTotalAdic
            txtCantUsoPorCli.Text = .vLimiteUsoXCliAdic
        End With

        Cls.lstEntidad = lstPL _
            .FindAll(Function(x) x.entidad_id > 0) _
            .Select(Function(x) x.Entidad) _
            .ToList()

        MostrarEntidades()
    End Sub

    Private Sub MostrarTituloLineas()
        lblTitLineas.Text = $"Detalle de la Promoción: {txtPromDescripción.Text}"
    End Sub

    ''' <summary>
    ''' Does nothing unless LineaValida passes. It builds or reuses the coupon template, writes it
    ''' once per customer (or once with no customer), drops customer lines no longer listed, then
    ''' refreshes the grid and closes the editor.
    ''' </summary>
    Private Sub AgregarPromocionCupon()
        If LineaValida() Then
            Dim cantClientes As Integer = 0
            Dim coments As New List(Of String)

            Dim _plNueva As promocion_linea = New promocion_linea
            If editando Then
                ' When editing, the line selected in dgvLineas is changed in place instead of a
                ' new one being built.
                _plNueva = Cls.Promocion_linea
                ' Every customer line of the edited code takes the new code.
                Dim codigoAnterior As String = _plNueva.codigo
                For Each plCod In Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = codigoAnterior AndAlso x.entidad_id > 0 AndAlso x.EstadoFila <> "D")
                    plCod.codigo = txtCodigo.Text
                Next
            End If
            _plNueva.codigo = txtCodigo.Text
            ' With a list of strings bound and no ValueMember, SelectedValue is the selected
            ' string itself, "IMPORTE" or "PORCENTAJE".
            _plNueva.tipo = cbxTipoDescuento.SelectedValue
            ' A field left non-numeric keeps the template's current value; the discount has
            ' already been checked by LineaValida.
            If IsNumeric(txtDescuento.Text) Then _plNueva.descuento = txtDescuento.Text
            If IsNumeric(txtTope.Text) Then _plNueva.tope = txtTope.Text
            If IsNumeric(txtCantUsoTotal.Text) Then _plNueva.vLimiteUsoTotalAdic = txtCantUsoTotal.Text
            If IsNumeric(txtCantUsoPorCli.Text) Then _plNueva.vLimiteUsoXCliAdic = txtCantUsoPorCli.Text

            ' Each AgregarPromocionLineaSimple call is made with Cls.Entidad set to the customer
            ' in turn, so one call runs per listed customer and cantClientes ends equal to the
            ' list's count.
            If Cls.lstEntidad.Any() Then
                For Each entidad In Cls.lstEntidad
                    Cls.Entidad = entidad 'Que lo cargue una a una
                    cantClientes += 1
                    If editando Then
                        'Busco si existe la línea de "ENTIDAD-CUPON". Si existe, la cargo, si no existe, creo la línea nueva.
                        Dim promocion_linea As promocion_linea = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.codigo = _plNueva.codigo AndAlso x.entidad_id = entidad.id)
                        If promocion_linea IsNot Nothing Then
                            Cls.AgregarPromocionLineaSimple(txtDescuento.Text, _plNueva.tipo, "FACTURA CLIENTE", promocion_linea, editando)
                        Else
                            Cls.AgregarPromocionLineaSimple(txtDescuento.Text, _plNueva.tipo, "FACTURA CLIENTE", _plNueva, False)
                        End If
                    Else
                        ' For a new coupon every customer call receives the same template with
                        ' editando False.
                        Cls.AgregarPromocionLineaSimple(txtDescuento.Text, _plNueva.tipo, "FACTURA CLIENTE", _plNueva, editando)
                    End If
                Next
            Else
                Cls.Entidad = Nothing 'Sin clientes es para todos, no para el cliente del cupón anterior
                Cls.AgregarPromocionLineaSimple(txtDescuento.Text, _plNueva.tipo, "FACTURA CLIENTE", _plNueva, editando)
            End If
            'Busco si quedó alguna línea de "ENTIDAD-CUPON" que no esté en la lista de entidades, la tengo que eliminar...
            For Each lineaCupon In Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.codigo = _plNueva.codigo AndAlso x.entidad_id > 0)
                'Si el cliente ya no fue agregado al cupón, se tiene que quitar la línea anterior.
                If Not Cls.lstEntidad.Exists(Function(E) E.id = lineaCupon.entidad_id) Then
                    'No la borro directamente de la línea, por si ya existia.
                    'En teoria si no entro al for each, la guardo con estado D y quedaria sin las entidades en el reload
                    If lineaCupon.id = 0 Then
                        Cls.Promocion.lstPromocionLinea.Remove(lineaCupon)
                    Else
                        lineaCupon.EstadoFila = "D"
                    End If
                End If
            Next

            ' Example: adding code "X" with three customers shows "Se agregó el cupón X para 3
            ' clientes."; without customers the clause is left out.
            MensajeLinea($"Se {IIf(editando, "modificó", "agregó")} el cupón {_plNueva.codigo}{IIf(Cls.lstEntidad.Any(), $" para {cantClientes} clientes", "")}.")
            MostrarLineas()
            ' Resets editando, blanks the editor and collapses it.
            btnLineaCancelar_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opening the editor swaps the two button panels and locks the lines grid, so
    ''' Cls.Promocion_linea cannot change while a coupon is being edited.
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

    ''' <summary>
    ''' Each row carries the entidad object itself, so btnCliQuitar_Click and MostrarErrorClientes
    ''' can reach it from DataBoundItem.
    ''' </summary>
    Private Sub MostrarEntidades()
        dgvClientes.DataSource = Cls.lstEntidad.Select(Function(c) New With {c.nro_documento, c.ApeyNom, .vUsuario = c.vUsuarioTodos.usuario, .Entidad = c}).ToList()
    End Sub

    Private Sub MostrarClientesPromo()
        ' Reads the customers from the promotion's saved lines for the selected code, not from the
        ' editor's lstEntidad.
        dgvClientesPromo.DataSource = Cls.Promocion.lstPromocionLinea.Where(Function(l) l.codigo = Cls.Promocion_linea.codigo And l.entidad_id > 0).Select(Function(l) New With {l.Entidad.nro_documento, l.Entidad.ApeyNom, .vUsuario = l.Entidad.vUsuarioTodos.usuario, .Entidad = l.Entidad}).ToList()
    End Sub

    ''' <summary>
    ''' Runs every check without stopping, so all error-provider marks are set in a single pass, and
    ''' returns False if any check failed.
    ''' </summary>
    Private Function LineaValida() As Boolean
        Dim valido As Boolean = True

        erpError.SetError(txtCodigo, Nothing)
        If String.IsNullOrWhiteSpace(txtCodigo.Text) Then
            erpError.SetError(txtCodigo, "Indique un código")
            valido = False
        End If

        'Si no hay nada escrito no hago toda la validacion
        If (Not String.IsNullOrWhiteSpace(txtCodigo.Text)) Then
            'Antes que nada me fijo si el código ya exista en la promoción
            Dim LplRep = Cls.Promocion.lstPromocionLinea.Where(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.codigo.Trim().ToUpper() = txtCodigo.Text.Trim().ToUpper()).GroupBy(Function(x) x.codigo, Function(codigo, a) New With {.codigo = codigo, .Group = a})
            ' Codes are compared trimmed and upper-cased among live lines. While editing, the
            ' group that holds Cls.Promocion_linea, compared by reference, is skipped, so keeping
            ' or re-casing the edited code's own name, such as "abc " for "ABC", passes.
            If LplRep.Where(Function(a) Not editando OrElse Not a.Group.ToList.Exists(Function(y) y Is Cls.Promocion_linea)).Any() Then 'Si estoy editando, me fijo que no sea la misma línea
                erpError.SetError(txtCodigo, "El código ya fue agregado a la promoción")
                valido = False
            Else
                ' Other promotions are checked only when the code is not already repeated in this
                ' one.
                Dim msgRepEnOtraProm = CuponExisteEnOtraPromocion(txtCodigo.Text)
                If Not String.IsNullOrWhiteSpace(msgRepEnOtraProm) Then
                    erpError.SetError(txtCodigo, msgRepEnOtraProm)
                    valido = False
                End If
            End If
        End If

        erpError.SetError(txtDescuento, Nothing)
        ' Only non-numeric text and zero are rejected here.
        If Not IsNumeric(txtDescuento.Text) OrElse CDbl(txtDescuento.Text) = 0 Then
            erpError.SetError(txtDescuento, "Indique el valor de descuento")
            valido = False
        End If

        Return valido
    End Function

    ''' <summary>
    ''' Returns a message naming the promotion, code and discount that already use the code, or an
    ''' empty string when it is free. A line found only counts when it is saved (id &gt; 0).
    ''' </summary>
    Private Function CuponExisteEnOtraPromocion(cupon As String) As String
        Dim lineaProm = Cls.getPromocionLineaActualByCodigo(cupon, Nothing, Cls.Promocion)
        If lineaProm IsNot Nothing AndAlso lineaProm.id > 0 Then
            Return $"El código de CUPÓN ya existe en la promoción: {lineaProm.Promocion.descripcion} → {lineaProm.codigo} por {lineaProm.vDescuentoTipo}."
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Needs Cls.Entidad set before the call and compares customers by id, so a second object for
    ''' the same customer is still caught.
    ''' </summary>
    Private Function EntidadValida() As Boolean
        'Valido la línea
        If Cls.lstEntidad.Exists(Function(x) x.id = Cls.Entidad.id) Then
            MensajeLinea("El cliente ya está agregado en la promoción", True)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The message stays visible until tmrLeyenda_Tick hides it and stops the timer.
    ''' </summary>
    Private Sub MensajeLinea(mje As String, Optional esError As Boolean = False)
        If esError Then
            lblLeyendaLinea.ForeColor = colRojo
        Else
            lblLeyendaLinea.ForeColor = colAzul
        End If
        lblLeyendaLinea.Text = mje
        lblLeyendaLinea.Visible = True
        tmrLeyenda.Start()
    End Sub

    ''' <summary>
    ''' Collects the product of each live, applicable line that has a product.
    ''' </summary>
    Private Function lstProductosEnPromocion() As List(Of producto)
        Return Cls.Promocion.lstPromocionLinea _
            .FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.producto_id > 0) _
            .Select(Function(x) x.Producto) _
            .ToList()
    End Function

    ''' <summary>
    ''' Each selected row is a whole code group, so its lines are all added. Without a selection the
    ''' current row is used, and with neither the list is empty. DataBoundItem is an anonymous type
    ''' reached through late binding.
    ''' </summary>
    Private Function getLineasSeleccionadas() As List(Of promocion_linea)
        Dim LstPromoLin As New List(Of promocion_linea)
        If dgvLineas.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In dgvLineas.SelectedRows
                LstPromoLin.AddRange(row.DataBoundItem.lstPromocionLinea)
            Next
        ElseIf dgvLineas.CurrentRow IsNot Nothing Then
            LstPromoLin.AddRange(dgvLineas.CurrentRow.DataBoundItem.lstPromocionLinea)
        End If
        Return LstPromoLin
    End Function

    Private Sub MostrarErrorClientes(ByRef dgv As DataGridView, NombreCol As String)
        For Each row As DataGridViewRow In dgv.Rows
            row.ErrorText += ""
            ' Rows whose customer has id_web 0 get an error mark in the named column.
            If row.DataBoundItem IsNot Nothing AndAlso CType(row.DataBoundItem.Entidad, entidad).id_web = 0 Then
                row.Cells(NombreCol).ErrorText = "El cliente no se encuentra sincronizado con la Web por lo que no se enviarán sus cupones."
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs only when web sales through SimpleCommerce are enabled. Sends one cart rule per
    ''' distinct code, using the first line of the group, and skips blank codes.
    ''' </summary>
    Private Sub ActualizarSimpleCommerce()
        If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            Dim strError As String = ""
            ' bp starts as a plain form so the Catch block has something to close even if loading
            ' the progress bar fails.
            Dim bp As New Form
            Try
                bp = modFunciones.FuncUtiles.CargarBarraDeProgreso()

                Dim tsk = New Task(Sub()
                                       ' The loop reads strError after each send and stops at the
                                       ' first non-blank value, so later codes are not sent.
                                       For Each l In Cls.Promocion.lstPromocionLinea _
                                           .GroupBy(Function(pl) pl.codigo, Function(codigo, a) New With {.codigo = codigo, .Group = a}) _
                                           .Select(Function(a) a.Group.ToList()).ToList()
                                           If Not String.IsNullOrWhiteSpace(l.First().codigo) Then
                                               modWebServices.api_zalritix.SendCartRule(l.First(), strError)
                                               If Not String.IsNullOrWhiteSpace(strError) Then
                                                   Exit For
                                               End If
                                           End If
                                       Next
                                   End Sub)

                tsk.Start()
                ' Pumps UI messages while the task runs so the progress bar stays responsive. A
                ' faulted task is rethrown, which closes the bar and shows the message.
                While tsk.Status <> TaskStatus.RanToCompletion
                    Application.DoEvents()
                    If tsk.IsFaulted Then
                        Throw tsk.Exception
                    End If
                End While

                modFunciones.FuncUtiles.CerrarBarraDeProgreso(bp)
            Catch ex As Exception
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(bp)
                MessageBox.Show(ex.Message)
            End Try

            ' Runs after the local commit, so a failure here leaves the saved promotion in place
            ' and only reports that the web copy is out of date.
            If Not String.IsNullOrWhiteSpace(strError) Then
                MessageBox.Show("Los cambios se guardaron en el sistema, pero no se pudieron subir al sistema de Venta Web. Intente nuevamente la actualización en otro momento." & vbCrLf & strError)
            End If
        End If
    End Sub

#End Region

#Region "Promocion"

    Private Sub btnPromNueva_Click(sender As Object, e As EventArgs) Handles btnPromNueva.Click

        ' No account means no new promotions, because saving copies this account onto promotions
        ' that lack one.
        If ctaDesc Is Nothing OrElse ctaDesc.id = 0 Then
            MessageBox.Show("No se encontró una cuenta contable para el parámetro CUENTA PROMOCIONES VENTAS. No podrá crear nuevas promociones hasta que se configure la cuenta.")
            Exit Sub
        End If

        gbxPromocion.Text = "Nueva Promoción"
        MostrarTituloLineas()
        Cls.Promocion = Nothing
        Cls.Promocion.fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy
        ' An end date one day ahead is not the default value, so CargarPromocion checks chkHasta
        ' and the end-date picker is shown.
        Cls.Promocion.fecha_fin = ClsVariablesSesion.Instancia.FechaHoy.AddDays(1)
        CargarPromocion()
        HabilitarEdicion(True)
        txtPromDescripción.Select()
    End Sub

    Private Sub btnPromModificar_Click(sender As Object, e As EventArgs) Handles btnPromModificar.Click
        ' While modifying, the start date cannot go past FechaHoy, or past its own date if that
        ' is later. Closing the edit lifts the limit again.
        dtpDesde.MaxDate = If(Cls.Promocion.fecha_inicio > ClsVariablesSesion.Instancia.FechaHoy, Cls.Promocion.fecha_inicio, ClsVariablesSesion.Instancia.FechaHoy)
        gbxPromocion.Text = "Modificar Promoción"
        ' Reloads the header from Cls.Promocion before the controls are enabled.
        CargarPromocion()
        HabilitarEdicion(True)
    End Sub

    Private Sub btnPromBaja_Click(sender As Object, e As EventArgs) Handles btnPromBaja.Click
        ' The action is the opposite of the current state: an active promotion gets fecha_baja set
        ' to ClsMain.FechaHora, and a deactivated one gets it reset to its type's default.
        Dim vDarDeBaja As Boolean = Not Cls.Promocion.vDadaDeBaja
        'No hay mensaje de error porque si no hay línea, no se habilita
        If MessageBox.Show($"¿Está seguro de que desea {IIf(vDarDeBaja, "dar de baja", "reactivar")} la promoción: {Cls.Promocion.descripcion}?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            If vDarDeBaja Then
                Cls.Promocion.fecha_baja = ClsMain.FechaHora
            Else
                Cls.Promocion.fecha_baja = dbCOLUMNS.getDefaultValue(Cls.Promocion.fecha_baja.GetType())
            End If

            'Guardo
            ClsVariablesSesion.Instancia.IniciarTrn()
            Dim guardo As Boolean = False
            Try
                Cls.PersistirPromocion()
                ClsVariablesSesion.Instancia.getTrn.Commit()
                guardo = True
            Catch ex As Exception
                ClsVariablesSesion.Instancia.getTrn.Rollback()
                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'Se refresca la promoción
                Cls.Promocion.Refresh()
                dgvPromociones.Refresh()
            End Try
            ' On success the web copy is updated and the form leaves edit mode and searches again.
            If guardo Then
                ActualizarSimpleCommerce()
                'Termino
                btnPromCancelar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnPromGuardar_Click(sender As Object, e As EventArgs) Handles btnPromGuardar.Click
        'valido los datos ingresados
        If Not Me.ValidateChildren Then Exit Sub
        'Antes de guardar valido que no tenga líneas repetidas.
        If Not LineasValidas() Then Exit Sub

        With Cls.Promocion
            .descripcion = txtPromDescripción.Text.Trim()

            ' A hidden start picker saves FechaHoy as the start date.
            If dtpDesde.Visible Then
                .fecha_inicio = dtpDesde.Value
            Else
                .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy
            End If

            'Si es la promoción simple, guardo las fechas como vacías. 
            If dtpHasta.Visible Then
                If chkHasta.Visible Then
                    If chkHasta.Checked Then
                        .fecha_fin = dtpHasta.Value
                    Else
                        .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType())
                    End If
                Else
                    .fecha_fin = dtpHasta.Value
                End If
            Else
                .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType())
            End If

            .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
            ' An existing account is kept; only a promotion without one takes ctaDesc.
            If .cuenta_id = 0 AndAlso ctaDesc IsNot Nothing Then .cuenta_id = ctaDesc.id

            .tipo = "NORMAL"
            'Sobreescribo el orden
            If .orden = 0 Then
                Dim lstPromocionActivas = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)
                If lstPromocionActivas.Any() Then
                    .orden = lstPromocionActivas.Max(Function(x) x.orden) + 1
                Else
                    .orden = 1
                End If
            End If

        End With

        'Guardo
        Dim guardo As Boolean = False
        ' The save runs in Cls's transaction; only a commit sets guardo, so the web update and
        ' leaving edit mode happen only after a successful save.
        Cls.IniciarTrn()
        Try
            Cls.PersistirPromocion()
            Cls.gettrn.Commit()
            guardo = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        If guardo Then
            ActualizarSimpleCommerce()
            'Termino
            btnPromCancelar_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Closes the coupon editor, lifts the start-date limit set by btnPromModificar_Click and
    ''' refreshes Cls.Promocion. Edit mode is switched off before the search so the promotions grid
    ''' is enabled when the search reselects a row.
    ''' </summary>
    Private Sub btnPromCancelar_Click(sender As Object, e As EventArgs) Handles btnPromCancelar.Click
        btnLineaCancelar_Click(Nothing, Nothing)
        dtpDesde.MaxDate = DateTimePicker.MaximumDateTime

        Dim idPromocion As Integer = Cls.Promocion.id
        Cls.Promocion.Refresh()
        HabilitarEdicion(False)
        btnBuscar_Click(Nothing, Nothing)
    End Sub

#Region "Líneas"

    Private Sub btnLinModificar_Click(sender As Object, e As EventArgs) Handles btnLinModificar.Click
        ' Must be set before CargarLinea so the editor title reads "Modificar Cupón";
        ' Cls.Promocion_linea already holds the first line of the selected row.
        editando = True
        Dim lineas As List(Of promocion_linea) = getLineasSeleccionadas()
        CargarLinea(lineas)
        MostrarSeccionUnaLinea(True)
    End Sub

    Private Sub btnLinQuitar_Click(sender As Object, e As EventArgs) Handles btnLinQuitar.Click
        Dim lineas As List(Of promocion_linea) = getLineasSeleccionadas()
        For Each l In lineas
            ' Unsaved lines are removed outright. Saved ones get a blank aplicable and "U" state,
            ' which MostrarLineas and LineaValida filter out, so they leave the grid but remain in
            ' the list for persisting.
            If l.id = 0 Then
                Cls.Promocion.lstPromocionLinea.Remove(l)
            Else
                l.aplicable = ""
                l.EstadoFila = "U"
            End If
        Next
        MostrarLineas()
    End Sub

    Private Sub btnLineaNueva_Click(sender As Object, e As EventArgs) Handles btnLineaNueva.Click
        ' editando stays False here, because every earlier editor session ended through
        ' btnLineaCancelar_Click.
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

#End Region

#Region "Busquedas"

    Private Sub chkVigentes_CheckedChanged(sender As Object, e As EventArgs) Handles chkVigentes.CheckedChanged
        dtpVigente.Enabled = chkVigentes.Checked
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        refrescar = False
        ' Without the "vigentes" filter the date stays at Date's default.
        Dim fechaV As Date = Nothing
        If chkVigentes.Checked Then
            fechaV = dtpVigente.Value
        End If

        Dim vDadaBaja As Nullable(Of Boolean) = cbxBusBaja.SelectedValue
        Dim lstPromos = Cls.FindPromocionesActuales(txtBusTexto.Text, fechaV, vDadaBaja, False, True, 0, False, "")

        dgvPromociones.DataSource = lstPromos
        refrescar = True
        ' Called directly so the detail matches the new current row after rebinding; an empty
        ' result sets Cls.Promocion to Nothing.
        dgvPromociones_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Enter in any filter control runs the search.
    ''' </summary>
    Private Sub txtBuscador_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBusTexto.KeyDown, chkVigentes.KeyDown, dtpVigente.KeyDown, cbxBusBaja.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

#End Region


    Private Sub dgvPromociones_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromociones.SelectionChanged
        If dgvPromociones.CurrentRow IsNot Nothing Then
            Cls.Promocion = CType(dgvPromociones.CurrentRow.DataBoundItem, promocion)
        Else
            Cls.Promocion = Nothing
        End If
        CargarPromocion()
    End Sub

    Private Sub dgvLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvLineas.SelectionChanged
        ' The first line of the first selected group becomes Cls.Promocion_linea, the line
        ' AgregarPromocionCupon edits and LineaValida excludes from the repeat check.
        If dgvLineas.CurrentRow IsNot Nothing Then Cls.Promocion_linea = getLineasSeleccionadas().First() Else Cls.Promocion_linea = Nothing

        ' The promotion's customer grid is filled only while it is visible;
        ' dgvClientesPromo_VisibleChanged fills it when it is shown.
        If dgvClientesPromo.Visible Then MostrarClientesPromo()
    End Sub

    Private Sub tmrLeyenda_Tick(sender As Object, e As EventArgs) Handles tmrLeyenda.Tick
        ' Hides both message labels and stops the timer, so each message shows for one timer
        ' interval.
        lblLeyendaCli.Visible = False
        lblLeyendaLinea.Visible = False
        tmrLeyenda.Stop()
    End Sub

#End Region

#Region "Clientes"

    Private Sub btnAgregarCliente_Click(sender As Object, e As EventArgs) Handles btnAgregarCliente.Click
        Using dlgCliente As New modEntidad.DlgCliente

        ' Detached from any MDI parent so it can be shown with ShowDialog.
        dlgCliente.MdiParent = Nothing
        If dlgCliente.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The dialog returns the chosen customer in Tag. One already in the list is not added again.
            Cls.Entidad = dlgCliente.Tag
            If EntidadValida() Then Cls.lstEntidad.Add(dlgCliente.Tag)
            MostrarEntidades()
        End If
        End Using

    End Sub

    Private Sub cmsClientes_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsClientes.Opening
        ' No menu opens when there is no customer row to act on.
        If dgvClientes.CurrentRow Is Nothing AndAlso dgvClientes.SelectedRows.Count = 0 Then e.Cancel = True
    End Sub

    Private Sub btnCliQuitar_Click(sender As Object, e As EventArgs) Handles btnCliQuitar.Click
        For Each fila As DataGridViewRow In dgvClientes.SelectedRows
            ' Removes by the bound entidad object; the coupon's lines change only when the coupon
            ' is confirmed.
            Cls.lstEntidad.Remove(fila.DataBoundItem.Entidad)
        Next
        MostrarEntidades()
    End Sub

    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        ' With search text present, a code row is shown in bold when any of its lines matches by
        ' vPara words or by vDescuentoTipo containing the text. vDescuentoTipo is checked with
        ' String.Contains, which stays case-sensitive despite Option Compare Text.
        For Each row As DataGridViewRow In dgvLineas.Rows
            Dim lpl As List(Of promocion_linea) = row.DataBoundItem.lstPromocionLinea
            Dim correspondeBuscador = FontStyle.Regular
            If Not String.IsNullOrWhiteSpace(txtBusTexto.Text) Then
                For Each pl In lpl
                    If FuncUtiles.ContienePalabras(pl.vPara, txtBusTexto.Text) OrElse pl.vDescuentoTipo.Contains(txtBusTexto.Text) Then
                        correspondeBuscador = FontStyle.Bold
                        Exit For
                    End If
                Next
            End If

            For Each cell As DataGridViewCell In row.Cells
                ' Every cell gets a new font of the grid's default family and size in the chosen
                ' style.
                cell.Style.Font = New Font(dgvLineas.DefaultCellStyle.Font.FontFamily, dgvLineas.DefaultCellStyle.Font.Size, correspondeBuscador)
            Next
        Next
    End Sub

    Private Sub chkHasta_CheckedChanged(sender As Object, e As EventArgs) Handles chkHasta.CheckedChanged
        ' Does nothing while the check box is hidden. Checking shows the picker and moves it to
        ' FechaHoy when the promotion has no end date; unchecking shows the "no end" label
        ' instead.
        If chkHasta.Visible Then
            If chkHasta.Checked Then
                lblPromSinFin.Visible = False
                dtpHasta.Visible = True

                If Cls.Promocion.fecha_fin = dbCOLUMNS.getDefaultValue(Cls.Promocion.fecha_inicio.GetType()) Then
                    dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
                End If
            Else
                lblPromSinFin.Visible = True
                dtpHasta.Visible = False
            End If
        End If
    End Sub

    Private Sub txtPromDescripción_TextChanged(sender As Object, e As EventArgs) Handles txtPromDescripción.TextChanged
        'Tengo que actualizar el descriptor del detalle
        MostrarTituloLineas()
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim enteros As Boolean = sender IsNot txtTope
        Dim decimales As Object = IIf(Not enteros, 2, 0)
        FuncUtiles.contDecimal(sender, e.KeyChar, enteros, decimales)
    End Sub

    Private Sub cbxTipoDescuento_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipoDescuento.SelectedIndexChanged
        ' The label beside the value shows the currency sign for IMPORTE and the percent sign for
        ' any other type.
        Dim vEsImporte As Boolean = cbxTipoDescuento.Text = "IMPORTE"
        lblPesos.Visible = vEsImporte
        lblPorcentaje.Visible = Not vEsImporte
    End Sub

    Private Sub gbxLimites_Enter(sender As Object, e As EventArgs) Handles gbxLimites.Enter
        ' Mono enters the group again at each move between its boxes, with the focus still in the box left:
        ' only an entry from outside the group goes to txtTope.
        If Not gbxLimites.ContainsFocus Then BeginInvoke(New MethodInvoker(AddressOf txtTope.Select))
    End Sub

    Private Sub spcBotonesLineas_Enter(sender As Object, e As EventArgs) Handles spcBotonesLineas.Enter
        ' btnLineaNueva is not visible while its panel is collapsed, so focus goes to whichever
        ' button set is shown. The focus moves once the entry is over: selecting a control inside the
        ' panel while it is being entered enters it again.
        If btnLineaNueva.Visible Then
            BeginInvoke(New MethodInvoker(AddressOf btnLineaNueva.Select))
        Else
            BeginInvoke(New MethodInvoker(AddressOf btnLineaConfirmar.Select))
        End If
    End Sub

    Private Sub lklVerClientes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lklVerClientes.LinkClicked
        ' Flips the customer panel and keeps the link text in step with it.
        spcLineasClientes.Panel2Collapsed = Not spcLineasClientes.Panel2Collapsed
        If spcLineasClientes.Panel2Collapsed Then
            lklVerClientes.Text = "Ver Clientes"
        Else
            lklVerClientes.Text = "Ocultar Clientes"
        End If
    End Sub

    Private Sub dgvClientesPromo_VisibleChanged(sender As Object, e As EventArgs) Handles dgvClientesPromo.VisibleChanged
        ' Fills the grid each time it is shown, since selection changes skip it while it is
        ' hidden.
        If dgvClientesPromo.Visible Then MostrarClientesPromo()
    End Sub

    Private Sub dgvClientes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvClientes.DataBindingComplete
        MostrarErrorClientes(dgvClientes, colCliApeYNom.Name)
    End Sub

    Private Sub dgvClientesPromo_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvClientesPromo.DataBindingComplete
        MostrarErrorClientes(dgvClientesPromo, colCliPromApeYNom.Name)
    End Sub

    Private Sub txtPromDescripción_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPromDescripción.Validating
        erpError.SetError(sender, Nothing)
        ' Applies only while the box is enabled; cancelling keeps the focus there and makes
        ' ValidateChildren return False.
        If (txtPromDescripción.Enabled AndAlso String.IsNullOrWhiteSpace(txtPromDescripción.Text)) Then
            erpError.SetError(sender, "Indique el dato")
            e.Cancel = True
        End If
    End Sub

    Private Sub txtDecimales_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDescuento.KeyPress, txtTope.KeyPress
        ' The key is replaced by whatever contDecimal returns; discount and cap are allowed up to
        ' two decimals.
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, False, 2)
    End Sub
    Private Sub txtEnteros_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCantUsoTotal.KeyPress, txtCantUsoPorCli.KeyPress
        ' The usage-limit boxes are passed as whole-number fields.
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, True, 2)
    End Sub

    ''' <summary>
    ''' Checks each code row of dgvLineas. Codes found in another promotion mark the row and block
    ''' the save; customers with id_web 0 only mark the row and show a warning. Returns True when no
    ''' code is repeated elsewhere.
    ''' </summary>
    Private Function LineasValidas() As Boolean
        Dim lstMsjesErrores As New List(Of String)
        Dim lstMsjesClientesNoSinc As New List(Of String)

        For Each row As DataGridViewRow In dgvLineas.Rows
            ' Each grid row holds all the lines of a single code, so the first line gives the code
            ' to check.
            Dim lpl As List(Of promocion_linea) = row.DataBoundItem.lstPromocionLinea
            If lpl IsNot Nothing AndAlso lpl.Any() Then
                Dim pl As promocion_linea = lpl.First()

                'Tiene que ser un solo código por promo
                Dim mjeCuponRepetido = CuponExisteEnOtraPromocion(pl.codigo)
                If Not String.IsNullOrWhiteSpace(mjeCuponRepetido) Then
                    row.Cells(colLinCodProd.Name).ErrorText = mjeCuponRepetido
                    lstMsjesErrores.Add(mjeCuponRepetido)
                Else
                    row.ErrorText = ""
                End If

                'Tengo que mostrar un mensaje de advertencia si el cliente no se encuentra sincronizado en Simplecommerce.
                'Si no está sincronizado, no se enviarán los cupones.
                If lpl.Exists(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.entidad_id > 0 AndAlso x.Entidad.id_web = 0) Then
                    Dim mjeClienteNoSincronizado As String = "Uno o más clientes no se encuentran sincronizados con la Web por lo que no se enviarán sus cupones."
                    lstMsjesClientesNoSinc.Add(mjeClienteNoSincronizado)
                    row.Cells(colEntCantCli.Name).ErrorText = mjeClienteNoSincronizado
                Else
                    row.Cells(colEntCantCli.Name).ErrorText = ""
                End If
            End If

        Next
        If lstMsjesErrores.Any Then
            MessageBox.Show($"{lstMsjesErrores.Count} Códigos ya existen en otras promociones.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        If lstMsjesClientesNoSinc.Any() Then
            ' Counts unsynced customer lines across the whole promotion. Example: two codes each
            ' with one unsynced customer give "2 clientes", even when it is the same customer.
            Dim cantSinSinc = Cls.Promocion.lstPromocionLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not String.IsNullOrWhiteSpace(x.aplicable) AndAlso x.entidad_id > 0 AndAlso x.Entidad.id_web = 0).Count
            MessageBox.Show($"{cantSinSinc} clientes no se encuentran sincronizados con la Web por lo que no se enviarán sus cupones.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return lstMsjesErrores.Count = 0
    End Function

#End Region

End Class
