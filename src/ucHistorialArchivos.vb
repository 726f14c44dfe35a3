Imports modEntities

''' <summary>Los archivos bancarios ya imputados de un origen (pestaña "Procesados").</summary>
Public Class ucHistorialArchivos
    Inherits UserControl

    ''' <summary>
    ''' Read-only and without the new-row line, so the grid only displays the history.
    ''' </summary>
    Private ReadOnly dgv As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Private ReadOnly origen As String

    Public Sub New(origen As String)
        Me.origen = origen
        Dock = DockStyle.Fill
        Controls.Add(dgv)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Runs once, the first time the control is shown, and binds the grid directly to the
        ' history rows for this origin.
        dgv.DataSource = ClsArchivoProcesado.Historial(origen)
    End Sub
End Class
