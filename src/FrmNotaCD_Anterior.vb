' Holds the designer-managed half of a partial Windows Forms form: disposal of its component
' container, fields for its controls, grid columns, menu items and a timer, and the form's own
' state fields. Because the class is Partial, every field here belongs to the same class as its
' other declarations, and the WithEvents fields let event handlers attach to these objects with
' Handles clauses.
Imports System.ComponentModel
Imports modComunicacion
Imports modEntidad
Imports modReportes
Imports modWebServices
Imports Telerik.WinControls.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmNotaCD_Anterior
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the component container throws.
        Try
            ' Components are released only on an explicit Dispose (disposing True), not during
            ' finalization, and only when the container was actually created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents spcGasto As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlNroOrden As System.Windows.Forms.Panel
    Friend WithEvents txtTipoGasto As System.Windows.Forms.TextBox
    Friend WithEvents tmrBuscar As System.Windows.Forms.Timer
    Friend WithEvents formapagoDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImportePesos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents importeDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents loteDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cuponDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Conciliado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnIndicarServicio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnIndicarGasto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnModificarLinea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkConsumidorFinal As CheckBox
    Friend WithEvents btnModificarDescripcion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spcServDcha As SplitContainer
    Friend WithEvents lblConsumidorFinal As Label
    Friend WithEvents btnEliminarSuntuario As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colServicio As DataGridViewTextBoxColumn
    Friend WithEvents colGasto As DataGridViewTextBoxColumn
    Friend WithEvents colLinDescripcion As DataGridViewTextBoxColumn
    Friend WithEvents colLinImporte As DataGridViewTextBoxColumn
    Friend WithEvents colIva As DataGridViewTextBoxColumn
    Friend WithEvents colSuntuario As DataGridViewTextBoxColumn
    Friend WithEvents colSubTotal As DataGridViewTextBoxColumn

    ''' <summary>
    ''' These fields are Protected, so forms derived from this one can use these objects directly.
    ''' </summary>
    Protected Cls As ClsFacturaVta
    Protected ClsCom As ClsComunicacion
    Protected bgsLineas As BindingSource
    Protected bgsPagos As BindingSource
    ''' <summary>
    ''' Private flags and totals are visible to this class alone. The totals are Decimal, so sums of
    ''' money keep exact decimal digits instead of binary rounding.
    ''' </summary>
    Private detectoImpresoraFiscal As Boolean
    Private modificando As Boolean
    Private TotalPedido As Decimal
    Private TotalPago As Decimal
    Private Total As Decimal
    Protected exito As Boolean
End Class
