' Opens the customer invoice form from either a contract or a list of delivery notes. Each
' constructor loads its source into the shared Cls object, stores permiteCambiarConciliado and
' then calls Constructor with the voucher type, mostrarPrecios and the reconciled flag. The
' contract path then fills the invoice from the contract. Both mark the invoice row as new ("N"),
' and the contract path marks the contract as updated ("U"). Field initializers below read
' parameters and enumerated characteristics right after the base constructor call.
Option Compare Text

Imports modCuentas.ClsTesoreria
Imports modEntidad
Imports modEntities
Imports modEntities.ClsEntidad
Imports modEntities.ClsEnumerados
Imports modEstilos
Imports modFiscal
Imports modImagenes
Imports modLogistica
Imports modPermisos
Imports modStock
Imports modWebServices

Partial Public Class FrmFacturaExistencia

    Inherits Form

    Private contadorConsultaArca As Int32 = 0

    Private listaPrecioDefectoId As Int32 = 0
    ''' <summary>
    ''' A comma-separated list of property names giving the unit quantity per package.
    ''' </summary>
    Private vNombrePropiedad As String = modEntities.parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")

    Private existeCarOperaCon As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON")
    ''' <summary>
    ''' Descriptions are compared after trimming and upper-casing.
    ''' </summary>
    Private existeCarOperaConCheque As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper().Trim() = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper().Trim() = "CTA CTE")

    Private existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

    ''' <summary>
    ''' Default 0 gives False.
    ''' </summary>
    Protected fotosPorWebService As Boolean = parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")

#Region "Propiedades Layout"
#End Region

    ''' <summary>
    ''' Comma-separated list of categories; the empty default lists none.
    ''' </summary>
    Private strRubrosDescModif As String = modEntities.parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", Acceso.E, "VENTA")

    Private permisoDeposito As ClsEnumerados.PermisoDeposito = ClsEnumerados.PermisoDeposito.Ver_Todos

#Region "CONSTRUCTORES"
    Sub New(contrato As contrato, conciliado As Boolean, tipoComprobante As String, permitirCambiarConciliado As Boolean, Optional incluirGarantia As Boolean = False, Optional incluirCuota As Boolean = True, Optional cantCuotasAgregar As Integer = 0)
        MyBase.New()

        InitializeComponent()

        ' Contract and client are assigned before Constructor and CargarFacturaFromContrato run.
        Cls.Contrato = contrato
        Cls.Cliente = contrato.Cliente

        permiteCambiarConciliado = permitirCambiarConciliado

        Constructor(tipoComprobante, mostrarPrecios, conciliado, Nothing)
        Try
            Cls.CargarFacturaFromContrato(conciliado, incluirGarantia, incluirCuota, cantCuotasAgregar)
        Catch ex As Exception
            ' Only the message is carried into the new exception.
            Throw New Exception(ex.Message)
        End Try

        ' Row states are set after loading, so they hold whatever the load assigned.
        Cls.Contrato.EstadoFila = "U"c
        Cls.Factura.EstadoFila = "N"c
    End Sub
    Sub New(ListaRemito As List(Of remito), conciliado As Boolean, tipoComprobante As String, permitirCambiarConciliado As Boolean)
        MyBase.New()

        InitializeComponent()

        Cls.lstRemito = ListaRemito

        For Each remito As remito In ListaRemito
            ' Lines are fetched per delivery note and appended in list order.
            Dim lr = remito_linea.FillListByRemito(remito.id, ClsVariablesSesion.Instancia.getConn)
            Cls.lstRemitoLinea.AddRange(lr)
        Next

        For Each rl As remito_linea In Cls.lstRemitoLinea
            ' The partial pending quantity starts equal to the quantity still pending invoicing.
            rl.vCantidadPendienteParcialFL = rl.v_CantidadPendienteFacturaLinea
        Next

        permiteCambiarConciliado = permitirCambiarConciliado

        Constructor(tipoComprobante, mostrarPrecios, conciliado, Nothing)
        Try
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Cls.Factura.EstadoFila = "N"c
    End Sub

#End Region


End Class
