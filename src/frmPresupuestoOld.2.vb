' Edits a client quote (presupuesto) in a Windows Forms window. The window is opened either for a
' new quote or to edit an existing one. Line entry follows a set order: a product search fills the
' line text boxes, Validating checks quantity and price, and Agregar writes the line into the
' quote's line list, which a BindingSource shows in the grid. The grid buttons then change lines
' in place and call ResetBindings to refresh the grid and the total. The shared Cls object carries
' the quote, the line being edited and the last product selection between handlers. Accepting the
' form saves the quote inside a transaction and then opens its report. Option Compare Text makes
' every string comparison here case-insensitive, including the EstadoFila flags and the recargo
' button caption.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modStock
Imports modReportes
Imports modTesoreria

Imports modEstilos
Imports modPermisos
Imports modProduccion

Public Class frmPresupuestoOld
    ''' <summary>
    ''' Holds the state that all handlers share: the quote, the line being built or edited, the last
    ''' product picked in the search dialog, and the transaction used when saving.
    ''' </summary>
    Private Cls As ClsPresupuesto = New ClsPresupuesto
    Private producto = 0
    ''' <summary>
    ''' Sits between the quote's line list and the grid. Code that changes the list calls
    ''' ResetBindings on it so the grid shows the new values.
    ''' </summary>
    Dim bgsPresupuestoLinea As New BindingSource


    'Constructor para un nuevo presupuesto
    Public Sub New(Cli As cliente, VariableSesion As ClsVariablesSesion)
        InitializeComponent()
        ' Replaces the session object that the rest of the form reads through
        ' modEntities.ClsVariablesSesion.Instancia.
        modEntities.ClsVariablesSesion.Instancia = VariableSesion
        Cls.Presupuesto.Cliente = Cli
        Cls.Presupuesto.entidad_id = Cli.entidad_id
        Cls.Presupuesto.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
        Cls.Presupuesto.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
        ' "N" marks the quote as new. Load then keeps the generated number, and Aceptar checks
        ' that number for duplicates.
        Cls.Presupuesto.EstadoFila = "N"

    End Sub

    'Constructor pasandole un presupuesto para modificar
    Public Sub New(Presupuesto As presupuesto, VariableSesion As ClsVariablesSesion)
        InitializeComponent()
        modEntities.ClsVariablesSesion.Instancia = VariableSesion
        Cls.Presupuesto = Presupuesto
        ' "U" tells Load to show the stored number, date, observations and medio instead of new
        ' values.
        Cls.Presupuesto.EstadoFila = "U"

    End Sub


    'Carga datos al formulario
    Private Sub FrmPresupuesto_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)

        dgvPresupuestoLinea.AutoGenerateColumns = False
        ' Binds the entity's own list, so lines added to or removed from it appear in the grid
        ' after a reset.
        bgsPresupuestoLinea.DataSource = Cls.Presupuesto.lstPresupuestoLinea
        dgvPresupuestoLinea.DataSource = bgsPresupuestoLinea

        Me.Text = "Presupuesto para " + Cls.Presupuesto.Cliente.AyN

        lblNroSuc.Text = FuncUtiles.CerosAIzq(modEntities.ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True)
        ' Offers a proposed number taken from ReturnLastNro. Aceptar joins it with the branch
        ' number as "branch-number".
        lblNro.Text = FuncUtiles.CerosAIzq(Cls.Presupuesto.ReturnLastNro, 8, "0", True)

        With cbxMedios
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = modEntities.ClsEnumerados.Instancia.lst_medios
        End With

        txtCantidad.Text = 0

        ' In edit mode the stored number overwrites the labels filled just above. For example,
        ' "0003-00000125" gives "0003" from Substring(0, 4) and "00000125" from Substring(5, 8),
        ' which skips the hyphen at index 4.
        If Cls.Presupuesto.EstadoFila = "U" Then
            With Cls.Presupuesto
                lblNroSuc.Text = Cls.Presupuesto.nro_presupuesto.Substring(0, 4)
                lblNro.Text = Cls.Presupuesto.nro_presupuesto.Substring(4 + 1, 8)
                txtObservaciones.Text = .observaciones
                dtpFecha.Value = .fechahora
                cbxMedios.Text = .medio
            End With
        End If


        txtProducto.Text = ""

        txtProducto.Select()
    End Sub

    'Al apretar enter en el textbox, hace click en el boton
    Private Sub txtProducto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtProducto.KeyPress
        ' Enter (character 13) in the product box starts the search.
        If e.KeyChar = Chr(13) Then
            Call btnBuscarProducto_Click(Nothing, Nothing)
        End If
    End Sub

    'Busca el prodcuto con las qu se armo el texbox y permite seleccionar cantidad y precio
    Private Sub btnBuscarProducto_Click(sender As Object, e As EventArgs) Handles btnBuscarProducto.Click
        ' Opens the product and quantity dialog with the typed text as the search term. On OK the
        ' dialog returns its selection through Tag.
        Dim f = New DlgProductoCantidad(Nothing, 0, Nothing, "", txtProducto.Text, True, 0, "", Nothing, False, "", False, False)
        If f.ShowDialog() = DialogResult.OK Then
            Cls.ProductoCantidad = Nothing
            Cls.ProductoCantidad = f.Tag
            ' A product whose client price is zero or negative is rejected, so it never reaches
            ' the line text boxes.
            If Cls.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(Cls.ProductoCantidad.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente) > 0 Then
                btnAgregar.Enabled = True
                Cls.PresupuestoLinea = Nothing
                With Cls.PresupuestoLinea

                End With
                txtProducto.Text = ""
                txtDescripcion.Text = Cls.ProductoCantidad.v_Descripcion
                txtCantidad.Text = Convert.ToDecimal(Cls.ProductoCantidad.v_CantidadSeleccionada).ToString("N2")
                ' Rounds the price to two decimals for display. The user can then lower it within
                ' the limits checked in txtPrecio_Validating.
                txtPrecio.Text = Math.Round(Cls.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(Cls.ProductoCantidad.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente), 2)

                txtPrecio.Focus()
                txtPrecio.Select()
            Else
                MessageBox.Show("No se puede presupuestar un producto con precio cero.", "Precio Cero", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
        f.Dispose()

    End Sub

    'Boton para agregar una linea
    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        ' ValidateChildren raises the Validating events of the quantity and price boxes. If either
        ' one cancels, nothing is added.
        If Me.ValidateChildren() Then
            With Cls.PresupuestoLinea
                'Si no estamos modificando una linea
                If .EstadoFila <> "U" Then
                    .producto_id = Cls.ProductoCantidad.producto_id
                End If
                .Producto = Cls.ProductoCantidad.Producto

                .descripcion = txtDescripcion.Text
                ' Formatting with "N2" and assigning the text back stores the value rounded to two
                ' decimals. For example, 12.345 is stored as 12.35.
                .precio = Convert.ToDecimal(txtPrecio.Text).ToString("N2")
                .cantidad = Convert.ToDecimal(txtCantidad.Text).ToString("N2")
                'Si estoy en modo modificar, se agrega a la grilla. Si no es modificar, se agrega unicamente a la lista.
                If .EstadoFila = "U" Then
                    dgvPresupuestoLinea.Enabled = True
                    btnAgregar.Image = My.Resources.Resources.add
                Else
                    Cls.Presupuesto.lstPresupuestoLinea.Add(Cls.PresupuestoLinea)
                End If
                clear()
                ' Refreshing the bindings fires DataBindingComplete, which updates the total
                ' label.
                bgsPresupuestoLinea.ResetBindings(False)
                btnAgregar.Enabled = False
                txtProducto.Focus()
                ' Clears the working line and product so the next entry starts from a new search.
                Cls.PresupuestoLinea = Nothing
                Cls.ProductoCantidad = Nothing
            End With
        End If
    End Sub

    'Limpia los objetos de linea
    Public Sub clear()
        txtDescripcion.Text = ""
        txtCantidad.Text = 0
        txtPrecio.Text = 0
        txtProducto.Text = ""
    End Sub

    'Modifica una linea
    Private Sub btnModificar_Click(sender As Object, e As EventArgs)

        'Valida que se haya seleccionado unicamente 1 elemento
        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then

            ' Takes the grid's current row object, which is the same instance held in the quote's
            ' list, so later edits change the quote directly.
            Cls.PresupuestoLinea = bgsPresupuestoLinea(bgsPresupuestoLinea.Position)

            With Cls.PresupuestoLinea
                .EstadoFila = "U"
                txtDescripcion.Text = .descripcion
                txtCantidad.Text = .cantidad
                txtPrecio.Text = Math.Round(.precio, 2)
            End With

            ' The grid stays disabled while one line is edited, so the selection cannot move to
            ' another row before Agregar saves the change.
            dgvPresupuestoLinea.Enabled = False
            btnAgregar.Image = My.Resources.Resources.modif
            btnAgregar.Enabled = True
            txtProducto.Focus()

        End If

    End Sub

    'Despues que se pobla la grilla, actualiza el label de precio total
    Private Sub dgvPresupuestoLinea_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestoLinea.DataBindingComplete

        ' Reads the total from the quote entity whenever the grid is rebound, and leaves the label
        ' empty when there are no lines.
        If dgvPresupuestoLinea.RowCount > 0 Then
            lblTotal.Text = Cls.Presupuesto.vPrecioTotal
        Else
            lblTotal.Text = ""
        End If

    End Sub

    'Elimina una linea del grid
    Private Sub EliminarToolStripMenuItem_Click(sender As Object, e As EventArgs)

        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then
            ' Removes the grid's current item from the entity list, then refreshes the grid, which
            ' also updates the total.
            Cls.Presupuesto.lstPresupuestoLinea.Remove(bgsPresupuestoLinea(bgsPresupuestoLinea.Position))
            bgsPresupuestoLinea.ResetBindings(False)
        End If
    End Sub

    'Calcula el subtotal cuando se ingresa algo en los texbox
    Private Sub txtDescuento_TextChanged(sender As Object, e As EventArgs) Handles txtPrecio.TextChanged, txtCantidad.TextChanged
        ' Recomputes the line subtotal only when both boxes parse as numbers, so CDec in
        ' CalculoSubtotal gets valid input.
        If IsNumeric(txtCantidad.Text) And IsNumeric(txtPrecio.Text) Then
            Call CalculoSubtotal()
        End If
    End Sub

    'Calcula el subtotal cuando se ingresa algo en los texbox
    Private Sub txtCantidad_TabIndexChanged(sender As Object, e As EventArgs) Handles txtCantidad.TabIndexChanged
        If IsNumeric(txtCantidad.Text) Then
            Call CalculoSubtotal()
        End If
    End Sub

    'Calcula el subtotal de la linea
    Sub CalculoSubtotal()
        ' Math.Round on Decimal sends midpoints to the even digit. For example, a price of 2.5
        ' times a quantity of 0.05 gives 0.125, which is shown as 0.12.
        lblSubTot.Text = Math.Round(CDec(txtPrecio.Text) * CDec(txtCantidad.Text), 2)
    End Sub

    'Acepta los cambios del presupuesto
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Builds the number from the labels before the duplicate check so Exists can test the
        ' number as entered.
        Cls.Presupuesto.nro_presupuesto = lblNroSuc.Text + "-" + lblNro.Text
        If Cls.Presupuesto.Exists And Cls.Presupuesto.EstadoFila = "N" Then
            MessageBox.Show("El numero de presupuesto " & Cls.Presupuesto.nro_presupuesto & " ya existe", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            lblNro.Text = FuncUtiles.CerosAIzq(Cls.Presupuesto.ReturnLastNro, 8, "0", True)
            MessageBox.Show("Se actualizo el número de ", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
        ' A quote with no lines is never saved. The user only gets a warning.
        If dgvPresupuestoLinea.RowCount > 0 Then
            Dim guardado As Boolean
            With Cls.Presupuesto
                .nro_presupuesto = lblNroSuc.Text + "-" + lblNro.Text
                .observaciones = txtObservaciones.Text
                .fechahora = dtpFecha.Value
                .medio = cbxMedios.Text
                .usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                .Usuario = modEntities.ClsVariablesSesion.Instancia.Usuario

                ' The transaction has to exist before PersistirPresupuesto runs so the commit or
                ' rollback below covers the whole save.
                Cls.IniciarTrn()

                Try

                    ' Saves the quote with the id of the first entry in the currency list.
                    Cls.PersistirPresupuesto(modEntities.ClsEnumerados.Instancia.lst_Moneda.First.id)
                    Cls.gettrn.Commit()
                    Me.DialogResult = DialogResult.OK
                    guardado = True

                Catch ex As Exception
                    ' On any failure the transaction is rolled back and the handler exits, so the
                    ' form stays open with the entered data.
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.cargarError & vbCrLf & ex.Message, "¡Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                ' Printing only happens after a successful commit.
                If guardado Then Call ImprimirPresupuesto(Cls.Presupuesto)
                Me.Close()
            End With
        Else
            MessageBox.Show("Debe agregar alguna linea al presupuesto antes de guardar", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Permite imprimir un presupuesto 
    ''' </summary>
    ''' <param name="presupuesto"></param>
    ''' <remarks></remarks>
    Sub ImprimirPresupuesto(presupuesto As presupuesto)
        ' Builds the quote report for this session, loads the saved quote into it and shows the
        ' viewer without waiting, so the viewer stays open after this form closes.
        Dim frm As New FrmConsultaReports
        Dim rpt As New modReportes.rptPresupuesto(modEntities.ClsVariablesSesion.Instancia)
        rpt.CargarDatos(presupuesto, False)
        frm.ReportViewer1.Report = rpt
        frm.ReportViewer1.RefreshReport()
        frm.Show()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub txtCantidad_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtCantidad.Validating
        ' With Option Strict off, the text is compared as a number. A formatted zero such as
        ' "0.00" still fails, which blocks Agregar.
        If txtCantidad.Text = 0 Then
            ErrorProvider1.SetError(txtCantidad, "Cantidad debe ser mayor a 0")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(txtCantidad, Nothing)
        End If
    End Sub

    Private Sub txtPrecio_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPrecio.Validating
        ' A blank or zero price always fails. The discount limits below only apply when a product
        ' with a positive id is selected.
        If txtPrecio.Text.Trim.Equals("") OrElse CDec(txtPrecio.Text) = 0 Then
            ErrorProvider1.SetError(txtPrecio, "El Precio debe ser mayor a 0")
            e.Cancel = True
        ElseIf Cls.ProductoCantidad.producto_id > 0 Then
            ' Each limit is the reference client price minus a percentage taken from the
            ' parameters, with 5, 10 and 50 passed alongside the keys. For example, with those
            ' percentages and a reference of 200, the limits are 190, 180 and 100.
            Dim PrecioReferencia As Decimal = Cls.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(Cls.ProductoCantidad.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente)
            Dim Porc01Value As String = modEntities.parametro.GetValor("PORC_01_MODIFICACION_PRECIO", 5, "Valor del porcentaje que permite modificar el precio para abajo sin permisos")
            Dim PrecioPermitido01 As Decimal = CDec(PrecioReferencia * (1 - Porc01Value / 100))
            Dim Porc02Value As String = modEntities.parametro.GetValor("PORC_02_PRECIO_MENOR_CON_AUTORIZACION", 10, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
            Dim PrecioPermitido02 As Decimal = CDec(PrecioReferencia * (1 - Porc02Value / 100))
            Dim Porc03Value As Integer = modEntities.parametro.GetValor("PORC_03_PRECIO_PARA_LICITACION", 50, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
            Dim PrecioPermitido03 As Decimal = CDec(PrecioReferencia * (1 - Porc03Value / 100))

            ' For this one client id there is an extra, lower limit. It requires the
            ' MODIFICAR_PRECIO_PARA_LICITACION permission.
            If Cls.Presupuesto.Cliente.id = 11078 Then
                ' The branches are checked from the highest limit down. A price at or above the
                ' first limit passes without any check. The lower limits pass only if the
                ' permission call returns true, first with False and then with True as its third
                ' argument. Because And does not short-circuit, the permission calls run even when
                ' the price is below that limit.
                If CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido01) Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido02) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido02) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido03) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "MODIFICAR_PRECIO_PARA_LICITACION", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido03) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "MODIFICAR_PRECIO_PARA_LICITACION", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                Else
                    ErrorProvider1.SetError(txtPrecio, "El Precio es menor al permitido.")
                    e.Cancel = True
                End If
            Else
                ' For all other clients only the first two limits apply. Any price below the
                ' second limit is rejected.
                If CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido01) Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido02) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                ElseIf CDbl(txtPrecio.Text) >= CDbl(PrecioPermitido02) And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)
                Else
                    ErrorProvider1.SetError(txtPrecio, "El Precio es menor al permitido.")
                    e.Cancel = True
                End If

            End If

        End If
    End Sub


    Private Sub txtDecimal_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCantidad.KeyPress, txtPrecio.KeyPress
        If e.KeyChar = Chr(13) Then
            ' Enter in the quantity or price box runs Agregar with its usual validation.
            Call btnAgregar_Click(Nothing, Nothing)
        Else
            ' Every other key goes through FuncUtiles.contDecimal, and the character it returns
            ' replaces the typed one.
            e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, False, 4)
        End If
    End Sub

    Private Sub txtDescripcion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDescripcion.KeyPress
        If e.KeyChar = Chr(13) Then
            Call btnBuscarProducto_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnAgregarRecargo_Click(sender As Object, e As EventArgs) Handles btnRecargo.Click
        If dgvPresupuestoLinea.RowCount > 0 Then
            ' The button caption stores the state of the recargo: one caption adds a surcharge,
            ' the other resets the prices.
            If btnRecargo.Text = "Agregar Recargo" Then
                Dim msgCorrecto As Boolean = False

                Dim a As New FrmIngresar("Ingresar el recargo correspondiente en porcentaje.", "Recargo", 0, "D", 0, False, True)
                If a.ShowDialog = DialogResult.OK Then
                    Dim Dato = a.Tag
                    ' Surcharges above 99 percent are rejected. Otherwise each line price goes up
                    ' by its rounded percentage, so 150 with a 10 percent surcharge becomes
                    ' 165.00.
                    If Dato > 99 Then
                        MessageBox.Show("El porcentaje de recargo no puede ser mayor al 99%.")
                    Else
                        For Each li In Cls.Presupuesto.lstPresupuestoLinea
                            Dim m = li
                            m.precio += Math.Round((li.precio * Dato) / 100, 2)
                        Next
                        bgsPresupuestoLinea.ResetBindings(False)
                        btnRecargo.Text = "Reiniciar Precios"
                    End If

                End If
            ElseIf btnRecargo.Text = "Reiniciar Precios" Then
                ' The reset recalculates each price from its product for the client and sets
                ' descuento to zero. This also discards prices changed through F3 or the dialog.
                For Each pres In Cls.Presupuesto.lstPresupuestoLinea
                    With pres
                        .precio = .Producto.ObtenerPrecioVtaCliente(.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente)
                        .descuento = 0.00
                    End With
                Next
                bgsPresupuestoLinea.ResetBindings(False)
                btnRecargo.Text = "Agregar Recargo"
            End If

        End If
    End Sub

    Private Sub dgvPresupuestoLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuestoLinea.SelectionChanged
        If dgvPresupuestoLinea.CurrentRow IsNot Nothing Then
            Cls.PresupuestoLinea = Nothing
            ' Selecting a row makes it the working line and disables Agregar. Agregar is enabled
            ' again by a product search, by Modificar, or by leaving the description box.
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
            btnAgregar.Enabled = False
        End If
    End Sub

    Private Sub txtDescripcion_Leave(sender As Object, e As EventArgs) Handles txtDescripcion.Leave
        btnAgregar.Enabled = True
    End Sub

    Private Sub btnFormaPago_Click(sender As Object, e As EventArgs) Handles btnFormaPago.Click
        ' Opens the payment dialog with the quote total. The payment it returns through Tag is
        ' only written into the observations text.
        Dim dlg As Form = New FrmPago(modEntities.ClsVariablesSesion.Instancia, True, Cls.Presupuesto.vPrecioTotal, Nothing, DateTime.MinValue, True, Nothing, 1)
        dlg.MdiParent = Nothing
        If dlg.ShowDialog = DialogResult.OK Then
            Dim pag As pago = dlg.Tag
            With Cls.Presupuesto
                'Informar la forma de pago
                If txtObservaciones.Text.Length > 0 Then
                    txtObservaciones.Text &= vbCrLf + " | "
                End If
                If pag.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    txtObservaciones.Text += pag.PagoTarjeta.v_TarjetaNombre
                    ' Works out the installment amount from the total plus the card surcharge,
                    ' rounded to a whole number. For example, a total of 1000 with a surcharge of
                    ' 100 in 3 installments gives 366.67, shown as 367.
                    txtObservaciones.Text += " " & pag.PagoTarjeta.cuotas & " cuotas de " & "$" & Math.Round((Cls.Presupuesto.vPrecioTotal + pag.vRecargoPesos) / pag.PagoTarjeta.cuotas)
                Else
                    txtObservaciones.Text += pag.Forma_pago.nombre
                End If
            End With
        End If
    End Sub

    Private Sub btnSeleccionarCantidad_Click(sender As Object, e As EventArgs) Handles btnSeleccionarCantidad.Click
        If dgvPresupuestoLinea.CurrentRow Is Nothing Then Exit Sub
        Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
        Dim a As New FrmIngresar("Ingresar la cantidad a presupuestar.", "Cantidad", 0, "D", 0, False, True)
        If a.ShowDialog = DialogResult.OK Then
            Dim Dato = a.Tag
            ' A negative quantity is rejected. A quantity of zero removes the line from the quote.
            If Dato < 0 Then
                MessageBox.Show("La cantidad no puede ser menor a cero.")
            Else
                Cls.PresupuestoLinea.cantidad = Convert.ToDecimal(Dato).ToString("N2")
                If Cls.PresupuestoLinea.cantidad = 0 Then
                    Cls.Presupuesto.lstPresupuestoLinea.Remove(Cls.PresupuestoLinea)
                End If
                bgsPresupuestoLinea.ResetBindings(False)
            End If
        End If
    End Sub

    Private Sub btnAgregarDesc_Click(sender As Object, e As EventArgs) Handles btnAgregarDesc.Click
        'Si se selecciono una sola linea
        If dgvPresupuestoLinea.SelectedRows.Count = 1 AndAlso modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION DE LINEA", True, "", "Creado dinamicamente, agregar descripcion") Then
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
            Dim a As Form = New FrmIngresar(New ClsVarios() With {.parMensaje = "Ingrese la nueva descripción:",
                                                                  .parNombreTxt = "Descripción",
                                                                  .parQueMostrar = 1, .parTipoDato = "S", .parDatoDefectoTxt = ""})
            If a.ShowDialog = DialogResult.OK Then
                ' The dialog returns its result object through Tag, and only the salDatoTxt text
                ' is used as the new description.
                Cls.PresupuestoLinea.descripcion = a.Tag.salDatoTxt
                bgsPresupuestoLinea.ResetBindings(False)
            End If
        End If
    End Sub

    Private Sub btnModificarPrecio_Click(sender As Object, e As EventArgs) Handles btnModificarPrecio.Click
        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem

            Dim ClsP As New ClsProducto
            Dim Devolver As String = ClsP.ModificarPrecio(Cls.Presupuesto.Cliente, Cls.PresupuestoLinea.Producto)
            ' An empty string from ModificarPrecio means no new price. Otherwise the text becomes
            ' the line price and only the current grid row is refreshed.
            If Devolver.Length > 0 Then
                Cls.PresupuestoLinea.precio = CDec(Devolver)
                bgsPresupuestoLinea.ResetCurrentItem()
            End If
        End If
    End Sub

    Private Sub txtCantidad_Leave(sender As Object, e As EventArgs) Handles txtCantidad.Leave
        ' Shows the quantity in "N2" format when the box loses focus. Text that is not a number
        ' becomes zero, which validation then rejects.
        txtCantidad.Text = If(IsNumeric(txtCantidad.Text), Convert.ToDecimal(txtCantidad.Text), 0D).ToString("N2")
    End Sub

    Private Sub txtPrecio_Leave(sender As Object, e As EventArgs) Handles txtPrecio.Leave
        ' The same formatting applies to the price. Text that is not a number becomes zero, which
        ' fails the price validation.
        txtPrecio.Text = If(IsNumeric(txtPrecio.Text), Convert.ToDecimal(txtPrecio.Text), 0D).ToString("N2")
    End Sub

    Private Sub frmPresupuesto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 edits the quantity and F3 edits the price of the current row, but only when the grid
        ' has at least one line.
        If dgvPresupuestoLinea.RowCount > 0 Then
            If e.KeyValue = Keys.F2 Then
                btnSeleccionarCantidad_Click(Nothing, Nothing)
            End If
            If e.KeyValue = Keys.F3 Then
                btnModificarPrecio_Click(Nothing, Nothing)
            End If
        End If
    End Sub
End Class
