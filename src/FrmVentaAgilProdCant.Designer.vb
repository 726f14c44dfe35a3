Imports modEntities
Imports modFunciones
Imports modFiscal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmVentaAgilProdCant
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents spcTodo As System.Windows.Forms.SplitContainer
    Friend WithEvents spcCuerpo As System.Windows.Forms.SplitContainer
    Friend WithEvents spcIzq As System.Windows.Forms.SplitContainer
    Friend WithEvents lblPrecio As System.Windows.Forms.Label
    Friend WithEvents lblFacturaLineaDesc As System.Windows.Forms.Label
    Friend WithEvents pbxProducto As System.Windows.Forms.PictureBox
    Friend WithEvents flpSubtotales As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents dgvLineas As System.Windows.Forms.DataGridView
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblCambio As System.Windows.Forms.Label
    Friend WithEvents lblTitCambio As System.Windows.Forms.Label
    Friend WithEvents lblTitTotal As System.Windows.Forms.Label
    Friend WithEvents btnAgregarPromocion As System.Windows.Forms.Button
    Friend WithEvents lblCant As System.Windows.Forms.Label
    Friend WithEvents btnAgregarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnAgregarProducto As System.Windows.Forms.Button
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents btnCantidad As System.Windows.Forms.Button
    Friend WithEvents spcDcha As System.Windows.Forms.SplitContainer
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents spcArriba As System.Windows.Forms.SplitContainer
    Friend WithEvents btnBuscarCliente As System.Windows.Forms.Button
    Friend WithEvents pbxCliente As System.Windows.Forms.PictureBox
    Friend WithEvents lblTelefono As System.Windows.Forms.Label
    Friend WithEvents lblCliente As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardarVenta As System.Windows.Forms.Button
    Friend WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Friend WithEvents btnReintentarArca As System.Windows.Forms.Button
    Friend WithEvents txtNro As System.Windows.Forms.TextBox
    Friend WithEvents cbxTipo As System.Windows.Forms.ComboBox
    Friend WithEvents lblUsuario As System.Windows.Forms.Label
    Friend WithEvents lblPagos As System.Windows.Forms.Label
    Friend WithEvents lblTitPagos As System.Windows.Forms.Label

    Friend WithEvents btnDeposito As System.Windows.Forms.Button
    Friend WithEvents lblDeposito As System.Windows.Forms.Label
    Friend WithEvents spcAccesoRapido As System.Windows.Forms.SplitContainer
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents pbxMostrarAccRap As System.Windows.Forms.PictureBox
    Friend WithEvents ttp As System.Windows.Forms.ToolTip
    Friend WithEvents tsAcciones As System.Windows.Forms.ToolStrip
    Friend WithEvents tsMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnImprimirUltFac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnNCUltFac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAnularUltFac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnVerFacturas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsLinea As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnQuitarLinea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnModifCantLinea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrDep As System.Windows.Forms.Timer
    Friend WithEvents tmrMje As System.Windows.Forms.Timer
    Friend WithEvents btnReimprimirComanda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents spcIzqAb As System.Windows.Forms.SplitContainer
    Friend WithEvents btnEnvio As System.Windows.Forms.Button
    Friend WithEvents btnReserva As System.Windows.Forms.Button
    Friend WithEvents btnLocal As System.Windows.Forms.Button
    Friend WithEvents txtCliente As System.Windows.Forms.TextBox
    Friend WithEvents btnModificarCliente As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsSeparador1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnConfigurarImpresoraComanda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnProdVolver As System.Windows.Forms.PictureBox
    Friend WithEvents btnProdIzq As System.Windows.Forms.PictureBox
    Friend WithEvents flpProductos As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents erpWarning As System.Windows.Forms.ErrorProvider
    Friend WithEvents erpError As System.Windows.Forms.ErrorProvider
    Friend WithEvents ttpReintentar As System.Windows.Forms.ToolTip
    Friend WithEvents btnModificarImporte As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnQuitarBonificacion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colCant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCodigo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDetalle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIva As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPromocion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSubtotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblListaPrecios As System.Windows.Forms.Label
    Friend WithEvents lblObs As System.Windows.Forms.Label
    Friend WithEvents chkObservaciones As System.Windows.Forms.CheckBox
    Friend WithEvents spcIzqComanda As System.Windows.Forms.SplitContainer
    Friend WithEvents lblInfoCotizacion As System.Windows.Forms.Label

#Region "Atributos"
    Protected Cls As ClsVentaAgilProdCant
    Protected ClsEst As modEstilos.ClsEstilo
    Private ClsFV As ClsFacturaVta
    Private PromoFact As promocion_linea 'Para ver el combo
    Protected soloPagos As Boolean   'La primera vez estar según configuración, se usa para depósitos
    Protected cerrarPantalla As Boolean 'Indica que al soltar el mouse, se cerrará la pantalla
    Private btnGuardarVentaPrueba As Button

    'Label sobre el botón de agregar, se usa para resaltar
    Private lblResalt As Label

    'Lista de precios, sirve como no es modificable, se obtiene de primer línea
    Private listaPrecioId As Integer


#Region "Errores y warnings"
    ''' <summary>
    ''' Segundos durante los cuales se mostrará el mensaje
    ''' </summary>
    ''' <remarks></remarks>
    Dim segundosMensaje As Decimal
    Private lstPVErrorAfip As List(Of pto_vta)
#End Region

#Region "ARCA"
    ''' <summary>
    '''    Almacena el estado actual de conexión con ARCA. Controla si ARCA está disponible o no.
    ''' </summary>
    ''' <remarks></remarks>
    Dim estadoArcaActual As EstadoArca

    Private contadorConsultaArca As Integer

    ''' <summary>
    ''' Indicará si todavía se está cargando el formulario
    ''' </summary>
    Private inicializando As Boolean

    ''' <summary>
    ''' Indicará si está cargando los tipos
    ''' </summary>
    Private cargandoTipos As Boolean

    ''' <summary>
    '''    Recuerda el color original de cbxTipo. Pueden ser uno de los dos, normal o gris habilitado(los ojos del combo).
    ''' </summary>
    ''' <remarks></remarks>
    Private colorComboOriginal As Color

    ''' <summary>
    ''' Formulario sobre el combo cuando Arca no está disponible
    ''' </summary>
    Private frmBannerArca As Form

    Friend WithEvents frmMje As modFunciones.FrmConfirmar
#End Region
#End Region

End Class
