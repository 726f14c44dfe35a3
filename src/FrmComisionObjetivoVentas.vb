' A WinForms editor for commission conditions with sales targets. Conditions come from the shared
' ClsEnumerados list into a grid through a BindingSource, and a description search narrows that
' list. The user creates, edits or deletes a condition through Cls. Selecting a row copies that
' condition into Cls.Condicion and the input fields, and ctrles switches the form between browse
' and edit mode. Saving runs inside a transaction on Cls, then re-runs the search to refresh the
' grid.
Option Compare Text
Imports modEntities
Imports modEstilos

Public Class FrmComisionObjetivoVentas
    ''' <summary>
    ''' Every handler reads and writes this one instance: the condition being edited lives in
    ''' Condicion, and the transaction and persist calls go through it too.
    ''' </summary>
    Private Cls As New ClsComision
    ''' <summary>
    ''' The grid binds to this BindingSource rather than to the list, so the search can swap the
    ''' source. Its Position is what SelectionChanged reads.
    ''' </summary>
    Private bgsCondicion As New BindingSource

    ''' <summary>
    ''' The session is stored in the shared ClsVariablesSesion.Instancia before Load runs, because
    ''' Load passes that instance to the style helper.
    ''' </summary>
    Sub New(ByVal VariableSesion As ClsVariablesSesion)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ClsVariablesSesion.Instancia = VariableSesion
    End Sub

    Private Sub FrmCondicion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' With this off, the grid shows only the columns defined in the designer.
        Me.dgvCondicion.AutoGenerateColumns = False
        bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion
        Me.dgvCondicion.DataSource = Me.bgsCondicion


        ' Save stores SelectedValue, the id, into Condicion.tipo.
        With Me.cbxTipo
            .ValueMember = "id"
            .DisplayMember = "tipo"
            .DataSource = ClsEnumerados.Instancia.lst_TipoDeComision
        End With

        ctrles(False)
        txtbuscar.Control.Select()
    End Sub
    ''' <summary>
    ''' ctrles(True) is edit mode and ctrles(False) is browse mode. The panel and Guardar follow
    ''' valor, while the grid and the other buttons take the opposite. The name error is also
    ''' cleared here.
    ''' </summary>
    Private Sub ctrles(ByVal valor As Object)
        Me.Panel2.Enabled = valor
        Me.dgvCondicion.Enabled = Not valor
        Me.btnGuardar.Enabled = valor
        Me.btnEditar.Enabled = Not valor
        Me.btnEliminar.Enabled = Not valor
        Me.btnNuevo.Enabled = Not valor
        Me.ErrorProvider1.SetError(Me.txtNombre, Nothing)

    End Sub
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Me.Panel2.Enabled = True
        Me.btnEditar.Enabled = False
        Me.btnEliminar.Enabled = False
        Me.btnNuevo.Enabled = False
        Me.btnGuardar.Enabled = True
        Me.dgvCondicion.Enabled = False
        Me.txtNombre.Text = ""
        Me.txtObjVenta.Text = ""

        Me.Cls.Condicion = Nothing
        ' The letter set here travels with Cls.Condicion into PersistirCondicion: N here, U in
        ' edit and D in delete.
        Me.Cls.Condicion.EstadoFila = "N"
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        Me.Panel2.Enabled = True
        Me.btnGuardar.Enabled = True
        Me.btnNuevo.Enabled = False
        Me.btnEditar.Enabled = False
        Me.btnEliminar.Enabled = False
        Me.dgvCondicion.Enabled = False
        ' Edit keeps the Condicion that the last SelectionChanged loaded, so the changes apply to
        ' the grid's current item.
        Me.Cls.Condicion.EstadoFila = "U"
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If dgvCondicion.SelectedRows.Count > 0 Then
            If MessageBox.Show("¿Esta seguro que desea eliminar la Condición " + Me.Cls.Condicion.descripcion + "?", "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.Cls.Condicion = Me.dgvCondicion.CurrentRow.DataBoundItem
                Me.Cls.Condicion.EstadoFila = "D"

                Me.Cls.PersistirCondicion()
                txtbuscar.Text = ""
                ' Clearing the search text and calling the search handler rebinds the full list,
                ' so the grid shows the change.
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        If txtbuscar.TextLength > 0 Then

            ' The match is a case-insensitive substring: "ven" matches "Objetivo Ventas". ToList
            ' gives a new list, so changes to lstCondicion show only after the next search.
            bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion.Where(
                                Function(c) c.descripcion.ToLower.Contains(txtbuscar.Text.ToLower)).ToList()

        Else
            bgsCondicion.DataSource = ClsEnumerados.Instancia.lstCondicion

        End If
        ' Passing False tells the grid that the items changed but the columns did not.
        bgsCondicion.ResetBindings(False)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ctrles(False)
        ' Cancel reloads the fields from the current row, which drops any text the user typed.
        dgvCondicion_SelectionChanged(sender, e)
    End Sub

    Private Sub dgvCondicion_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCondicion.SelectionChanged
        ' This guards an empty source. Position indexes whichever list is bound, filtered or full.
        If bgsCondicion.Count > 0 Then
            Cls.Condicion = bgsCondicion.Item(bgsCondicion.Position)

            txtNombre.Text = Cls.Condicion.descripcion
            cbxTipo.SelectedItem = Cls.Condicion.tipo
            ' The value is shown with two decimals: 1500 becomes "1500.00", using the current
            ' culture's separator.
            txtObjVenta.Text = String.Format("{0:0.00}", Cls.Condicion.objetivo)

        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' ValidateChildren runs the Validating handlers below. If any of them sets Cancel, it
        ' returns False and nothing is saved.
        If Me.ValidateChildren = True Then
            Dim finalizo As Boolean = False
            Cls.IniciarTrn()
            Try
                ' The four scope ids are reset to 0 on every save, whether the condition is new or
                ' edited.
                Cls.Condicion.sucursal_id = 0
                Cls.Condicion.marca_id = 0
                Cls.Condicion.rubro_id = 0
                Cls.Condicion.producto_id = 0

                With Cls.Condicion
                    .descripcion = txtNombre.Text
                    .tipo = cbxTipo.SelectedValue
                    .objetivo = IIf(txtObjVenta.Text.Length > 0, String.Format("{0:0.00}", txtObjVenta.Text), 0)
                End With

                Cls.PersistirCondicion()
                ' Commit runs only after persisting succeeds. On an exception the transaction
                ' rolls back and finalizo stays False, so the form stays in edit mode.
                Cls.gettrn.Commit()
                finalizo = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR + vbNewLine + ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            If finalizo Then
                MessageBox.Show(My.Resources.cargarExito, "Alta de Condición", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtbuscar.Text = ""
                btnBuscar_Click(Nothing, Nothing)
                ctrles(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting Cancel keeps the focus on the box. A name made only of spaces is rejected.
    ''' </summary>
    Private Sub txtNombre_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNombre.Validating
        If txtNombre.Text.Trim = "" Then
            Me.ErrorProvider1.SetError(txtNombre, "Debe ingresar un Nombre")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(txtNombre, Nothing)
        End If
    End Sub

    Private Sub txtObjVenta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtObjVenta.Validating
        ' Empty text is allowed and saves as 0; text that is not a number (a lone "-") is
        ' refused before CDec runs.
        If txtObjVenta.Text.Length > 0 AndAlso (Not IsNumeric(txtObjVenta.Text) OrElse CDec(txtObjVenta.Text) < 0) Then
            ' For example, "-3" is numeric but below zero and lands here, while "12.5" passes.
            Me.ErrorProvider1.SetError(txtObjVenta, "Debe ingresar un valor No negativo")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(txtObjVenta, Nothing)
        End If
    End Sub

End Class
