' Maintains the list of commission conditions in a grid bound through a BindingSource to the
' shared ClsEnumerados.Instancia.lstCondicion list, with an edit panel below it. Selecting a row
' copies that condition into Cls.Condicion and the panel fields. New, Edit and Delete mark
' Cls.Condicion with EstadoFila "N", "U" or "D" before Cls.PersistirCondicion stores it. The form
' switches between a browse mode (grid and action buttons on) and an edit mode (panel and Save
' on), and Save only proceeds when every Validating handler accepts its field.
Option Compare Text
Imports modEntities
Imports modEstilos

Public Class FrmComisionCondicion

    ''' <summary>
    ''' Holds the condition being shown or edited; it is shared by the selection, save and delete
    ''' handlers.
    ''' </summary>
    Dim Cls As New ClsComision
    Dim bgsCondicion As New BindingSource
    ''' <summary>
    ''' The session passed in replaces the shared ClsVariablesSesion.Instancia, which Load then
    ''' reads to style the form.
    ''' </summary>
    Public Sub New(VariableSesion As ClsVariablesSesion)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ClsVariablesSesion.Instancia = VariableSesion
    End Sub

    Private Sub FrmCondicion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        dgvCondicion.AutoGenerateColumns = False

        ' The combo lists commission types, and Save reads the type's id back through
        ' SelectedValue.
        With cbxTipo
            .ValueMember = "id"
            .DisplayMember = "tipo"
            .DataSource = ClsEnumerados.Instancia.lst_TipoDeComision
        End With

        bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion
        dgvCondicion.DataSource = bgsCondicion
        ctrles(False)
        ' The upper-limit box is hidden until chkSuperior is checked, through
        ' chkSuperior_CheckedChanged.
        txtLimiteSuperior.Visible = False
        txtbuscar.Control.Select()
    End Sub
    ''' <summary>
    ''' True gives edit mode (panel and Save on, grid and other buttons off), and False gives browse
    ''' mode; either way the name error is cleared.
    ''' </summary>
    Private Sub ctrles(valor)
        Panel2.Enabled = valor
        dgvCondicion.Enabled = Not valor
        btnGuardar.Enabled = valor
        btnEditar.Enabled = Not valor
        btnEliminar.Enabled = Not valor
        btnNuevo.Enabled = Not valor
        ErrorProvider1.SetError(txtNombre, Nothing)

    End Sub
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Panel2.Enabled = True
        btnEditar.Enabled = False
        btnEliminar.Enabled = False
        btnNuevo.Enabled = False
        chkSuperior.Checked = False

        btnGuardar.Enabled = True
        dgvCondicion.Enabled = False
        txtNombre.Text = ""
        txtLimiteInferior.Text = ""
        txtLimiteSuperior.Text = ""
        nudCantCuotas.Value = 0

        ' Blanks the current condition so the save that follows is stored as a new row.
        Cls.Condicion = Nothing
        Cls.Condicion.EstadoFila = "N"c
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        Panel2.Enabled = True
        btnGuardar.Enabled = True
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnEliminar.Enabled = False
        dgvCondicion.Enabled = False
        ' Only the state changes here; the fields already hold the selected row, loaded by
        ' dgvCondicion_SelectionChanged.
        Cls.Condicion.EstadoFila = "U"c
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If dgvCondicion.SelectedRows.Count > 0 Then
            ' The name in the question comes from the condition last loaded by the selection
            ' handler, while the row actually deleted is the grid's current row.
            If MessageBox.Show("¿Esta seguro que desea eliminar la Condición " & Cls.Condicion.descripcion & "?", "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Cls.Condicion = dgvCondicion.CurrentRow.DataBoundItem
                Cls.Condicion.EstadoFila = "D"c
                Cls.PersistirCondicion()

                ' Clearing the search and calling btnBuscar_Click reloads the full list, so the
                ' grid reflects the deletion.
                txtbuscar.Text = ""
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        If txtbuscar.TextLength > 0 Then
            ' Both sides are lowered, so the match ignores case; the result is a new filtered
            ' list, so the grid is no longer bound to the shared list itself until the search box
            ' is emptied.
            bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion.Where(Function(c) c.descripcion.ToLower.Contains(txtbuscar.Text.ToLower)).ToList
        Else
            bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion
        End If

        ' Makes the grid redraw from the new data source.
        bgsCondicion.ResetBindings(False)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ctrles(False)
        ' Reloading the current grid row puts its stored values back into the panel, discarding
        ' whatever was typed.
        dgvCondicion_SelectionChanged(sender, e)
    End Sub

    Private Sub dgvCondicion_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCondicion.SelectionChanged
        ' With an empty list (for example a search with no matches) the panel keeps its previous
        ' contents.
        If bgsCondicion.Count > 0 Then
            Cls.Condicion = bgsCondicion.Item(bgsCondicion.Position)
            txtNombre.Text = Cls.Condicion.descripcion
            cbxTipo.SelectedItem = Cls.Condicion.tipo
            txtLimiteInferior.Text = String.Format("{0:0.00}", Cls.Condicion.limite_inf)
            txtLimiteSuperior.Text = ""
            ' An upper limit of 0 means "none", so the box stays empty rather than showing 0.00.
            If Cls.Condicion.limite_sup > 0 Then
                txtLimiteSuperior.Text = String.Format("{0:0.00}", Cls.Condicion.limite_sup)
            End If
            ' Any nonzero upper limit checks the box, which also makes the upper-limit field
            ' visible.
            chkSuperior.Checked = Convert.ToBoolean(Cls.Condicion.limite_sup)
            nudCantCuotas.Value = Cls.Condicion.cuotas

        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' ValidateChildren returns False if any Validating handler set e.Cancel, and then nothing
        ' is saved.
        If ValidateChildren() Then
            ' Each save, new or edited, sets these four ids to 0.
            Cls.Condicion.sucursal_id = 0
            Cls.Condicion.marca_id = 0
            Cls.Condicion.rubro_id = 0
            Cls.Condicion.producto_id = 0

            With Cls.Condicion
                .descripcion = txtNombre.Text
                .tipo = cbxTipo.SelectedValue
                ' An empty lower limit is stored as 0.
                .limite_inf = IIf(txtLimiteInferior.Text.Length > 0, String.Format("{0:0.00}", txtLimiteInferior.Text), 0)
                If chkSuperior.Checked Then
                    .limite_sup = String.Format("{0:0.00}", txtLimiteSuperior.Text)
                Else
                    ' Unchecking the box stores 0, the same "no upper limit" value the selection
                    ' handler reads.
                    .limite_sup = 0
                End If
                .cuotas = nudCantCuotas.Value

                Cls.PersistirCondicion()

            End With

            MessageBox.Show(My.Resources.cargarExito, "Alta de Condición", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtbuscar.Text = ""
            ' Reloads the full list so the saved row appears, then returns to browse mode.
            btnBuscar_Click(Nothing, Nothing)
            ctrles(False)
        End If
    End Sub
    Private Sub txtNombre_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNombre.Validating
        If txtNombre.Text.Trim = "" Then
            ErrorProvider1.SetError(txtNombre, "Debe ingresar un Nombre")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(txtNombre, Nothing)
        End If
    End Sub

    Private Sub txtLimiteInferior_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtLimiteInferior.Validating
        If txtLimiteInferior.Text.Length > 0 Then
            Dim limiteInferior As Decimal
            ' An empty lower limit is accepted; otherwise it must parse as a Decimal of 0 or more,
            ' so "-5" or "abc" is rejected.
            If Not Decimal.TryParse(txtLimiteInferior.Text, limiteInferior) OrElse limiteInferior < 0 Then
                ErrorProvider1.SetError(txtLimiteInferior, "Debe ingresar un valor No negativo")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(txtLimiteInferior, Nothing)
            End If
        Else
            ErrorProvider1.SetError(txtLimiteInferior, Nothing)
        End If
    End Sub

    Private Sub txtLimiteSuperior_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtLimiteSuperior.Validating
        If txtLimiteSuperior.Text.Trim <> "" Then
            ' An unparsable or empty lower limit counts as 0 in the comparison below.
            Dim limiteInferior As Double = 0
            Double.TryParse(txtLimiteInferior.Text, limiteInferior)
            Dim limiteSuperior As Double
            ' The upper limit must be strictly above 0 and above the lower one: with a lower limit
            ' of 100, an upper limit of 100 is rejected and 150 passes.
            If Not Double.TryParse(txtLimiteSuperior.Text, limiteSuperior) OrElse limiteSuperior <= 0 Then
                ErrorProvider1.SetError(txtLimiteSuperior, "Debe ingresar un valor No negativo")
                e.Cancel = True
            ElseIf limiteSuperior <= limiteInferior Then
                ErrorProvider1.SetError(txtLimiteSuperior, "El valor ingresado es incorrecto")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(txtLimiteSuperior, Nothing)
            End If
        Else
            ' An empty upper limit is only an error when the checkbox says one is wanted.
            If chkSuperior.Checked And txtLimiteSuperior.Text.Trim = "" Then
                ErrorProvider1.SetError(txtLimiteSuperior, "El valor ingresado es incorrecto")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(txtLimiteSuperior, Nothing)
            End If

        End If
    End Sub

    Private Sub chkSuperior_CheckedChanged(sender As Object, e As EventArgs) Handles chkSuperior.CheckedChanged
        txtLimiteSuperior.Visible = chkSuperior.Checked
    End Sub
End Class
