Option Compare Text
Imports modEntities
Imports modFiscal
Imports modLogistica
Imports modImagenes
Imports modWebServices
Imports modEstilos
Partial Public Class FrmFacturaExistencia
Inherits Form

    Private ClsPE As New modStock.ClsProductoExistencia

    Private estadoArcaActual As modFiscal.EstadoArca = modFiscal.EstadoArca.BORRADOR

    ''' <summary>
    ''' En algunos casos necesito saber si estoy consultando por primera vez
    ''' </summary>
    ''' <remarks></remarks>
    Private contadorConsultaArca As Int32 = 0

    Private listaPrecioDefectoId As Int32 = 0

    ''' <summary>
    ''' These flags are computed once per form instance. With Option Compare Text, the "=" on tipo
    ''' ignores case. The descriptions are also upper-cased and trimmed before comparing.
    ''' </summary>
    Private existeCarOperaCon As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON")
    Private existeCarOperaConCheque As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = modEntities.ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE")

    ''' <summary>
    ''' Existe plantilla de mail para facturas de cliente
    ''' </summary>
    ''' <remarks></remarks>
    Private existePlantillaMail = modEntities.ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

    Private clsPres As New modLogistica.ClsPresupuesto

    Protected fotosPorWebService As Boolean = parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")

    'Tarjetas de Puntos
    Private apiTiendaDePuntos As New modWebServices.api_tienda_de_puntos

    ' === control del layout maximizado (pantallas 4K) ===
    ' ==================================================================

    ''' <summary>
    ''' The value is a comma-separated list of rubros, read as read-only in the VENTA group.
    ''' </summary>
    Private strRubrosDescModif As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", modEntities.ClsEnumerados.Acceso.SOLO_LECTURA, "VENTA")

    Protected permisoDeposito As modEntities.ClsEnumerados.PermisoDeposito = modEntities.ClsEnumerados.PermisoDeposito.POR_PRODUCTO

    Public Sub New(ByVal factura As factura)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        ' soloPagos and Cls.Factura are set before Constructor runs, so anything Constructor reads
        ' already sees payments-only mode and the invoice being reopened.
        soloPagos = True
        Cls.Factura = factura

        ' Here the second argument is always True, and the conciliado value comes from the stored
        ' invoice, not from the caller.
        Constructor("FACTURA", True, factura.conciliado, Nothing)
        Me.Text = "Modificar Pagos de " & factura.v_PrefijoTipoNro
        ' The invoice data, product and line groups are disabled so that only the payments can be
        ' edited.
        Me.gbxDatosFactura.Enabled = False
        Me.gbxProdPed.Enabled = False
        Me.gbxLineas.Enabled = False
        Me.chkOrdenEntrega.Enabled = False
        ' The accept button's Click is moved from the normal save handler to
        ' btnGuardarSoloPagos_Click, so accepting in this mode runs only the payments save.
        RemoveHandler btnAceptar.Click, AddressOf btnAceptar_ButtonClick
        AddHandler btnAceptar.Click, AddressOf btnGuardarSoloPagos_Click
    End Sub

    Public Sub New(ByVal contrato As contrato, ByVal conciliado As Boolean, ByVal tipoComprobante As String, ByVal permitirCambiarConciliado As Boolean, Optional ByVal incluirGarantia As Boolean = False, Optional ByVal incluirCuota As Boolean = True, Optional ByVal cantCuotasAgregar As Int32 = 0)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        ' The client is taken from the contract and set before Constructor runs, so form setup
        ' works against that client.
        Cls.Contrato = contrato
        Cls.Cliente = contrato.Cliente
        Me.permiteCambiarConciliado = permitirCambiarConciliado

        Constructor(tipoComprobante, mostrarPrecios, conciliado, Nothing)
        Try
            Cls.CargarFacturaFromContrato(conciliado, incluirGarantia, incluirCuota, cantCuotasAgregar)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Row states are assigned after CargarFacturaFromContrato, so they replace whatever states
        ' the load left on the contract and the invoice.
        Cls.Contrato.EstadoFila = "U"
        Cls.Factura.EstadoFila = "N"
    End Sub

    Public Sub New(ByVal ListaRemito As List(Of remito), ByVal conciliado As Boolean, ByVal tipoComprobante As String, ByVal permitirCambiarConciliado As Boolean)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        Cls.lstRemito = ListaRemito
        ' Lines are read with one query per delivery note and appended in list order. An empty
        ' list leaves lstRemitoLinea as it was.
        For Each remi In ListaRemito
            Dim lstNewLine As List(Of remito_linea) = remito_linea.FillListByRemito(remi.id, ClsVariablesSesion.Instancia.getConn)
            Cls.lstRemitoLinea.AddRange(lstNewLine)
        Next
        'Actualizo la cantidad pendiente de facturar 
        For Each remiLinPe In Cls.lstRemitoLinea
            remiLinPe.vCantidadPendienteParcialFL = remiLinPe.v_CantidadPendienteFacturaLinea
        Next
        Me.permiteCambiarConciliado = permitirCambiarConciliado
        Constructor(tipoComprobante, mostrarPrecios, conciliado, Nothing)
        ' The invoice row state is set after Constructor, so it replaces any state set during
        ' setup.
        Cls.Factura.EstadoFila = "N"
    End Sub

End Class
