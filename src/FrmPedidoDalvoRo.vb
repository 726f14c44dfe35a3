' Form that lets the user create a client through FrmCliente and, if that client has a branch
' matching Cls.Zona.ID, loads the branch and re-prepares the form.
Imports modEntities
Imports modVentas.Cls
Imports modEntities.Cls
Imports modPermisos

Public Class FrmPedidoDalvoRo

    Public Sub New(ByVal varSesion As ClsVariablesSesion)
        MyBase.New(varSesion)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal varSesion As ClsVariablesSesion, ByVal guardaFactura As Boolean, ByVal cliente As cliente, ByVal conciliado As Boolean)
        MyBase.New(varSesion, guardaFactura, cliente, conciliado)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' A client with a positive id counts as existing, so the create-client button is hidden; a
        ' null client or a non-positive id keeps it visible.
        If cliente IsNot Nothing AndAlso cliente.id > 0 Then
            Me.btnAltaDeCliente.Visible = False
        End If
    End Sub

    Private Sub btnAltaDeCliente_Click(sender As System.Object, e As EventArgs) Handles btnAltaDeCliente.Click
        Dim frm = ClsPermisos.loadForm(New modEntidad.FrmCliente, True)
        If frm.ShowDialog = DialogResult.OK Then
            Dim nuevoCliente = CType(frm.Tag, cliente)
            ' Without a branch whose zona_id equals Cls.Zona.ID, an accepted dialog changes
            ' nothing.
            Dim nuevoCliSucur = nuevoCliente.lst_Cliente_sucursal.Find(Function(x) x.zona_id = Cls.Zona.ID)
            If Not nuevoCliSucur Is Nothing Then
                CargarClientePedido(nuevoCliente.lst_Cliente_sucursal.Find(Function(x) x.zona_id = Cls.Zona.ID), Nothing)
                PrepararFormulario()
            End If

        End If
        ' Runs whether or not the dialog was accepted.
        frm.Dispose()
    End Sub

End Class
