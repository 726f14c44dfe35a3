' Edits one promotion through a ClsPromocion object whose Promocion property holds the record
' shown; both constructors fill it, and Load then copies its fields into the controls. The
' account, surcharge account and marketing choices are written into Cls.Promocion as soon as they
' are picked or cleared. The description, dates, type, company and client category are copied from
' the controls only in btnGuardar_Click, after ValidateChildren passes. The line grid is bound
' through bgsPromocionLinea to Cls.Promocion.lstPromocionLinea, and the current row is kept in
' Cls.Promocion_linea for the edit and delete buttons. Option Compare Text makes the "=" string
' comparisons here ignore case, so a line type "garantia" matches "GARANTIA".
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modCuentas

Public Class FrmPromocionNueva
    ''' <summary>
    ''' Holds the promotion being edited and the currently selected line; each constructor replaces
    ''' it with a fresh instance before assigning Promocion.
    ''' </summary>
    Private Cls As New ClsPromocion

    Private tt As ToolTip 'para mostrar informacion
    Private ep As ErrorProvider 'para validar y mostrar errores
    ''' <summary>
    ''' Sits between the grid and lstPromocionLinea; when the list object itself is replaced,
    ''' DataSource must be assigned again, not just reset.
    ''' </summary>
    Private bgsPromocionLinea As New BindingSource

    ''' <summary>
    ''' Opens an existing record; Load fills the controls from it only when its id is above zero.
    ''' </summary>
    Public Sub New(Promocion As promocion)
        InitializeComponent()
        Cls = New ClsPromocion
        Cls.Promocion = Promocion
    End Sub

    ''' <summary>
    ''' Opens an empty promotion, so Load leaves the controls at the defaults it sets first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Cls = New ClsPromocion
        Cls.Promocion = New promocion
    End Sub

    ''' <summary>
    ''' Sets every control to a default first (today's dates, unchecked boxes, placeholder labels)
    ''' and then, for a stored promotion, overwrites those defaults with its values; this order
    ''' means a field with no stored value keeps the default.
    ''' </summary>
    Private Sub FrmPromocionNueva_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        tt = New ToolTip
        ep = New ErrorProvider

        txtDescripcion.Text = Cls.Promocion.descripcion

        dtpFechaInicio.Value = ClsVariablesSesion.Instancia.FechaHoy
        dtpFechaFin.Value = ClsVariablesSesion.Instancia.FechaHoy
        chkFin.Checked = False

        cbxTipoPromocion.DataSource = ClsEnumerados.Instancia.lstPromocionTipo

        chkDescuento.Checked = False
        lblCuenta.Text = "(Seleccione..)"

        chkRecargo.Checked = False
        lblCuentaRecargo.Text = "(Seleccione..)"

        ' Marketing controls exist only when marketing entries are loaded; the later marketing
        ' block checks lblMarketing.Visible to skip this feature entirely.
        If ClsEnumerados.Instancia.lst_marketing.Count > 0 Then
            lblMarketing.Text = "(Seleccione..)"
            lblMarketing.Visible = True
            btnBuscarMarketing.Visible = True
            btnBorrarMarketing.Visible = True
        Else
            lblMarketing.Visible = False
            btnBuscarMarketing.Visible = False
            btnBorrarMarketing.Visible = False
        End If

        cliente_categoria.SetComboBox(cbxCatCliente)

        With cbxEmpresa
            .DataSource = ClsEnumerados.Instancia.Empresas
            .DisplayMember = "razonsocial"
            .ValueMember = "id"
            ' With a single company the combo is disabled and stays on its first bound item, which
            ' btnGuardar_Click still saves as empresa_id.
            .Enabled = ClsEnumerados.Instancia.Empresas.Count > 1
            If .Enabled Then
                .SelectedValue = ClsVariablesSesion.Instancia.Empresa.id
            End If
        End With

        If Cls.Promocion.id > 0 Then
            dtpFechaInicio.Value = Cls.Promocion.fecha_inicio

            ' An end date equal to the default value of its type means "no end date";
            ' btnGuardar_Click writes the same default back when chkFin is unchecked.
            If Cls.Promocion.fecha_fin <> dbCOLUMNS.getDefaultValue(Cls.Promocion.fecha_fin.GetType()) Then
                chkFin.Checked = True
                dtpFechaFin.Value = Cls.Promocion.fecha_fin
            End If

            ' A failure here is shown to the user and Load carries on with the remaining fields.
            Try
                cbxTipoPromocion.SelectedItem = Cls.Promocion.tipo
            Catch ex As Exception
                MessageBox.Show("El tipo de promoción: " & Cls.Promocion.tipo & " no existe." & vbNewLine &
                                "Código: " & ex.Message,
                                "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            ' The label shows the account id and the tooltip its description, which requires the
            ' Cuenta object to be loaded whenever cuenta_id is above zero.
            If Cls.Promocion.cuenta_id > 0 Then
                chkDescuento.Checked = True
                lblCuenta.Text = Cls.Promocion.Cuenta.id
                tt.SetToolTip(lblCuenta, Cls.Promocion.Cuenta.v_IdDescripcion)
            End If

            If Cls.Promocion.cuenta_recargo_id > 0 Then
                chkRecargo.Checked = True
                lblCuentaRecargo.Text = Cls.Promocion.CuentaRecargo.id
                tt.SetToolTip(lblCuentaRecargo, Cls.Promocion.CuentaRecargo.v_IdDescripcion)
            End If

            If lblMarketing.Visible Then
                If Cls.Promocion.marketing_id > 0 Then
                    lblMarketing.Text = Cls.Promocion.Marketing.descripcion
                    btnBorrarMarketing.Enabled = True
                End If
            End If

            If Cls.Promocion.empresa_id > 0 Then cbxEmpresa.SelectedValue = Cls.Promocion.empresa_id

            ' Checking chkCatCliente enables the category combo through its CheckedChanged handler
            ' before the value is selected.
            If Cls.Promocion.cliente_categoria_id > 0 Then
                chkCatCliente.Checked = True
                Try
                    cbxCatCliente.SelectedValue = Cls.Promocion.cliente_categoria_id
                Catch ex As Exception
                    MessageBox.Show("La categoría: " & Cls.Promocion.Cliente_categoria.categoria & " no existe." & vbNewLine &
                                    "Código: " & ex.Message,
                                    "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If

            ' Assigning inside Try lets a failure be reported with the company's razonsocial, so
            ' the Empresa object must be loaded for the message.
            If Cls.Promocion.empresa_id > 0 Then
                Try
                    cbxEmpresa.SelectedValue = Cls.Promocion.empresa_id
                Catch ex As Exception
                    MessageBox.Show("La empresa: " & Cls.Promocion.Empresa.razonsocial & " no existe." & vbNewLine &
                                    "Código: " & ex.Message,
                                    "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If

        ' The grid shows lstPromocionLinea through bgsPromocionLinea, so ResetBindings shows the
        ' lines added, changed or reloaded.
        bgsPromocionLinea.DataSource = Cls.Promocion.lstPromocionLinea
        dgvPromocionLinea.DataSource = bgsPromocionLinea

    End Sub

    ''' <summary>
    ''' Refreshes the discount-account label and tooltip from Cls.Promocion; called after a dialog
    ''' pick and after unchecking, and tt must already exist, so not before Load.
    ''' </summary>
    Private Sub MostrarCuenta()
        If Cls.Promocion.cuenta_id > 0 Then
            lblCuenta.Text = Cls.Promocion.cuenta_id
            tt.SetToolTip(lblCuenta, Cls.Promocion.Cuenta.descripcion)
        Else
            lblCuenta.Text = "(Seleccione..)"
            tt.SetToolTip(lblCuenta, "Seleccione una cuenta")
        End If
    End Sub

    ''' <summary>
    ''' Same as MostrarCuenta, for the surcharge account.
    ''' </summary>
    Private Sub MostrarCuentaRecargo()
        If Cls.Promocion.cuenta_recargo_id > 0 Then
            lblCuentaRecargo.Text = Cls.Promocion.cuenta_recargo_id
            tt.SetToolTip(lblCuentaRecargo, Cls.Promocion.CuentaRecargo.descripcion)
        Else
            lblCuentaRecargo.Text = "(Seleccione..)"
            tt.SetToolTip(lblCuentaRecargo, "Seleccione una cuenta")
        End If
    End Sub

    ''' <summary>
    ''' Keeps the company label's visibility in step with the combo.
    ''' </summary>
    Private Sub cbxEmpresa_VisibleChanged(sender As Object, e As EventArgs) Handles cbxEmpresa.VisibleChanged
        lblEmpresa.Visible = cbxEmpresa.Visible
    End Sub

    ''' <summary>
    ''' Runs after every bind or ResetBindings, so icons and line references are rebuilt each time
    ''' the list changes.
    ''' </summary>
    Private Sub dgvPromocionLinea_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPromocionLinea.DataBindingComplete
        If dgvPromocionLinea.RowCount > 0 Then
            For Each r As DataGridViewRow In dgvPromocionLinea.Rows
                ' Each bound item must be a promocion_linea, since the cast reads it directly.
                Dim pl As promocion_linea = r.DataBoundItem

                ' Starts every row with a blank icon so a row that matches no type shows nothing.
                r.Cells(colIcono.Index).Value = My.Resources.vacio
                ' Example: tipo "Garantia" with aplicable "Cliente final" gives garantia_cli;
                ' Contains is not affected by Option Compare, hence ToUpper. When aplicable holds
                ' both words, CLIENTE wins because it is checked first.
                If pl.tipo = "GARANTIA" Then
                    If pl.aplicable.ToUpper.Contains("CLIENTE") Then
                        r.Cells(colIcono.Index).Value = My.Resources.garantia_cli
                    ElseIf pl.aplicable.ToUpper.Contains("PROVEEDOR") Then
                        r.Cells(colIcono.Index).Value = My.Resources.garantia_prov
                    End If
                ElseIf pl.tipo = "ANULACION" Then
                    If pl.aplicable.ToUpper.Contains("CLIENTE") Then
                        r.Cells(colIcono.Index).Value = My.Resources.anulacion_cli
                    ElseIf pl.aplicable.ToUpper.Contains("PROVEEDOR") Then
                        r.Cells(colIcono.Index).Value = My.Resources.anulacion_prov
                    End If
                End If

                'Asigno la referencia a la promocion_linea en cada combinable, para que el proceso de interaccion de la grilla pueda actualizar las combinaciones
                For Each pli As promocion_linea_combinable In pl.lstPromocionLineaCombina
                    pli.vPromoLinReferencia = r.DataBoundItem
                Next
                For Each pli As promocion_linea_combinable In pl.lstPromocionLineaCombinable
                    pli.vPromoLinReferencia = r.DataBoundItem
                Next

            Next
        End If

        ' The column is shown only if some line not marked "D" (deleted) has vQuitaSeniaNCAdic
        ' set; with no lines Exists returns False and it is hidden.
        colQuitarSeniaNC.Visible = Cls.Promocion.lstPromocionLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vQuitaSeniaNCAdic)
    End Sub

    ''' <summary>
    ''' Only an empty string is rejected; surrounding spaces are removed later by Trim in
    ''' btnGuardar_Click.
    ''' </summary>
    Private Sub txtDescripcion_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtDescripcion.Validating
        If txtDescripcion.Enabled AndAlso
            txtDescripcion.Text.Length = 0 Then
            ep.SetError(txtDescripcion, "Ingrese la descripción")
            e.Cancel = True
        Else
            ep.SetError(txtDescripcion, Nothing)
        End If
    End Sub

    Private Sub chkDescuento_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles chkDescuento.Validating
        ' At least one of discount or surcharge must be checked for ValidateChildren to pass.
        If chkDescuento.Enabled And chkDescuento.Checked = False And chkRecargo.Checked = False Then
            ep.SetError(sender, "Seleccione descuento o recargo")
            e.Cancel = True
        Else
            ep.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub btnBuscarCuenta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles btnBuscarCuenta.Validating
        ' A checked discount with no account picked yet (cuenta_id 0) blocks saving.
        If btnBuscarCuenta.Enabled AndAlso chkDescuento.Checked AndAlso Cls.Promocion.cuenta_id = 0 Then
            ep.SetError(sender, "Seleccione una cuenta")
            e.Cancel = True
        Else
            ep.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub btnBuscarCuentaRecargo_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles btnBuscarCuentaRecargo.Validating
        If btnBuscarCuentaRecargo.Enabled AndAlso chkRecargo.Checked AndAlso Cls.Promocion.cuenta_recargo_id = 0 Then
            ep.SetError(sender, "Seleccione una cuenta")
            e.Cancel = True
        Else
            ep.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub chkCatCliente_CheckedChanged(sender As Object, e As EventArgs) Handles chkCatCliente.CheckedChanged
        cbxCatCliente.Enabled = chkCatCliente.Checked
    End Sub

    Private Sub chkFin_CheckedChanged(sender As Object, e As EventArgs) Handles chkFin.CheckedChanged
        dtpFechaFin.Enabled = chkFin.Checked
    End Sub

    ''' <summary>
    ''' Checking only enables the search button; the account is set by the dialog. Unchecking sets
    ''' cuenta_id to the default of its type, which the "&gt; 0" checks treat as no account.
    ''' </summary>
    Private Sub chkDescuento_CheckedChanged(sender As Object, e As EventArgs) Handles chkDescuento.CheckedChanged
        btnBuscarCuenta.Enabled = chkDescuento.Checked
        If chkDescuento.Checked = False Then
            Cls.Promocion.cuenta_id = Nothing
            Cls.Promocion.Cuenta = Nothing
            MostrarCuenta()
        End If
    End Sub

    Private Sub chkRecargo_CheckedChanged(sender As Object, e As EventArgs) Handles chkRecargo.CheckedChanged
        btnBuscarCuentaRecargo.Enabled = chkRecargo.Checked
        If chkRecargo.Checked = False Then
            Cls.Promocion.cuenta_recargo_id = Nothing
            Cls.Promocion.CuentaRecargo = Nothing
            MostrarCuentaRecargo()
        End If
    End Sub

    ''' <summary>
    ''' Tracks the selected line for the edit and delete buttons; with no bound row a blank line is
    ''' stored, and those handlers act only when its id is above zero.
    ''' </summary>
    Private Sub dgvPromocionLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromocionLinea.SelectionChanged
        If dgvPromocionLinea.CurrentRow IsNot Nothing AndAlso
            dgvPromocionLinea.CurrentRow.DataBoundItem IsNot Nothing Then
            Cls.Promocion_linea = dgvPromocionLinea.CurrentRow.DataBoundItem
        Else
            Cls.Promocion_linea = New promocion_linea
        End If
    End Sub

    ''' <summary>
    ''' The dialog returns the chosen account in Tag; its id is copied so cuenta_id and Cuenta stay
    ''' in agreement.
    ''' </summary>
    Private Sub btnBuscarCuenta_Click(sender As Object, e As EventArgs) Handles btnBuscarCuenta.Click
        Dim f As New DlgCuenta(ClsVariablesSesion.Instancia)
        ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)
        If f.ShowDialog = DialogResult.OK Then
            Cls.Promocion.Cuenta = f.Tag
            Cls.Promocion.cuenta_id = Cls.Promocion.Cuenta.id
            MostrarCuenta()
        End If
    End Sub

    Private Sub btnBuscarCuentaRecargo_Click(sender As Object, e As EventArgs) Handles btnBuscarCuentaRecargo.Click
        Dim f As New DlgCuenta(ClsVariablesSesion.Instancia)
        ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)
        If f.ShowDialog = DialogResult.OK Then
            Cls.Promocion.CuentaRecargo = f.Tag
            Cls.Promocion.cuenta_recargo_id = Cls.Promocion.CuentaRecargo.id
            MostrarCuentaRecargo()
        End If
    End Sub


    ''' <summary>
    ''' Deletes the selected stored line in its own transaction, committed at once and independent
    ''' of btnGuardar_Click.
    ''' </summary>
    Private Sub btnEliminarPromocionLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarPromocionLinea.Click
        If Cls.Promocion_linea IsNot Nothing AndAlso
            Cls.Promocion_linea.id > 0 Then
            If MessageBox.Show("¿Desea eliminar la línea: " & Cls.Promocion_linea.descripcion & "?", "Atención",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                Cls.IniciarTrn()
                Try
                    Cls.EliminarPromocionLinea()
                    Cls.gettrn.Commit()

                    MessageBox.Show("La línea ha sido eliminada", "Exíto",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' The list is set to Nothing and read back into the binding source, so
                    ' whatever the property returns after this reset is what the grid shows.
                    Cls.Promocion.lstPromocionLinea = Nothing
                    bgsPromocionLinea.DataSource = Cls.Promocion.lstPromocionLinea
                    bgsPromocionLinea.ResetBindings(False)

                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show("No se pudo realizar la operación" & vbNewLine &
                                    "Código: " & ex.Message, "Atención",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits a stored line in a dialog; nothing is written to the database here, the edited copy
    ''' only replaces the entry in the list.
    ''' </summary>
    Private Sub btnModificarPromocionLinea_Click(sender As Object, e As EventArgs) Handles btnModificarPromocionLinea.Click
        If Cls.Promocion_linea IsNot Nothing Then
            If Cls.Promocion_linea.id > 0 Then
                Dim f As New FrmPromocionLineasNuevas(Cls.Promocion_linea)
                If f.ShowDialog = DialogResult.OK Then
                    Dim pl As New promocion_linea
                    pl = f.Tag
                    ' Relies on the returned line keeping the id of a line already in the list;
                    ' the copy goes back at the same index so grid order is preserved.
                    Dim i As Integer = Cls.Promocion.lstPromocionLinea.FindIndex(Function(x) x.id = pl.id)
                    Cls.Promocion.lstPromocionLinea.RemoveAt(i)
                    Cls.Promocion.lstPromocionLinea.Insert(i, pl)
                    bgsPromocionLinea.ResetBindings(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new line is only appended in memory; ResetBindings triggers DataBindingComplete, which
    ''' sets its icon and references.
    ''' </summary>
    Private Sub btnNuevaPromocionLinea_Click(sender As Object, e As EventArgs) Handles btnNuevaPromocionLinea.Click
                Dim f As New FrmPromocionLineasNuevas
                If f.ShowDialog = DialogResult.OK Then
                    Cls.Promocion.lstPromocionLinea.Add(f.Tag)
                    bgsPromocionLinea.ResetBindings(False)
                End If
    End Sub

    ''' <summary>
    ''' The dialog returns the chosen marketing entry in Tag; id and label are taken from it.
    ''' </summary>
    Private Sub btnBuscarMarketing_Click(sender As Object, e As EventArgs) Handles btnBuscarMarketing.Click
        Dim f As New DlgMarketing
        If f.ShowDialog = DialogResult.OK Then
            Cls.Promocion.Marketing = f.Tag
            Cls.Promocion.marketing_id = Cls.Promocion.Marketing.id
            lblMarketing.Text = Cls.Promocion.Marketing.descripcion
        End If
    End Sub

    ''' <summary>
    ''' Clears the marketing link to 0; the label is left blank rather than showing the placeholder.
    ''' </summary>
    Private Sub btnBorrarMarketing_Click(sender As Object, e As EventArgs) Handles btnBorrarMarketing.Click
        Cls.Promocion.Marketing = Nothing
        Cls.Promocion.marketing_id = 0
        lblMarketing.Text = ""
    End Sub

    ''' <summary>
    ''' Marks the promotion with EstadoFila "D" and persists it; on failure the transaction is
    ''' rolled back and the message suggests ending it with a past end date instead.
    ''' </summary>
    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If MessageBox.Show("¿Desea eliminar la promoción?", "Atencion",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Cls.Promocion.EstadoFila = "D"c
            Cls.IniciarTrn()
            Try
                Cls.PersistirPromocion()
                Cls.gettrn.Commit()
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show("No se puede eliminar la promoción. Es posible que" &
                                " alguna de sus líneas tenga operaciones asociadas. " &
                                "Modifique la promoción con fecha de fin anterior a la fecha actual " &
                                "para darla de baja.",
                                "Atención",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' ValidateChildren runs every Validating handler above, and any one that cancels stops the
    ''' save before the record is changed.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If Not Me.ValidateChildren Then Exit Sub

        With Cls.Promocion
            .descripcion = txtDescripcion.Text.Trim()
            .fecha_inicio = dtpFechaInicio.Value.Date
            ' Example: with chkFin unchecked, fecha_fin gets the default of its type, which Load
            ' later reads as "no end date".
            .fecha_fin = If(chkFin.Checked, dtpFechaFin.Value.Date, dbCOLUMNS.getDefaultValue(.fecha_fin.GetType()))
            ' The type is taken from the combo's displayed text.
            .tipo = cbxTipoPromocion.Text
            .empresa_id = CInt(cbxEmpresa.SelectedValue)
            ' An unchecked category saves 0, which Load treats as no category.
            .cliente_categoria_id = If(chkCatCliente.Checked, CInt(cbxCatCliente.SelectedValue), 0)
        End With

        Cls.IniciarTrn()
        Try
            Cls.PersistirPromocion()
            Cls.gettrn.Commit()
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        ' The shared lstPromocion is cleared only after a successful commit; on failure the form
        ' stays open and nothing shared changes.
        ClsEnumerados.Instancia.lstPromocion = Nothing
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
