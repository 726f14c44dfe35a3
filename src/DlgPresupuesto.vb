' Lets the user pick one of a client's presupuesto records. On load the form is styled, the date
' range is set to the two months ending today, and the matching presupuestos are listed newest
' first. Selecting exactly one row shows its lines in the second grid. Accept hands the current
' presupuesto back through Tag with DialogResult OK, or returns Cancel if no row is current.
Imports modEntities
Imports modEstilos

Public Class DlgPresupuesto

    Private Cls As New ClsPresupuesto

    Sub New(elCliente As cliente)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls.Cliente = elCliente

    End Sub

    Private Sub DlgPresupuesto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' With auto-generation off, only the columns already defined on the grids are shown.
        dgvPresupuesto.AutoGenerateColumns = False
        dgvPresupuestoLinea.AutoGenerateColumns = False

        dtpDesdePresupuesto.Value = ClsMain.FechaHoy.AddMonths(-2)
        dtpHastaPresupuesto.Value = ClsMain.FechaHoy

        BuscarPresupuestos()
    End Sub

    Private Sub btnBuscarPresupuestos_Click(sender As Object, e As EventArgs) Handles btnBuscarPresupuestos.Click
        BuscarPresupuestos()
    End Sub

    Private Sub BuscarPresupuestos()
        Cls.Cliente.lstPresupuesto = Nothing

        ' The end date is exclusive one day later, so the whole end day counts: with Hasta on the
        ' 10th, times up to 23:59 on the 10th match, but midnight on the 11th does not.
        Dim listaOrdenada = (From p In Cls.Cliente.lstPresupuesto Where p.fechahora >= dtpDesdePresupuesto.Value.Date And p.fechahora < dtpHastaPresupuesto.Value.Date.AddDays(1) Order By p.fechahora Descending).ToList()
        dgvPresupuesto.DataSource = New SortList(Of presupuesto)(listaOrdenada)
    End Sub

    Private Sub dgvPresupuesto_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuesto.SelectionChanged
        ' With no row or several rows selected, the line grid is cleared instead.
        If dgvPresupuesto.SelectedRows.Count = 1 Then
            dgvPresupuestoLinea.DataSource = DirectCast(dgvPresupuesto.CurrentRow.DataBoundItem, presupuesto).lstPresupuestoLinea
        Else
            dgvPresupuestoLinea.DataSource = Nothing
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If dgvPresupuesto.CurrentRow IsNot Nothing Then
            Tag = DirectCast(dgvPresupuesto.CurrentRow.DataBoundItem, presupuesto)
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
