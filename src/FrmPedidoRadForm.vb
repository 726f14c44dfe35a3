Imports modEntities

''' <summary>
''' La pantalla de pedidos como RadForm, base de las variantes por cliente (FrmPedidoDalvoRo):
''' lleva dentro un FrmPedido, que hace todo el trabajo con el mismo ClsPedido.
''' </summary>
Public Class FrmPedidoRadForm
    Inherits Telerik.WinControls.UI.RadForm

    Protected Cls As New ClsPedido
    Private ReadOnly frmPedido As FrmPedido

    Public Sub New(ByVal varSesion As ClsVariablesSesion)
        Me.New(varSesion, False, Nothing, True)
    End Sub

    Public Sub New(ByVal varSesion As ClsVariablesSesion, ByVal guardaFactura As Boolean, ByVal cliente As cliente, ByVal conciliado As Boolean)
        If varSesion IsNot Nothing Then ClsVariablesSesion.Instancia = varSesion
        frmPedido = New FrmPedido(Cls, cliente, guardaFactura, conciliado) With {.TopLevel = False, .FormBorderStyle = FormBorderStyle.None, .Dock = DockStyle.Fill, .Visible = True}
        Text = frmPedido.Text
        Controls.Add(frmPedido)
        AddHandler frmPedido.FormClosed, Sub(s, e)
                                             DialogResult = frmPedido.DialogResult
                                             Close()
                                         End Sub
    End Sub

    ''' <summary>El grupo de datos del pedido, donde las variantes agregan sus botones.</summary>
    Protected ReadOnly Property gbxDatosPedido As GroupBox
        Get
            Return frmPedido.GrupoDatosPedido
        End Get
    End Property

    Protected Sub CargarClientePedido(ByVal clienteSucursal As cliente_sucursal, ByVal pedido As pedido)
        frmPedido.CargarClientePedido(clienteSucursal, pedido)
    End Sub

    Protected Sub PrepararFormulario()
        frmPedido.PrepararFormulario()
    End Sub

End Class
