' Builds a quote for one client. A product is picked in a product-quantity dialog and edited in
' the text boxes, then added to the quote's line list, which is bound to the grid; the finished
' quote is saved in one transaction and printed. The constructor sets the mode: a client starts a
' new quote (EstadoFila "N") and an existing quote opens for editing ("U"). Cls carries the shared
' state between handlers: the quote, the line being edited and the last chosen product-quantity.
' Option Compare Text makes string comparisons in this file ignore case, including the btnRecargo
' caption checks.
Option Compare Text

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports modEntities
Imports modEntities.ClsVariablesSesion
Imports modEntities.ClsMain
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modEstilos
Imports modReportes
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI
Imports modPermisos

Public Class frmPresupuestoOld
    ''' <summary>
    ''' Shared state for every handler: the quote with its line list, the current line, the selected
    ''' product-quantity and the save transaction.
    ''' </summary>
    Private Cls As New ClsPresupuesto
    Private producto = 0
    ''' <summary>
    ''' Sits between lstPresupuestoLinea and the grid; handlers call ResetBindings after each change
    ''' to the list or its items so the grid and the total refresh.
    ''' </summary>
    Private bgsPresupuestoLinea As New BindingSource

#Region "new"

    ''' <summary>
    ''' New-quote mode: takes client, entity, branch and user from the arguments and session; "N"
    ''' later turns on the duplicate-number check in btnAceptar_Click.
    ''' </summary>
    Public Sub New(ByVal Cli As cliente, ByVal VariableSesion As ClsVariablesSesion)

        InitializeComponent()

        ' Must be assigned before Instancia.Sucursal and Instancia.Usuario are read just below.
        Instancia = VariableSesion 'cargo las variable de sesion inici con modpermisos'

        Cls.Presupuesto.Cliente = Cli
        Cls.Presupuesto.entidad_id = Cli.entidad_id
        Cls.Presupuesto.sucursal_id = Instancia.Sucursal.id
        Cls.Presupuesto.usuario_id = Instancia.Usuario.id
        Cls.Presupuesto.EstadoFila = "N"


    End Sub

    ''' <summary>
    ''' Edit mode: reuses the given quote; "U" makes Load restore its number, notes, date and
    ''' payment medium instead of proposing a new number.
    ''' </summary>
    Public Sub New(ByVal Presupuesto As presupuesto, ByVal VariableSesion As ClsVariablesSesion)

        InitializeComponent()

        Instancia = VariableSesion 'cargo las variable de sesion inici con modpermisos'
        Cls.Presupuesto = Presupuesto
        Cls.Presupuesto.EstadoFila = "U"

    End Sub

