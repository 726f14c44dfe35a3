' Order form that hands session and customer data to its base form, hides the new-customer button
' when an existing customer is given, and otherwise lets the user create a customer and load it
' into the order.
Imports modEntities

Public Class FrmPedidoDalvoRo
    Public Sub New(varSesion As ClsVariablesSesion)
        MyBase.New(varSesion)

        ' Llamada obligatoria por el Diseñador.
        InitializeComponent()
    End Sub

    Public Sub New(varSesion As ClsVariablesSesion, guardaFactura As Boolean, cliente As cliente, conciliado As Boolean)
        MyBase.New(varSesion, guardaFactura, cliente, conciliado)

        ' Llamada obligatoria por el Diseñador.
        InitializeComponent()

        ' An id of zero or below counts as no stored customer, so the button stays visible.
        If cliente IsNot Nothing AndAlso cliente.id > 0 Then
            btnAltaDeCliente.Visible = False
        End If
    End Sub

    Private Sub btnAltaDeCliente_Click(sender As Object, e As EventArgs) Handles btnAltaDeCliente.Click
        Using frm As Form = modPermisos.ClsPermisos.loadForm(New modEntidad.FrmCliente, True)

        If frm.ShowDialog = DialogResult.OK Then
            Dim cli As cliente = CType(frm.Tag, cliente)

            ' Only the first branch in the session zone is loaded; if no branch matches, the new
            ' customer is not loaded into the order.
            If (cli.lst_Cliente_sucursal.Find(Function(x) x.zona_id = Cls.Zona.id) IsNot Nothing) Then
                CargarClientePedido(cli.lst_Cliente_sucursal.Find(Function(x) x.zona_id = Cls.Zona.id), Nothing)
                PrepararFormulario()
            End If
        End If
        End Using
    End Sub
End Class
