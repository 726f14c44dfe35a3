Imports modEntities
Imports modFunciones
Imports modReportes
Imports modFiscal
Imports modStock
Imports modEntidad
Imports modProduccion
Imports modTesoreria
Imports modTarjeta
Imports modWeb
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports modComunicacion
Imports modImagenes
Imports modWebServices
Imports modLogistica
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Enumerations
Imports modEstilos
Imports Telerik.WinControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Public WithEvents lets code outside the form read or replace this panel. Replacing it moves
    ''' every Handles handler to the new instance.
    ''' </summary>
    Public WithEvents PrincipalPanel As System.Windows.Forms.Panel
    Public WithEvents Panel4 As System.Windows.Forms.Panel
    Public WithEvents chkConsumidorFinal As System.Windows.Forms.CheckBox
    Public WithEvents txtObservacion As System.Windows.Forms.TextBox
    Public WithEvents lblObs As System.Windows.Forms.Label
    Public WithEvents lblObservPie As System.Windows.Forms.Label
    Public WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Public WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Public WithEvents cbxTipo As System.Windows.Forms.ComboBox
    Public WithEvents txtNroFact As System.Windows.Forms.TextBox
    Public WithEvents lblTitNro As System.Windows.Forms.Label
    Public WithEvents cbxVendedor As System.Windows.Forms.ComboBox
    Public WithEvents btnAutorizarLP As System.Windows.Forms.Button
    Public WithEvents cbxListaPrecios As System.Windows.Forms.ComboBox
    Public WithEvents lblTotalPago As System.Windows.Forms.Label
    Public WithEvents lblFormasPagoPres As System.Windows.Forms.Label
    Public WithEvents cbxFormasPagoPres As System.Windows.Forms.ComboBox
    Public WithEvents cbxPie As System.Windows.Forms.ComboBox
    Public WithEvents lblDatosCliente As System.Windows.Forms.Label
    Public WithEvents btnFactura As System.Windows.Forms.Button
    Public WithEvents cbxCondicionVenta As System.Windows.Forms.ComboBox
    Public WithEvents btnAgregarPago2 As System.Windows.Forms.Button
    Public WithEvents lblAdvertenciaIVADiferentes As System.Windows.Forms.Label
    Public WithEvents spcLineas As System.Windows.Forms.SplitContainer
    Public WithEvents gbxProdPed As System.Windows.Forms.GroupBox
    Public WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Public WithEvents gbxProductoBuscar As System.Windows.Forms.GroupBox
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents txtCodigoProducto As System.Windows.Forms.TextBox
    Public WithEvents btnBuscarProductoStk As System.Windows.Forms.Button
    Public WithEvents gbxDeposito As System.Windows.Forms.GroupBox
    Public WithEvents cbxDeposito As System.Windows.Forms.ComboBox
    Public WithEvents gbxPromocion As System.Windows.Forms.GroupBox
    Public WithEvents btnPromocion As System.Windows.Forms.Button
    Public WithEvents gbxLineas As System.Windows.Forms.GroupBox
    Public WithEvents dgvLineas As System.Windows.Forms.DataGridView
    Public WithEvents colLstLineas As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents gbxImpuestos As System.Windows.Forms.GroupBox
    Public WithEvents dgvFacturaImpuesto As System.Windows.Forms.DataGridView
    Public WithEvents gbxLote As System.Windows.Forms.GroupBox
    Public WithEvents spcProxLote As System.Windows.Forms.SplitContainer
    Public WithEvents chkUltimoLote As System.Windows.Forms.CheckBox
    Public WithEvents lblCantLineas As System.Windows.Forms.Label
    Public WithEvents gbxAgregar As System.Windows.Forms.GroupBox
    Public WithEvents spcLineasOrd As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' ToolStripSplitButton raises ButtonClick only for the button part. Click also fires when the
    ''' arrow part is pressed, so the main action belongs in ButtonClick.
    ''' </summary>
    Public WithEvents btnAceptar As System.Windows.Forms.ToolStripSplitButton
    Public WithEvents spcDer As System.Windows.Forms.SplitContainer
    Public WithEvents gbxDatosVehiculoEquipo As System.Windows.Forms.GroupBox
    Public WithEvents lblEquipoVehiculo As System.Windows.Forms.Label
    Public WithEvents txtEquipoVehiculo As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtCodigoTrabajo As System.Windows.Forms.TextBox
    Public WithEvents btnTrabajo2 As System.Windows.Forms.Button
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents flpTiendaDePuntos As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents lblUserTiendaPuntos As System.Windows.Forms.Label
    Private WithEvents lblScoreTiendaPuntos As System.Windows.Forms.Label
    Public WithEvents btnEstadoTiendaPuntos As System.Windows.Forms.Button
    Private WithEvents lblIconoTiendaPuntos As System.Windows.Forms.Label

#Region "Variables globales \ Propiedades"

    'Referentes a la clase Factura---------------------------------------------------------------


    ''' <summary>
    ''' Typed Object, so a stored value has to be converted back before it can be used as a specific
    ''' type. These start as Nothing.
    ''' </summary>
    Private colorFore As Object
    Private colorBack As Object
    Private colorSelFore As Object
    Private colorSelBack As Object

    ' controla funcionamiento en modo sólo pagos (sin líneas), cuando se entra a modificar una factura pagada sin líneas

    'controla cuando se ingresa a un presupuesto de existencia desde un servicio de existencia, para no refrescar la lista de puntos de venta

    ' para saber si abrió (o está abriendo) el formulario

    Private colorComboOriginal As Color
    Private frmBannerArca As Form

    ''' <summary>
    ''' Nothing until assigned, like the other List fields below. Create the list before calling
    ''' Add.
    ''' </summary>
    Private lstNombrePropiedad As List(Of String)
    ''' <summary>
    ''' Nullable, so Nothing is a third state apart from False. Check HasValue before reading Value,
    ''' or an empty value throws InvalidOperationException.
    ''' </summary>
    Private conciliadoDefecto As Boolean?

    ' Flag para validar cierre por FC4

    ' Flag para precargar el check de consumidor final

    ''' <summary>
    ''' Public, so any caller can replace or clear this reference. Code using it must allow for
    ''' Nothing.
    ''' </summary>
    Public frmMje As FrmConfirmar

    Protected frmUtilidadesPresupuesto As FrmUtilidadesPresupuesto

    'Manejo de fotos por web service
    Protected WebServiceFotosState As Boolean


    ' Control de facturación de productos sin stock

    'Top original de spcArriba en diseño (px)
    Dim topOrgspcArriba As Integer

    'Estilos para la apariencia de los controles

    'Flag para evitar aplicar el ajuste de layout más de una vez

    'Ajustes responsivos del layout.
    ' _gapDerechoPanel = distancia hasta el borde derecho.
    ' _gapInferiorPanel = distancia hasta el borde inferior.

    ' Cantidad mínima de renglones que debe tener la tabla de líneas. 
    Private Const RENGLONES_MINIMOS_GRILLA As Integer = 8

    '_reduccionArriba = topOrgspcArriba − spcArriba.Top

    ''' <summary>
    ''' Decimal is base 10, so values like 0.10 are stored exactly and sums do not pick up binary
    ''' rounding. For example, 0.1 + 0.2 gives exactly 0.3. All five totals start at 0.
    ''' </summary>
    Private TotalPedido As Decimal
    Private TotalPago As Decimal
    Private TotalIntereses As Decimal
    Private Total As Decimal
    Private TotalPromo As Decimal

#End Region

End Class