#End Region

    Private Sub FrmPresupuesto_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ClsEstilo.AplicarEstilo(Me, Instancia)

        dtpFecha.Value = ClsMain.FechaHora


        dgvPresupuestoLinea.AutoGenerateColumns = False
        ' With AutoGenerateColumns off, the grid shows only its designer columns, bound to the
        ' quote's line list through the binding source.
        bgsPresupuestoLinea.DataSource = Cls.Presupuesto.lstPresupuestoLinea
        dgvPresupuestoLinea.DataSource = bgsPresupuestoLinea

        Me.Text = "Presupuesto para " + Cls.Presupuesto.Cliente.AyN

        lblNroSuc.Text = CerosAIzq(Instancia.Sucursal.nro, 4, "0", True)
        ' Proposes the next number: branch number padded by CerosAIzq to 4 characters and
        ' ReturnLastNro to 8, both with "0".
        lblNro.Text = CerosAIzq(Cls.Presupuesto.ReturnLastNro, 8, "0", True)

        With cbxMedios
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_medios
        End With

        txtCantidad.Text = 0

        ' Stored numbers have the form branch-number, as built in btnAceptar_Click: Substring(0,
        ' 4) takes the branch and Substring(5, 8) skips the hyphen at index 4, so "0003-00000125"
        ' splits into "0003" and "00000125".
        If Cls.Presupuesto.EstadoFila = "U" Then
            With Cls.Presupuesto
                lblNroSuc.Text = Cls.Presupuesto.nro_presupuesto.Substring(0, 4)
                lblNro.Text = Cls.Presupuesto.nro_presupuesto.Substring(5, 8)
                txtObservaciones.Text = .observaciones
                dtpFecha.Value = .fechahora
                ' btnAceptar_Click saves the medium as the combo's text, so setting Text here
                ' reselects it by name.
                cbxMedios.Text = .medio

            End With
        End If

        txtProducto.Text = ""
        txtProducto.Select()

    End Sub

    ''' <summary>
    ''' Enter in the product box starts the same search as the button.
    ''' </summary>
    Private Sub txtProducto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProducto.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            btnBuscarProducto_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens the product-quantity dialog seeded with the typed text; on OK its Tag becomes
    ''' Cls.ProductoCantidad, the line boxes are filled and focus moves to the price. On cancel
    ''' nothing changes, and the dialog is disposed either way.
    ''' </summary>
    Private Sub btnBuscarProducto_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBuscarProducto.Click

        Dim Frm As New modStock.DlgProductoCantidad(Nothing, 0, Nothing, "", txtProducto.Text, True, 0, "", Nothing, False, "", False, False)
        If (Frm.ShowDialog() = Windows.Forms.DialogResult.OK) Then

            Cls.ProductoCantidad = Nothing
            Cls.ProductoCantidad = Frm.Tag

            ' The client-specific sale price comes from the product's calculation list; a zero or
            ' negative price blocks the line.
            If Cls.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(Cls.ProductoCantidad.Producto.lstProductoCalculo, (Cls.Presupuesto.Cliente)) > 0 Then


                With Cls
                    btnAgregar.Enabled = True
                    ' Drops any line stored by SelectionChanged, so the following Agregar does not
                    ' write over an existing row.
                    .PresupuestoLinea = Nothing
                    With .PresupuestoLinea
                    End With

                    txtProducto.Text = ""
                    txtDescripcion.Text = .ProductoCantidad.v_Descripcion

                    ' Shown with two decimals, e.g. 2 becomes "2.00" in the current culture.
                    txtCantidad.Text = Convert.ToDecimal(.ProductoCantidad.v_CantidadSeleccionada).ToString("N2")
                    txtPrecio.Text = Math.Round(.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(.ProductoCantidad.Producto.lstProductoCalculo, .Presupuesto.Cliente), 2)
                    txtPrecio.Focus()
                    txtPrecio.Select()

                End With

            Else

                MessageBox.Show("No se puede presupuestar un producto con precio cero.", "Precio Cero", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

        End If

        Frm.Dispose()

    End Sub


    ''' <summary>
    ''' Only runs when ValidateChildren passes, i.e. quantity is not zero and price is within the
    ''' allowed floor. A line in update state is already in the list, so it is only unlocked; any
    ''' other line is appended. Afterwards the boxes and Cls state are cleared and a new search is
    ''' needed.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAgregar.Click

        If Me.ValidateChildren Then

            With Cls.PresupuestoLinea

                ' An edited line keeps its original product id.
                If .EstadoFila <> "U" Then .producto_id = Cls.ProductoCantidad.producto_id


                .Producto = Cls.ProductoCantidad.Producto

                .descripcion = txtDescripcion.Text
                ' Price and quantity are stored after N2 formatting, which rounds them to two
                ' decimals.
                .precio = Convert.ToDecimal(txtPrecio.Text).ToString("N2")
                .cantidad = Convert.ToDecimal(txtCantidad.Text).ToString("N2")

                If Cls.PresupuestoLinea.EstadoFila = "U" Then

                    dgvPresupuestoLinea.Enabled = True

                    btnAgregar.Image = My.Resources.add

                Else
                    Cls.Presupuesto.lstPresupuestoLinea.Add(Cls.PresupuestoLinea)
                End If

                clear()
                ' Reloading the grid raises DataBindingComplete, which refreshes the total label.
                bgsPresupuestoLinea.ResetBindings(False)
                btnAgregar.Enabled = False
                txtProducto.Focus()

                ' Both cleared so the next line must come from a fresh product search.
                Cls.PresupuestoLinea = Nothing
                Cls.ProductoCantidad = Nothing

            End With

        End If

    End Sub

    ''' <summary>
    ''' Quantity and price go back to 0, which their Validating handlers reject until new values are
    ''' typed.
    ''' </summary>
    Sub clear()
        txtDescripcion.Text = ""
        txtCantidad.Text = 0
        txtPrecio.Text = 0
        txtProducto.Text = ""
    End Sub

    ''' <summary>
    ''' Loads the grid's current line into the boxes in update state and locks the grid;
    ''' btnAgregar_Click writes the edits back and unlocks it.
    ''' </summary>
    Private Sub btnModificar_Click(ByVal sender As Object, ByVal e As EventArgs)

        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then

            Cls.PresupuestoLinea = bgsPresupuestoLinea.Item(bgsPresupuestoLinea.Position)

            With Cls.PresupuestoLinea

                ' "U" makes btnAgregar_Click edit this line in place instead of appending it
                ' again.
                .EstadoFila = "U"

                txtDescripcion.Text = .descripcion
                txtCantidad.Text = .cantidad

                txtPrecio.Text = Math.Round(.precio, 2)

            End With

            dgvPresupuestoLinea.Enabled = False
            btnAgregar.Image = My.Resources.modif
            btnAgregar.Enabled = True
            txtProducto.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the quote total whenever the grid rebinds; an empty grid shows a blank total.
    ''' </summary>
    Private Sub dgvPresupuestoLinea_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestoLinea.DataBindingComplete
        If dgvPresupuestoLinea.RowCount > 0 Then

            lblTotal.Text = Cls.Presupuesto.vPrecioTotal

        Else

            lblTotal.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Removes the item at the binding source's position from the quote's list, then rebinds.
    ''' </summary>
    Private Sub EliminarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then
            Cls.Presupuesto.lstPresupuestoLinea.Remove(bgsPresupuestoLinea.Item(bgsPresupuestoLinea.Position))
            bgsPresupuestoLinea.ResetBindings(False)
        End If
    End Sub


    ''' <summary>
    ''' The IsNumeric check avoids a CDec failure while a box is empty or half typed.
    ''' </summary>
    Private Sub txtDescuento_TextChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles txtPrecio.TextChanged, txtCantidad.TextChanged
        If IsNumeric(txtCantidad.Text) And IsNumeric(txtPrecio.Text) Then
            CalculoSubtotal()
        End If
    End Sub

    Private Sub txtCantidad_TabIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCantidad.TabIndexChanged
        If IsNumeric(txtCantidad.Text) Then
            CalculoSubtotal()
        End If
    End Sub

    ''' <summary>
    ''' Subtotal is price times quantity, rounded to two decimals with Math.Round's default to-even
    ''' midpoint rule, e.g. 0.375 × 3 = 1.125 shows 1.12.
    ''' </summary>
    Public Sub CalculoSubtotal()
        lblSubTot.Text = Math.Round(CDec(txtPrecio.Text) * CDec(txtCantidad.Text), 2)
    End Sub


    ''' <summary>
    ''' Saves the quote. A new quote whose number already exists gets a fresh number first; at least
    ''' one line is required. Header fields are copied from the controls, then the quote is
    ''' persisted in a transaction that is committed or rolled back. On success the quote is printed
    ''' and the form closes; on failure the form stays open.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click


        Cls.Presupuesto.nro_presupuesto = Me.lblNroSuc.Text + "-" + lblNro.Text
        ' Only new quotes are checked; an edited quote keeps its stored number.
        If Cls.Presupuesto.Exists And Cls.Presupuesto.EstadoFila = "N" Then
            MessageBox.Show("El numero de presupuesto " + Cls.Presupuesto.nro_presupuesto + " ya existe", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The refreshed number is used when the header is rebuilt below, so the save goes on
            ' without asking again.
            lblNro.Text = CerosAIzq(Cls.Presupuesto.ReturnLastNro, 8, "0", True)
            MessageBox.Show("Se actualizo el número de ", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        If dgvPresupuestoLinea.RowCount > 0 Then

            With Cls.Presupuesto

                .nro_presupuesto = Me.lblNroSuc.Text + "-" + lblNro.Text
                .observaciones = txtObservaciones.Text
                ' Keeps the date chosen in the picker but takes the time of day from FechaHoraDB.
                .fechahora = dtpFecha.Value.Date.Add(FechaHoraDB.TimeOfDay)
                .medio = cbxMedios.Text
                .usuario_id = Instancia.Usuario.id
                .Usuario = Instancia.Usuario
            End With
            ' Opens the transaction that gettrn returns; it must exist before PersistirPresupuesto
            ' and is ended by Commit or Rollback below.
            Cls.IniciarTrn()

            Try
                ' Lines are saved in the first currency of lst_Moneda.
                Cls.PersistirPresupuesto(ClsEnumerados.Instancia.lst_Moneda.First.id)
                Cls.gettrn.Commit()
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show((My.Resources.cargarError) + vbNewLine + ex.Message, "¡Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Leaves the form open with its data so the user can retry; nothing is printed.
                Exit Sub
            End Try
            ' Printing happens only after the commit; DialogResult is already OK.
            ImprimirPresupuesto(Cls.Presupuesto)

            Me.Close()
        Else
            MessageBox.Show("Debe agregar alguna linea al presupuesto antes de guardar", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Loads the report with the session and the quote and shows it in a non-modal viewer, which
    ''' stays open after this form closes.
    ''' </summary>
    Sub ImprimirPresupuesto(ByVal presupuesto As presupuesto)

        Dim frmReporte As New FrmConsultaReports

        Dim rpt As New rptPresupuesto(Instancia)

        rpt.CargarDatos(presupuesto, False)
        frmReporte.ReportViewer1.Report = rpt
        frmReporte.ReportViewer1.RefreshReport()
        frmReporte.Show()

    End Sub


    ''' <summary>
    ''' Closes without saving.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' A zero quantity cancels validation, so ValidateChildren fails and btnAgregar_Click adds
    ''' nothing.
    ''' </summary>
    Private Sub txtCantidad_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCantidad.Validating
        If CDbl(txtCantidad.Text) = 0 Then
            ErrorProvider1.SetError(txtCantidad, "Cantidad debe ser mayor a 0")
            e.Cancel = True
            Exit Sub
        End If
        ErrorProvider1.SetError(txtCantidad, Nothing)
    End Sub

    ''' <summary>
    ''' Rejects a blank or zero price. When a product is selected, compares the typed price with
    ''' floors below the client price, each a configured percentage with defaults 5, 10 and 50. With
    ''' a client price of 200: 190 or more always passes, 180 to 190 needs APLICAR_PORC_02, and 100
    ''' to 180 needs MODIFICAR_PRECIO_PARA_LICITACION, allowed only in the client 11078 branch.
    ''' </summary>
    Private Sub txtPrecio_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPrecio.Validating

        If txtPrecio.Text.Trim.Equals("") OrElse CDec(txtPrecio.Text) = 0 Then

            ErrorProvider1.SetError(txtPrecio, "El Precio debe ser mayor a 0")
            e.Cancel = True
            Exit Sub

        ElseIf Cls.ProductoCantidad.producto_id > 0 Then

            Dim ValPrecio As Decimal = Cls.ProductoCantidad.Producto.ObtenerPrecioVtaCliente(Cls.ProductoCantidad.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente)

            ' GetValor returns the setting or its default, 5 here; the string is turned into a
            ' number by the division below.
            Dim porcentaje As String = parametro.GetValor("PORC_01_MODIFICACION_PRECIO", 5, "Valor del porcentaje que permite modificar el precio para abajo sin permisos")
            Dim ValPrecioMinimo As Decimal = (ValPrecio * (1 - (porcentaje / 100)))

            Dim porcentaje02 As String = parametro.GetValor("PORC_02_PRECIO_MENOR_CON_AUTORIZACION", 10, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
            Dim ValPrecioMinimo02 As Decimal = (ValPrecio * (1 - (porcentaje02 / 100)))

            Dim porcentaje03 As Integer = parametro.GetValor("PORC_03_PRECIO_PARA_LICITACION", 50, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
            Dim ValPrecioMinimo03 As Decimal = (ValPrecio * (1 - (porcentaje03 / 100)))

            ' Only this client id may use the third, lowest floor; each permission is tried with
            ' its third argument False and then True.
            If Cls.Presupuesto.Cliente.id = 11078 Then
                ' The text box value is compared numerically with the decimal floor.
                If txtPrecio.Text >= ValPrecioMinimo Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo02 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "APLICAR_PORC_02", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo02 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "APLICAR_PORC_02", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo03 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "MODIFICAR_PRECIO_PARA_LICITACION", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo03 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "MODIFICAR_PRECIO_PARA_LICITACION", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                Else
                    ' Below every floor the user may use: the price is flagged and focus stays in
                    ' the box.
                    ErrorProvider1.SetError(txtPrecio, "El Precio es menor al permitido.")
                    e.Cancel = True
                End If


            Else


                ' Other clients get only the first two floors.
                If txtPrecio.Text >= ValPrecioMinimo Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo02 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "APLICAR_PORC_02", False, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                ElseIf txtPrecio.Text >= ValPrecioMinimo02 And ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "APLICAR_PORC_02", True, "", "Creado dinamicamente, agregar descripcion") Then
                    ErrorProvider1.SetError(txtPrecio, Nothing)

                Else
                    ErrorProvider1.SetError(txtPrecio, "El Precio es menor al permitido.")
                    e.Cancel = True
                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter in price or quantity runs Agregar (and with it validation); other keys are passed
    ''' through contDecimal with False and 4, which may replace the typed character.
    ''' </summary>
    Private Sub txtDecimal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrecio.KeyPress, txtCantidad.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            btnAgregar_Click(Nothing, Nothing)
            Exit Sub
        End If

        e.KeyChar = contDecimal(sender, e.KeyChar, False, 4)
    End Sub

    ''' <summary>
    ''' Enter in the description runs the product search again.
    ''' </summary>
    Private Sub txtDescripcion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDescripcion.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            btnBuscarProducto_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Toggles by button caption. "Agregar Recargo" raises every line price by a percentage, e.g.
    ''' 100 with 15 becomes 115.00; "Reiniciar Precios" sets each price back to the product's client
    ''' price and clears the discount, which also drops manual price edits.
    ''' </summary>
    Private Sub btnAgregarRecargo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRecargo.Click
        If dgvPresupuestoLinea.RowCount > 0 Then

            If btnRecargo.Text = "Agregar Recargo" Then
                Dim frm05 As New FrmIngresar("Ingresar el recargo correspondiente en porcentaje.", "Recargo", 0, "D"c, 0D, False, True)
                If frm05.ShowDialog() = Windows.Forms.DialogResult.OK Then

                    Dim recargo = frm05.Tag
                    ' Percentages over 99 are refused and the caption stays unchanged.
                    If recargo > 99 Then
                        MessageBox.Show("El porcentaje de recargo no puede ser mayor al 99%.")
                        Exit Sub
                    End If
                    For Each pl As presupuesto_linea In Cls.Presupuesto.lstPresupuestoLinea
                        ' Each line's increase is rounded to two decimals separately before it is
                        ' added.
                        pl.precio += Math.Round((pl.precio * recargo) / 100, 2)
                    Next
                    bgsPresupuestoLinea.ResetBindings(False)
                    btnRecargo.Text = "Reiniciar Precios"
                End If
            ElseIf btnRecargo.Text = "Reiniciar Precios" Then
                For Each pl As presupuesto_linea In Cls.Presupuesto.lstPresupuestoLinea
                    pl.precio = pl.Producto.ObtenerPrecioVtaCliente(pl.Producto.lstProductoCalculo, Cls.Presupuesto.Cliente)
                    pl.descuento = 0
                Next
                bgsPresupuestoLinea.ResetBindings(False)
                btnRecargo.Text = "Agregar Recargo"
            End If
        End If
    End Sub

#Region "Eventos"
    ''' <summary>
    ''' Keeps Cls.PresupuestoLinea pointing at the selected row for the row actions and disables
    ''' Agregar so a selection cannot be added again.
    ''' </summary>
    Private Sub dgvPresupuestoLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuestoLinea.SelectionChanged
        If dgvPresupuestoLinea.CurrentRow Is Nothing = False Then

            Cls.PresupuestoLinea = Nothing
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
            btnAgregar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Leaving the description box enables Agregar again.
    ''' </summary>
    Private Sub txtDescripcion_Leave(sender As Object, e As EventArgs) Handles txtDescripcion.Leave
        btnAgregar.Enabled = True
    End Sub

    ''' <summary>
    ''' Asks for a payment method for the current total and only appends a note; the quote's lines
    ''' are not touched. For a card, the note shows the card name and the installment amount (total
    ''' plus surcharge) / installments, rounded to whole units: 1000 + 100 over 3 gives 367.
    ''' </summary>
    Private Sub btnFormaPago_Click(sender As Object, e As EventArgs) Handles btnFormaPago.Click
        Dim frm As New modTesoreria.FrmPago(Instancia,
                                            True,
                                            Cls.Presupuesto.vPrecioTotal, Nothing,
                                            Nothing, True, Nothing, 1)
        frm.MdiParent = Nothing
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim pago As pago = frm.Tag
            With Cls.Presupuesto
                ' A separator goes in only when the notes already have text.
                If txtObservaciones.Text.Length > 0 Then
                    txtObservaciones.Text += vbNewLine + " | "
                End If
                If pago.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    txtObservaciones.Text += pago.PagoTarjeta.v_TarjetaNombre
                    txtObservaciones.Text += " " + pago.PagoTarjeta.cuotas.ToString + " cuotas de $" + Math.Round((.vPrecioTotal + pago.vRecargoPesos) / pago.PagoTarjeta.cuotas).ToString
                Else
                    txtObservaciones.Text += pago.forma_pago.nombre
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' Sets a new quantity for the current row: negative values are refused and zero removes the
    ''' line.
    ''' </summary>
    Private Sub btnSeleccionarCantidad_Click(sender As Object, e As EventArgs) Handles btnSeleccionarCantidad.Click
        If dgvPresupuestoLinea.CurrentRow Is Nothing Then Exit Sub
        Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
        Dim frm As New FrmIngresar("Ingresar la cantidad a presupuestar.", "Cantidad", 0, "D"c, 0D, False, True)
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim cantidad = frm.Tag
            If cantidad < 0 Then
                MessageBox.Show("La cantidad no puede ser menor a cero.")
                Exit Sub
            End If
            ' Stored rounded to two decimals, as in btnAgregar_Click.
            Cls.PresupuestoLinea.cantidad = Convert.ToDecimal(cantidad).ToString("N2")
            If Cls.PresupuestoLinea.cantidad = 0 Then
                Cls.Presupuesto.lstPresupuestoLinea.Remove(Cls.PresupuestoLinea)
            End If
            bgsPresupuestoLinea.ResetBindings(False)
        End If
    End Sub

    ''' <summary>
    ''' Needs exactly one selected row and the permission "MODIFICAR DESCRIPCION DE LINEA"; the new
    ''' text comes from the dialog's Tag.salDatoTxt.
    ''' </summary>
    Private Sub btnAgregarDesc_Click(sender As Object, e As EventArgs) Handles btnAgregarDesc.Click
        If dgvPresupuestoLinea.SelectedRows.Count = 1 AndAlso ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "MODIFICAR DESCRIPCION DE LINEA", True, "", "Creado dinamicamente, agregar descripcion") Then
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
            Dim frm03 As New FrmIngresar(New ClsVarios With {.parMensaje = "Ingrese la nueva descripción:",
                                                            .parNombreTxt = "Descripción",
                                                            .parQueMostrar = FrmIngresar.QueMostrar.nombre,
                                                            .parTipoDato = "S",
                                                            .parDatoDefectoTxt = ""})

            If frm03.ShowDialog = Windows.Forms.DialogResult.OK Then
                Cls.PresupuestoLinea.descripcion = frm03.Tag.salDatoTxt
                bgsPresupuestoLinea.ResetBindings(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ClsProducto.ModificarPrecio supplies the new price; an empty result leaves the line
    ''' unchanged, and ResetCurrentItem redraws only that row.
    ''' </summary>
    Private Sub btnModificarPrecio_Click(sender As Object, e As EventArgs) Handles btnModificarPrecio.Click
        If dgvPresupuestoLinea.SelectedRows.Count = 1 Then
            Cls.PresupuestoLinea = dgvPresupuestoLinea.CurrentRow.DataBoundItem
            Dim clsP As New ClsProducto
            Dim valor = clsP.ModificarPrecio(Cls.Presupuesto.Cliente, Cls.PresupuestoLinea.Producto)
            If valor.Length > 0 Then
                Cls.PresupuestoLinea.precio = valor
                bgsPresupuestoLinea.ResetCurrentItem()
            End If
        End If
    End Sub

    Private Sub txtCantidad_Leave(sender As Object, e As EventArgs) Handles txtCantidad.Leave
        ' Normalises to two decimals, e.g. 3 becomes 3.00 and a blank box 0.00.
        txtCantidad.Text = If(IsNumeric(txtCantidad.Text), Convert.ToDecimal(txtCantidad.Text), 0D).ToString("N2")
    End Sub

    ''' <summary>
    ''' A non-numeric price is left as typed for txtPrecio_Validating to reject.
    ''' </summary>
    Private Sub txtPrecio_Leave(sender As Object, e As EventArgs) Handles txtPrecio.Leave
        If IsNumeric(txtPrecio.Text) Then txtPrecio.Text = Convert.ToDecimal(txtPrecio.Text).ToString("N2")
    End Sub
#End Region

    ''' <summary>
    ''' With lines present, F2 changes the current row's quantity and F3 its price.
    ''' </summary>
    Private Sub frmPresupuesto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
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
