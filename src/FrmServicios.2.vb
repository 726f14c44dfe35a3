' Lists services from the shared catalogue so the user can either maintain them (administration
' mode, modoAbm True) or pick one with an amount and VAT (selection mode). Constructors fix the
' mode and the filters; Load sets up lists and layout and runs the first Filtrar. Each grid
' selection puts the row's service into Cls.Servicio, and CargarServicio copies it into the detail
' controls. Habilitar switches between browsing and editing. btnGuardar saves through Cls inside
' one transaction, and btnAceptar returns a clone of the chosen service in Tag with DialogResult
' OK.
Option Compare Text
Option Explicit On

Imports modEntities
Imports modEntities.ClsEnumerados
Imports modFunciones.FuncUtiles
Imports modEstilos
Imports modCuentas

Public Class FrmServicios

    ''' <summary>
    ''' Holds the current service in Cls.Servicio and provides the connection and transaction used
    ''' by btnGuardar; most handlers read or replace Cls.Servicio.
    ''' </summary>
    Private Cls As New ClsServicios
    ''' <summary>
    ''' True only from the parameterless and session-only constructors; it decides the layout in
    ''' Load, whether the amount must be positive, and whether btnAceptar writes the typed amount
    ''' into the returned service.
    ''' </summary>
    Private modoAbm As Boolean = False
    ''' <summary>
    ''' An empty value means no restriction. Otherwise Filtrar keeps services whose tipo contains
    ''' this text ignoring case, and Load hides the type column.
    ''' </summary>
    Private soloTipo As String = ""
    Private soloAplicable As String = ""
    ''' <summary>
    ''' When set with a nonzero id, Filtrar lists only services found in its lstHabitacionServicio.
    ''' </summary>
    Private Habitacion As habitacion
    ''' <summary>
    ''' Service ids that Filtrar leaves out of the list; Nothing or empty excludes none.
    ''' </summary>
    Private lstBlackIds As List(Of Integer)
    ''' <summary>
    ''' Amount captured when Modificar starts; btnGuardar compares it with the new amount to decide
    ''' the contract prompt and the price-history row.
    ''' </summary>
    Private importeAnterior As Decimal = 0
    ''' <summary>
    ''' Starts as a new instance, so CargarServicio can read producto_id when no invoice line was
    ''' passed; only the last constructor replaces it.
    ''' </summary>
    Private FactLinea As New factura_linea
    Public Sub New()
        InitializeComponent()
        modoAbm = True
    End Sub

    ''' <summary>
    ''' Selection mode limited to the services of one room. Removing tsABM from its parent takes the
    ''' administration toolbar off the form, and mostrarIva shows or hides the VAT combo, column and
    ''' label together.
    ''' </summary>
    Public Sub New(Habitacion As habitacion, textoABuscar As String, mostrarIva As Boolean, Optional Tipo As String = "", Optional Aplicable As String = "")
        InitializeComponent()
        modoAbm = False

        tsABM.Parent.Controls.Remove(tsABM)

        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.Habitacion = Habitacion
    End Sub

    ''' <summary>
    ''' Selection mode that hides the given ids and starts with no search text.
    ''' </summary>
    Public Sub New(lstBlackIds As List(Of Integer), mostrarIva As Boolean, Tipo As String, Aplicable As String)
        InitializeComponent()
        modoAbm = False

        tsABM.Parent.Controls.Remove(tsABM)
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.lstBlackIds = lstBlackIds
    End Sub

    Public Sub New(textoABuscar As String, mostrarIva As Boolean, Optional Tipo As String = "", Optional Aplicable As String = "")
        InitializeComponent()
        modoAbm = False

        tsABM.Parent.Controls.Remove(tsABM)

        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
    End Sub

    ''' <summary>
    ''' The session object is assigned before InitializeComponent, so it is in place before any
    ''' control is built.
    ''' </summary>
    Public Sub New(ClsVarSes As modEntities.ClsVariablesSesion)
        ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()
        modoAbm = True
    End Sub

    Public Sub New(ClsVarSes As modEntities.ClsVariablesSesion, textoABuscar As String, mostrarIva As Boolean, Optional Tipo As String = "", Optional Aplicable As String = "")
        ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()
        modoAbm = False

        tsABM.Parent.Controls.Remove(tsABM)

        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
    End Sub

    ''' <summary>
    ''' Selection mode tied to an invoice line; CargarServicio uses the line's product to price
    ''' percentage-based services.
    ''' </summary>
    Public Sub New(textoABuscar As String, mostrarIva As Boolean, Tipo As String, Aplicable As String, FactLinea As factura_linea)
        InitializeComponent()
        modoAbm = False

        tsABM.Parent.Controls.Remove(tsABM)

        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.FactLinea = FactLinea
    End Sub

    Private Sub FrmServicios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim estilo As New ClsEstilo()
        estilo.AplicarEstilo(Me)

        ' Grid columns are predefined, so binding does not add a column for every property.
        dgvServicios.AutoGenerateColumns = False
        cbxIva.DataSource = ClsEnumerados.Instancia.lst_iva()
        ' CargarServicio finds items by the exact text stored in tipo, so these item strings must
        ' match the stored values.
        clbTipo.Items.AddRange(ClsEnumerados.Instancia.lstServicioTipo.ToArray)
        cbxAplicable.DataSource = ClsEnumerados.Instancia.lstServicioAplicable

        If modoAbm Then
            Me.Text = "Administrar Servicios"
            Habilitar(False)
            btnAceptar.Visible = False
            btnCancelar.Visible = False
        Else
            Me.Text = "Seleccionar Servicio"

            ' In selection mode the form is shortened by 60 pixels and the second panel of spcTodo
            ' is collapsed, leaving only the amount panel editable.
            Me.Height = Me.Height - 60
            spcTodo.Panel2Collapsed = True

            pnlImporte.Enabled = True
            pnlDatos.Enabled = False

            ' The fixed colour is set first, and AplicarPropiedad then applies the style's
            ' ColorResaltado value.
            lblImporte.ForeColor = ColorTranslator.FromOle(RGB(240, 204, 0))
            lblIva.ForeColor = ColorTranslator.FromOle(RGB(240, 204, 0))
            ClsEstilo.AplicarPropiedad(lblImporte, "ForeColor", "ColorResaltado")
            ClsEstilo.AplicarPropiedad(lblIva, "ForeColor", "ColorResaltado")

            ClsEstilo.AplicarPropiedad(lblCuenta, "ForeColor", "ColorResaltado2")
        End If


        ' The first filter uses any text passed to the constructor; binding the grid is what
        ' triggers selection and loading of the first service.
        btnBuscar_Click(Nothing, Nothing)

        ' With a prefilled search, focus text goes to the amount so the user can type it straight
        ' away.
        If txtBuscar.Text.Trim.Length > 0 Then
            txtImporte.SelectAll()
        Else
            txtBuscar.TextBox.SelectAll()
        End If

        ' Type and applicability columns are shown only when the list is not already restricted by
        ' them.
        colTipo.Visible = soloTipo = ""
        colAplicable.Visible = soloAplicable = ""

        nudDiasCarencia.Visible = cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES
        lblDiasCarencia.Visible = nudDiasCarencia.Visible

    End Sub

    ''' <summary>
    ''' Copies Cls.Servicio into the detail controls; it is called after every selection change,
    ''' after an empty result and when starting a new service.
    ''' </summary>
    Private Sub CargarServicio()
        With Cls.Servicio
            txtDescripcion.Text = .descripcion
            txtDetalle.Text = .detalle
            txtObservacion.Text = .observacion

            If Cls.Servicio.Cuenta.id > 0 Then
                lblCuenta.Text = CStr(Cls.Servicio.Cuenta.id)
                ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
            Else
                lblCuenta.Text = "(Buscar...)"
                ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
            End If

            ' Percentage services get their amount from the product's sale price on the list
            ' vListaPrecioAdic, e.g. a percentage of 10 on a price of 250 gives 25. Without an
            ' invoice product the amount stays 0.
            If Cls.Servicio.vPorcentajeAdic <> 0 Then
                txtImporte.Text = 0

                If FactLinea.producto_id <> 0 Then
                    Dim listaprecioid As Integer = CInt(.vListaPrecioAdic.id)
                    Dim precioproducto As Decimal = CDec(FactLinea.Producto.vPrecioVta(, listaprecioid))
                    txtImporte.Text = CStr(CDec(.vPorcentajeAdic * precioproducto / 100))
                End If
            Else
                txtImporte.Text = CStr(.importe)
            End If

            ' All types are unchecked first, so a previous service's types do not remain; then
            ' each comma-separated value in tipo is checked.
            For i As Integer = 0 To clbTipo.Items.Count - 1
                clbTipo.SetItemChecked(i, False)
            Next

            If .tipo <> "" Then
                Dim vec As String() = .tipo.Split(","c)

                For Each t As String In vec
                    clbTipo.SetItemChecked(clbTipo.Items.IndexOf(t), True)
                Next
            End If

            ' An empty aplicable leaves the combo on its previous value.
            If .aplicable <> "" Then cbxAplicable.Text = .aplicable
            cbxIva.Text = CStr(.iva)

            nudDiasCarencia.Value = .vDiasCarenciaAdic

        End With
    End Sub

    ''' <summary>
    ''' Habilitar(True) enters editing: the grid, search and navigation buttons are disabled and the
    ''' data panels and save buttons are enabled. False does the reverse, and btnAceptar also needs
    ''' a current row.
    ''' </summary>
    Private Sub Habilitar(valor As Boolean)
        dgvServicios.Enabled = Not valor
        btnAceptar.Enabled = Not valor And dgvServicios.CurrentRow IsNot Nothing
        btnCancelar.Enabled = Not valor
        txtBuscar.Enabled = Not valor
        btnBuscar.Enabled = Not valor
        btnNuevo.Enabled = Not valor
        btnModificar.Enabled = Not valor
        pnlDatos.Enabled = valor
        pnlImporte.Enabled = valor
        btnGuardar.Enabled = valor
        btnCancel.Enabled = valor
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Filtrar()
    End Sub


    ''' <summary>
    ''' Rebinds the grid to the in-memory catalogue, not the database. A service must pass every
    ''' condition: type, room, blacklist, applicability and text. Contains is case-sensitive
    ''' regardless of Option Compare Text, hence the ToUpper and ToLower calls, e.g. soloTipo "hab"
    ''' keeps tipo "Hotel,HAB". Empty search text matches every service because Contains("") is
    ''' True.
    ''' </summary>
    Private Sub Filtrar()
        Dim textoBuscar As String = txtBuscar.Text
        dgvServicios.DataSource = ClsEnumerados.Instancia.lstServicio _
        .Where(Function(s)
                   Return (soloTipo = "" Or s.tipo.ToUpper.Contains(soloTipo.ToUpper)) _
                   And (Me.Habitacion Is Nothing _
                             OrElse Me.Habitacion.id = 0 _
                             OrElse Me.Habitacion.lstHabitacionServicio.Exists(Function(x) x.servicio_id = s.id)) _
                   And (Me.lstBlackIds Is Nothing _
                             OrElse Me.lstBlackIds.Count = 0 _
                             OrElse Not Me.lstBlackIds.Exists(Function(x) x = s.id)) _
                   And (soloAplicable = "" Or s.aplicable.ToUpper.Contains(soloAplicable.ToUpper)) _
                   And (s.descripcion.ToLower.Contains(textoBuscar.ToLower) _
                    Or s.detalle.ToLower.Contains(textoBuscar.ToLower) _
                    Or s.observacion.ToLower.Contains(textoBuscar.ToLower) _
                    Or s.v_Cuenta.ToLower.Contains(textoBuscar.ToLower))
               End Function).ToList
    End Sub

    Private Sub txtBuscar_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBuscar.KeyDown
        If e.KeyCode = Keys.Enter Then Filtrar()
    End Sub

    Private Sub btnHistorialPrecios_Click(sender As Object, e As EventArgs) Handles btnHistorialPrecios.Click
        Using frm As New FrmHistorialPreciosServicio(Cls.Servicio)
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Cls.Servicio follows the current row. In selection mode the amount is typed only when the
    ''' service has neither a fixed amount nor a percentage, e.g. importe 0 and vPorcentajeAdic 0.
    ''' btnCancel also calls this directly with Nothing arguments.
    ''' </summary>
    Private Sub dgvServicios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvServicios.SelectionChanged
        If dgvServicios.CurrentRow IsNot Nothing Then
            Cls.Servicio = CType(dgvServicios.CurrentRow.DataBoundItem, servicio)

            ' Tied to the grid's state, so during editing, when the grid is disabled, Aceptar
            ' stays off.
            btnAceptar.Enabled = dgvServicios.Enabled

            If Not modoAbm Then
                pnlImporte.Enabled = True

                txtImporte.Enabled = CBool(Cls.Servicio.importe = 0 AndAlso
                                           Cls.Servicio.vPorcentajeAdic = 0)
            End If
        Else
            Cls.Servicio = Nothing

            btnAceptar.Enabled = False

            If Not modoAbm Then pnlImporte.Enabled = False
        End If

        CargarServicio()
    End Sub

    ''' <summary>
    ''' An empty result leaves no current row, so the selection state is cleared here explicitly.
    ''' </summary>
    Private Sub dgvServicios_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvServicios.DataBindingComplete
        If dgvServicios.RowCount = 0 Then
            Cls.Servicio = Nothing

            btnAceptar.Enabled = False

            If Not modoAbm Then pnlImporte.Enabled = False

            CargarServicio()
        End If
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Cls.Servicio = Nothing
        ' 'N' and 'U' are the row states set here for new and modified services; btnGuardar checks
        ' the state against 'D' before recording price history.
        Cls.Servicio.EstadoFila = "N"c
        CargarServicio()
        Habilitar(True)
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Cls.Servicio.EstadoFila = "U"c
        Habilitar(True)

        ' Captured after editing starts and before any change, so btnGuardar can detect an amount
        ' change.
        importeAnterior = Cls.Servicio.importe
    End Sub

    Private Sub btnBuscarCuenta_Click(sender As Object, e As EventArgs) Handles btnBuscarCuenta.Click
        Using DlgCta As New DlgCuenta(ClsVariablesSesion.Instancia)

        ' The account dialog returns its chosen cuenta in Tag. The label shows the account id, or
        ' a placeholder when the id is not positive, the same rule used in CargarServicio and
        ' btnQuitarCuenta.
        If DlgCta.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cls.Servicio.Cuenta = CType(DlgCta.Tag, cuenta)

            If Cls.Servicio.Cuenta.id > 0 Then
                lblCuenta.Text = CStr(Cls.Servicio.Cuenta.id)
                ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
            Else
                lblCuenta.Text = "(Buscar...)"
                ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
            End If
        End If
        End Using
    End Sub

    Private Sub btnQuitarCuenta_Click(sender As Object, e As EventArgs) Handles btnQuitarCuenta.Click
        ' The label is refreshed with the same rule used after choosing an account.
        Cls.Servicio.Cuenta = Nothing

        If Cls.Servicio.Cuenta.id > 0 Then
            lblCuenta.Text = CStr(Cls.Servicio.Cuenta.id)
            ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
        Else
            lblCuenta.Text = "(Buscar...)"
            ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
        End If
    End Sub

    Private Sub FrmServicios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form by the same path as the Cancelar button.
        If e.KeyCode = Keys.Escape Then btnCancelar_Click(Nothing, Nothing)
    End Sub


    Private Sub txtDescripcion_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtDescripcion.Validating
        With CType(sender, TextBox)

            ' The description is required only while the box is enabled, that is, during editing;
            ' e.Cancel keeps focus on it.
            If .Enabled AndAlso .Text.Trim.Length = 0 Then
                ErrorProvider1.SetError(sender, "Indique el dato")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(sender, Nothing)
            End If
        End With
    End Sub

    Private Sub txtImporte_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtImporte.Validating
        With CType(sender, TextBox)
            ' Non-numeric text becomes "0" before checking, so "abc" turns into 0 and, in
            ' selection mode, raises the must-be-positive error.
            If Not IsNumeric(.Text) Then .Text = "0"

            If .Enabled AndAlso Not modoAbm AndAlso CDec(.Text) <= 0 Then
                ErrorProvider1.SetError(sender, "El importe debe ser mayor a cero")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(sender, Nothing)
            End If
        End With

    End Sub

    Private Sub txtImporte_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtImporte.KeyPress
        ' In selection mode Enter validates and accepts at once. Other keys go through contDecimal
        ' with 2 as its last argument, and its result replaces the typed character.
        If e.KeyChar = Chr(Keys.Enter) And Not modoAbm Then
            txtImporte_Validating(sender, New System.ComponentModel.CancelEventArgs)
            btnAceptar_Click(Nothing, Nothing)
        Else
            e.KeyChar = contDecimal(sender, e.KeyChar, , 2)
        End If
    End Sub

    Private Sub btnBuscarCuenta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles btnBuscarCuenta.Validating, btnQuitarCuenta.Validating

    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click


        ' ValidateChildren runs the Validating handlers above; nothing is saved if any of them
        ' cancels.
        If Me.ValidateChildren Then
            Dim cambiarAContratosAVigentes As Boolean = False
            Dim importeServicioCambio As Boolean = False
            Dim OK As Boolean

            With Cls.Servicio
                .descripcion = txtDescripcion.Text
                .detalle = txtDetalle.Text
                .observacion = txtObservacion.Text
                .cuenta_id = .Cuenta.id

                ' Checked types are joined with commas and the trailing comma is removed, e.g. A
                ' and B give "A,B", the format CargarServicio splits.
                .tipo = ""
                For Each tt In clbTipo.CheckedItems
                    .tipo &= tt & ","
                Next
                If .tipo.Length > 0 Then .tipo = .tipo.Substring(0, .tipo.Length - 1)

                .aplicable = cbxAplicable.Text

                .importe = CDec(txtImporte.Text)
                ' A price-history row is due only for an existing service whose amount changed and
                ' whose state is not 'D'.
                importeServicioCambio = CBool(.id > 0 _
                                                AndAlso importeAnterior <> .importe _
                                                AndAlso .EstadoFila <> "D")

                .iva = CDec(cbxIva.Text)

                ' A zero in the control leaves vDiasCarenciaAdic unchanged.
                If nudDiasCarencia.Value <> 0 Then .vDiasCarenciaAdic = CInt(nudDiasCarencia.Value)

                ' The prompt appears only when the contrato_servicio table exists, the service
                ' already has contracts, and the amount changed.
                If .id > 0 _
                AndAlso ClsEnumerados.Instancia.lstTables.Find(Function(x) x.name = "contrato_servicio") IsNot Nothing _
                AndAlso contrato_servicio.getCantidad(.id, Cls.getConn) > 0 _
                AndAlso importeAnterior <> .importe Then
                    If MessageBox.Show("¿Desea actualizar el precio a todos los Contratos vigentes existentes?", "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then cambiarAContratosAVigentes = True
                End If

            End With

            ' PersistirServicio and the history insert share Cls.gettrn, so both are committed
            ' together or rolled back together. The history row keeps the previous amount with the
            ' session time and user.
            Cls.IniciarTrn()

            OK = False

            Try
                Cls.PersistirServicio(cambiarAContratosAVigentes)

                If importeServicioCambio Then
                    Dim servpreciohistorico As New servicio_precio_historico
                    servpreciohistorico.servicio_id = Cls.Servicio.id
                    servpreciohistorico.importe = importeAnterior
                    servpreciohistorico.fecha = ClsVariablesSesion.Instancia.FechaHora
                    servpreciohistorico.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    servpreciohistorico.EstadoFila = "N"c

                    servpreciohistorico.Insert(Cls.getConn, Cls.gettrn)
                End If

                Cls.gettrn.Commit()
                OK = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbNewLine &
                                ex.Message)
            End Try

            ' On success the list is refreshed from the catalogue and the form leaves editing
            ' mode.
            If OK Then
                MessageBox.Show("Los datos se guardaron correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Filtrar()
                btnCancel_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves editing and reloads the detail controls from the current grid row, dropping unsaved
    ''' edits shown in the controls.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Habilitar(False)
        Cls.Servicio = Nothing
        dgvServicios_SelectionChanged(Nothing, Nothing)
        txtBuscar.TextBox.SelectAll()
    End Sub

    ''' <summary>
    ''' Accepts only a valid, saved service (id above 0). A clone is returned so changes do not
    ''' touch the catalogue object. In selection mode the typed amount and VAT are written to the
    ''' clone, with VAT 0 when the VAT combo is hidden. Callers read the result from Tag.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If Me.ValidateChildren Then
            If Cls.Servicio.id > 0 Then
                If Not modoAbm AndAlso CDec(txtImporte.Text) <= 0 Then
                    ErrorProvider1.SetError(txtImporte, "El importe debe ser mayor a cero")
                    If txtImporte.Enabled Then txtImporte.Focus()
                Else
                    Dim aux As servicio = Cls.Servicio.Clone

                    If Not modoAbm Then
                        aux.importe = CDec(txtImporte.Text)
                        If cbxIva.Visible = True Then
                            aux.iva = CDec(cbxIva.Text)
                        Else
                            aux.iva = 0
                        End If
                    End If
                    Me.Tag = aux
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub dgvServicios_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvServicios.CellDoubleClick
        btnAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub dgvServicios_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvServicios.KeyDown
        If e.KeyCode = Keys.Enter Then
            dgvServicios_CellDoubleClick(Nothing, Nothing)
            ' SuppressKeyPress stops the grid from also moving to the next row on Enter.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub dgvServicios_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvServicios.CellMouseDown
        ' A right-click moves the current cell first, so the context menu acts on the row under
        ' the pointer.
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            dgvServicios.CurrentCell = dgvServicios.Rows(e.RowIndex).Cells(e.ColumnIndex)
        End If
    End Sub

    Private Sub cmsServicios_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsServicios.Opening
        ' Price history is offered only in administration mode and for a saved service.
        btnHistorialPrecios.Enabled = modoAbm AndAlso Cls.Servicio IsNot Nothing AndAlso Cls.Servicio.id > 0
    End Sub

End Class
