' Designer-side partial of a Windows Forms dialog whose controls cover a product invoice type, a
' guarantee invoice type with its point of sale and number, a warning label, and Accept/Cancel
' buttons. Alongside the controls it declares working state: a ClsFacturaVta instance, style
' colors, invoice and prefactura entities, a BindingSource, several flags, and separate lists of
' product and guarantee pto_vta entries. Dispose releases the designer's component container and
' then the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes MyBase.Dispose run even if releasing the components throws.
        Try
            ' The container is released only for an explicit Dispose call, not finalization, and
            ' only if it was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DataGridViewTextBoxColumn28 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblCompFactGarantia As System.Windows.Forms.Label
    Friend WithEvents txtNroFactGarantia As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbxPtoVtaFactGarantia As System.Windows.Forms.ComboBox
    Friend WithEvents lblAdvertenciaIVADiferentes As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents cbxTipoFactGarantia As System.Windows.Forms.ComboBox
    Friend WithEvents cbxTipoFactProd As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Protected so subclasses of this form can use the same instance.
    ''' </summary>
    Protected ClsFV As ClsFacturaVta

    Dim ClsEst As modEstilos.ClsEstilo
    Dim colFore As Color
    Dim colBack As Color
    Dim colSelFore As Color
    Dim colSelBack As Color
    Dim facturaAUbicar As modEntities.factura

    Dim bgsPrefactura As BindingSource
    Dim soloPropias As Boolean

    Dim Prefactura As modEntities.prefactura

    Dim refrescarPV As Boolean

    Dim abrioForm As Boolean

    Dim sumarAltoSpcLineas As Boolean
    Dim restarAltoSpcLineas As Boolean

    ''' <summary>
    ''' Typed as Object, so any value fits and users must test or cast it.
    ''' </summary>
    Dim existePlantillaMail As Object
    Public frmMje As modFunciones.FrmConfirmar

    ''' <summary>
    ''' Handlers must match the delegate signature declared in FrmAdmFacturasVta.
    ''' </summary>
    Public Event RefreshNeeded As FrmAdmFacturasVta.RefreshNeededEventHandler
    ''' <summary>
    ''' Product and guarantee points of sale are kept in separate lists so entries for one side
    ''' never mix with the other.
    ''' </summary>
    Dim lstPVprobadosProd As List(Of modEntities.pto_vta)
    Dim lstPVprobadosGarantia As List(Of modEntities.pto_vta)

    Dim intentaGuardar As Boolean
End Class
