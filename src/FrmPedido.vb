' Declares the Windows Forms designer part of an order form: it disposes its component container,
' declares the form's controls as WithEvents fields, and holds private fields that store state for
' the class's other parts.
Option Strict On

Imports modEntities
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmPedido
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the container throws.
        Try
            ' The container is disposed only on explicit disposal, when disposing is True, and
            ' only if it was created, since it stays Nothing when the form holds no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of the class bind to these controls, and
    ''' assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents spcLineasImpuestos As SplitContainer
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblSubTotalRedondeo As Label
    Friend WithEvents spcLineas As SplitContainer
    Friend WithEvents gbxPedidoLinea As GroupBox
    Friend WithEvents dgvImpuestos As DataGridView
    Friend WithEvents colImpuestoImporte As DataGridViewTextBoxColumn
    Friend WithEvents lblFacturarPedido As Label
    Friend WithEvents lblZona As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents legajo As DataGridViewTextBoxColumn
    Friend WithEvents colCliente As DataGridViewTextBoxColumn
    Friend WithEvents colSucursal As DataGridViewTextBoxColumn
    Friend WithEvents colDirSuc As DataGridViewTextBoxColumn
    Friend WithEvents colZona As DataGridViewTextBoxColumn
    Friend WithEvents btnPromocion As Button
    Friend WithEvents tablePanel As TableLayoutPanel
    Friend WithEvents txtCodigoProducto As TextBox
    Friend WithEvents lblCodigo As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents lblProducto As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents lblBonif As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents lblCantidad As Label
    Friend WithEvents lblPrecio As Label
    Friend WithEvents lblIva As Label
    Friend WithEvents txtBonif As TextBox
    Friend WithEvents lblCantidadDisponible As Label
    Friend WithEvents txtCantidadPedido As TextBox
    Friend WithEvents lblCambio As Label
    Friend WithEvents chkDevolucion As CheckBox

    ' Definir la clase que se va a usar en el formulario
    Protected Cls As ClsPedido
    Private ClsFacturaVenta As ClsFacturaVta
    ''' <summary>
    ''' These four Point fields form an original pair and a changed pair of location and size
    ''' values.
    ''' </summary>
    Private GbxLocationOriginal As Point
    Private GbxSizeOriginal As Point
    Private GbxLocationCambiado As Point
    Private GbxSizeCambiado As Point
    Private bgsBusqueda As BindingSource
    Private bgsLnPedido As BindingSource
    Private _pedido As pedido
    Private bandera As Boolean
    Protected Friend persistirFactura As Boolean
    Private clienteGestion As cliente
    Private LineaPromocionEspecial As pedido_linea
    ''' <summary>
    ''' Being nullable, this field has three states: True, False, and Nothing while unset.
    ''' </summary>
    Private conciliado As Boolean?
    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the Private fields above.
    ''' </summary>
    Dim tt As ToolTip
    Dim resultRedondeo As Decimal
    Dim subTotal As Decimal
    Dim todasLasZonas As Boolean
    Dim cargarFromPresupuesto As Boolean
    Dim cerrarVentana As Boolean
    Dim lstFacturaImpuestosAux As List(Of factura_impuesto)
    Private PermiteFacturarPedido As Boolean
    Dim colorLeave As Color
    Dim colorEnter As Color

End Class
