' Declares the designer-held part of a form with a cheque toolstrip (a drop-down with reject and
' change items), financing and payment-total labels, an error provider, a split container and nine
' text columns for line items. Dispose releases the designer's component container before the base
' form cleans up. Four Decimal totals are kept as private form state.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally guarantees the base form's Dispose still runs if releasing the components
        ' throws.
        Try
            ' Components are released only on an explicit dispose, and only when the designer
            ' created the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on this class attach to these controls' events.
    ''' </summary>
    Friend WithEvents pbxAutorizarNroFactura As System.Windows.Forms.PictureBox
    Friend WithEvents tsCheques As System.Windows.Forms.ToolStrip
    Friend WithEvents btnDevolverCheque As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnRechazarCheque As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCambiarCheque As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblFinanciacion As System.Windows.Forms.Label
    Friend WithEvents lblTotalPago As System.Windows.Forms.Label
    Friend WithEvents erpInfo As System.Windows.Forms.ErrorProvider
    Friend WithEvents spcFiscalPagos As System.Windows.Forms.SplitContainer
    Friend WithEvents colServicio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGasto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInteres As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIva As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSuntuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSubTotal As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' Dim at class level makes these private, and each starts at zero until assigned.
    ''' </summary>
    Dim TotalPedido As Decimal
    Dim TotalPago As Decimal
    Dim TotalIntereses As Decimal
    Dim Total As Decimal

End Class
