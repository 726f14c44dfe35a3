' A dialog that lists orders for the session's branch, shows the lines of the selected order,
' filters the list as the user types, deletes an order inside a transaction, and hands the chosen
' order back to the caller. Orders flow from Cls.lstPedido through bgsPedido into dgvPedidos. Each
' selection change stores the current order in Cls.Pedido, which the delete and accept handlers
' then act on.
Imports modEntities

Public Class DlgPedidos
#Region "Atributos"
    Private Cls As New ClsPedido
    Private bgsPedido As New BindingSource
#End Region
#Region "Metodos"
    Public Sub New(listaPedidos As List(Of pedido))
        InitializeComponent()
        Cls.lstPedido = listaPedidos
    End Sub
    ''' <summary>
    ''' Sets the shared session instance and leaves Cls's order list as ClsPedido initializes it.
    ''' </summary>
    Public Sub New(VariableSesion As ClsVariablesSesion)
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
    End Sub
#End Region
#Region "Eventos"

    Private Sub DlgFacPendientes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Formato del Dialogo
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        Me.Text = "Pedidos en sucursal: " & ClsVariablesSesion.Instancia.Sucursal.v_EmpresaSucursal
        'CARGA inicial de datos
        dgvPedidos.AutoGenerateColumns = False
        dgvLineasPedido.AutoGenerateColumns = False
        ' A non-empty list passed to the first constructor is shown as it is; pending orders are
        ' loaded only when the list is empty.
        If (Cls.lstPedido.Count = 0) Then
            Cls.CargarPedidosPendientes()
        End If
        bgsPedido.DataSource = Cls.lstPedido
        bgsPedido.ResetBindings(False)
        dgvPedidos.DataSource = bgsPedido
    End Sub


    Private Sub dgvPedidos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPedidos.SelectionChanged
        If dgvPedidos.CurrentRow IsNot Nothing Then
            Cls.Pedido = dgvPedidos.CurrentRow.DataBoundItem
            lblItems.Text = "Items del Pedido Nro.: " & Cls.Pedido.nro()
            dgvLineasPedido.DataSource = Cls.Pedido.lst_Pedido_linea
        End If
    End Sub

    Private Sub txtBuscar_KeyUp(sender As Object, e As KeyEventArgs) Handles txtBuscar.KeyUp
        If (txtBuscar.TextLength > 0) Then
            ' The order number is compared with the lowercased search text without lowercasing the
            ' number, while the client name is matched case-insensitively. The filtered result is
            ' a new list, so Cls.lstPedido keeps every order.
            bgsPedido.DataSource = Cls.lstPedido.Where(Function(p) p.nro.Contains(txtBuscar.Text.ToLower) Or p.v_ClienteAyn.ToLower.Contains(txtBuscar.Text.ToLower)).ToList
        Else
            bgsPedido.DataSource = Cls.lstPedido
        End If
        bgsPedido.ResetBindings(False)
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If MessageBox.Show("Esta seguro que desea eliminar el pedido Nro.: " & Cls.Pedido.nro() & " ?", "Eliminar Pedido", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            Cls.IniciarTrn()
            Dim confirmado As Boolean = False
            Try
                Cls.Pedido.EstadoFila = "D"c
                Cls.PersistirPedido()
                Cls.gettrn.Commit()
                ' Set right after Commit so that a failure while reloading does not try to roll
                ' back a committed transaction.
                confirmado = True
                Cls.CargarPedidosPendientes()
                ' The deleted order's row stops being current before the shorter list is bound.
                bgsPedido.Position = 0
                bgsPedido.DataSource = Cls.lstPedido
                bgsPedido.ResetBindings(False)
            Catch ex As Exception
                If Not confirmado Then Cls.gettrn.Rollback()
                MessageBox.Show(ex.Message())
            End Try
        End If
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' The caller reads the selected order from Tag once the dialog returns OK.
        If dgvPedidos.SelectedRows.Count > 0 Then Me.Tag = Cls.Pedido : Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub dgvPedidos_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgvPedidos.MouseDoubleClick
        ' A double-click follows the same path as the accept button.
        btnAceptar_Click(Nothing, Nothing)
    End Sub

#End Region


End Class
