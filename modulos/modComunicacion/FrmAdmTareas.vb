Imports modEntities

''' <summary>Lista de tareas; la gestión del cliente de la tarea elegida la da la pantalla que hereda de ésta.</summary>
Public Class FrmAdmTareas
    Inherits Form

    ''' <summary>
    ''' Each refresh reads every task through ClsTarea and filters the list in memory.
    ''' </summary>
    Private ReadOnly Cls As New ClsTarea
    Protected WithEvents chkSoloPendientes As New CheckBox With {.Text = "Sólo pendientes", .Checked = True, .AutoSize = True}
    Protected WithEvents btnActualizar As New Button With {.Text = "Actualizar", .AutoSize = True}
    Protected WithEvents btnGestionCliente As New Button With {.Text = "Gestión del cliente", .AutoSize = True}
    Protected WithEvents dgvTareas As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    Public Sub New()
        Text = "Tareas"
        Dim barra As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        barra.Controls.AddRange({chkSoloPendientes, btnActualizar, btnGestionCliente})
        Controls.Add(dgvTareas)
        Controls.Add(barra)
    End Sub

    Private Sub FrmAdmTareas_Load(sender As Object, e As EventArgs) Handles Me.Load
        btnActualizar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' One handler serves both the button and the checkbox, so toggling the filter reloads the grid
    ''' at once. Load calls it with Nothing arguments, which the body ignores.
    ''' </summary>
    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click, chkSoloPendientes.CheckedChanged
        ' While the box is checked, tasks whose estado is "FINALIZADA" are left out.
        dgvTareas.DataSource = Cls.lstTareas(chkSoloPendientes.Checked)
    End Sub

    ''' <summary>
    ''' Does nothing here and has no Handles clause; the screen that inherits from this one
    ''' overrides it.
    ''' </summary>
    Protected Overridable Sub btnGestionCliente_Click(sender As Object, e As EventArgs)
    End Sub
End Class
