' Builds a new invoice or pre-invoice form from one quote, a list of procedure quotes, or a list
' of vehicle orders. Each constructor runs InitializeComponent, then the shared Constructor, then
' hands the source data to Cls and calls the matching load method. Option Compare Text makes
' string equality case-insensitive, which also applies inside the lambdas below.
Option Compare Text

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    'Declaro un obj de mi clase ClsFacturaVta
    Private ClsPE As New modStock.ClsProductoExistencia

    ''' <summary>
    ''' Holds a comma-separated list of property names, defaulting to two names when the parameter
    ''' is unset.
    ''' </summary>
    Private vNombrePropiedad As String = modEntities.parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")

    ''' <summary>
    ''' These flags are evaluated once, when each form instance is created, so characteristics added
    ''' later are not seen until a new form opens.
    ''' </summary>
    Private existeCarOperaCon As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON")
    ''' <summary>
    ''' Trim matters here because the description is compared after removing surrounding spaces.
    ''' </summary>
    Private existeCarOperaConCheque As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE")

    Private existePlantillaMail = modEntities.ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

    Private FormatoVtoFactura As String = modEntities.cfg_Configuracion.Param_FORMATO_FECHA_VTO_FACTURA

    Protected lstProductoLote As New List(Of modEntities.producto_lote)

    Private clsPres As New modLogistica.ClsPresupuesto
    Protected fotosPorWebService As Boolean = modEntities.parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")

    'Sangucheria

    Private apiTiendaDePuntos As New modWebServices.api_tienda_de_puntos


    Private clsEst As New modEstilos.ClsEstilo(Nothing)


    Private lstPVprobados As New List(Of modEntities.pto_vta)
    ''' <summary>
    ''' The default is an empty list, meaning no product families are marked as editable.
    ''' </summary>
    Private strRubrosDescModif As String = modEntities.parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", modEntities.ClsEnumerados.Acceso.ADMINISTRADOR, "VENTA")
    ''' <summary>
    ''' The deposit permission starts as Editable.
    ''' </summary>
    Private permisoDeposito As modEntities.ClsEnumerados.PermisoDeposito = modEntities.ClsEnumerados.PermisoDeposito.Editable


    Public Sub New(presupuesto As modEntities.presupuesto, conciliado As Boolean, tipoComprobante As String, Optional otraEntidad As modEntities.entidad = Nothing)
        InitializeComponent()
        ' The extra parentheses pass tipoComprobante by value, so Constructor cannot change the
        ' caller's variable even if its parameter is ByRef.
        Constructor((tipoComprobante), mostrarPrecios, conciliado, otraEntidad)
        Me.Text = "Nueva Factura de Presupuesto Nro " & presupuesto.nro_presupuesto
        ' Because of Option Compare Text, "prefactura" in any letter case also selects this title.
        If tipoComprobante = "PREFACTURA" Then Me.Text = "Nueva Prefactura de Presupuesto Nro " & presupuesto.nro_presupuesto
        ' The quote is assigned before the load call, so that call has it available.
        Cls.Presupuesto = presupuesto
        Cls.CargarPreFacturaFromPresupuesto(conciliado, tipoComprobanteSeleccionado)
    End Sub

    Public Sub New(PresupuestoTramiteCliente As modEntities.presupuesto, tipoComprobante As String)
        InitializeComponent()
        ' Quotes from client procedures are always loaded with conciliado set to True and no other
        ' entity.
        Constructor((tipoComprobante), mostrarPrecios, True, Nothing)
        Me.Text = "Nueva Factura de Presupuesto Nro " & PresupuestoTramiteCliente.nro_presupuesto
        Cls.Presupuesto = PresupuestoTramiteCliente
        Cls.PresupuestoDeTramiteClienteAFactura()
    End Sub

    Public Sub New(lstPresupuestoTramites As List(Of modEntities.presupuesto), tipoComprobante As String)
        InitializeComponent()
        Constructor((tipoComprobante), mostrarPrecios, True, Nothing)
        Me.Text = "Nueva Factura de Presupuestos"
        ' This constructor uses the same load call as the single-quote version but fills
        ' lstPresupuesto instead of Presupuesto.
        Cls.lstPresupuesto = lstPresupuestoTramites
        Cls.PresupuestoDeTramiteClienteAFactura()
    End Sub

    Public Sub New(lstOrden As List(Of modEntities.orden), strComprobantesPermitidos As String, mostrarImportes As Boolean, conciliado As Boolean, otraEntidad As modEntities.entidad, registrarSenia As Boolean)
        InitializeComponent()
        ' Unlike the quote constructors, the orders are assigned before Constructor runs.
        Cls.lstOrden = lstOrden
        Constructor((strComprobantesPermitidos), mostrarImportes, conciliado, otraEntidad)
        Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, registrarSenia)
    End Sub
End Class
