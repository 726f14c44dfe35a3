' Holds the state and constructors of a sales document entry form for presupuestos, prefacturas
' and facturas. Field initializers run before each constructor body, so every parametro.GetValor
' and configuration read below happens once per form instance. Each public constructor calls
' InitializeComponent, sets flags that depend on whether PRESUPUESTO was requested, then calls
' Constructor. Constructor parses the allowed document types, builds the form's Name and caption,
' stores the price flag, starts a new operation through NuevaOperacionVenta and attaches the
' entity to Cls.Factura. Option Compare Text makes = and <> on strings in this file
' case-insensitive.
Option Compare Text

#Region "Imports"

Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Imports modEntidad
Imports modFunciones
Imports modReportes
Imports modEntities
Imports modEcom
Imports modEstilos
Imports modImagenes
Imports modLogistica
Imports modPermisos
Imports modStock
Imports modRecursos
Imports modTarjeta
Imports modTesoreria
Imports modFiscal
Imports modComunicacion
Imports modCuentas
Imports modWebServices
Imports UC_FechaAmigable
Imports Telerik.WinControls.UI
Imports modServicios
#End Region

Partial Public Class FrmFacturaExistencia
    Inherits Form

#Region "Atributos"

    ''' <summary>
    ''' Document being edited: Constructor attaches the entity to Cls.Factura, and the third
    ''' constructor loads lots and observations into it afterwards.
    ''' </summary>
    Protected Cls As New ClsFacturaVta

    Private ClsPE As New ClsProductoExistencia

    Private bgsPagos As New BindingSource

    Private soloPagos As Boolean = False
    Private recalcularPagosCredito As Boolean = True

    Private refrescarPV As Boolean = False
    Private abrioForm As Boolean = False
    Private estadoArcaActual As EstadoArca = 0
    Private contadorConsultaArca As Integer = 0

    Private inicializandoArca As Boolean = False
    Private validacionInicialPendiente As Boolean = True
    Private suspenderValidacionArca As Boolean = False
    Private cambiandoConciliado As Boolean = False
    Private listaPrecioDefectoId As Integer = 0
    Private refrescarListaPrecio As Boolean = True
    Private listaPrecioIdAnterior As Integer = 0

    Protected cerrarPantalla As Boolean = False
    Protected esFormularioHeredado As Boolean = False
    Private mostrarPrecios As Boolean = True
    ''' <summary>
    ''' Comma-separated property names read from parameter PROPIEDAD BULTO, with a default of two
    ''' names when the parameter is not set.
    ''' </summary>
    Private vNombrePropiedad As String = parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")

    Private tipoComprobanteSeleccionado As String = ""
    ''' <summary>
    ''' Filled by Constructor with upper-cased, trimmed names, and its first entry becomes
    ''' tipoComprobanteSeleccionado.
    ''' </summary>
    Private lstTiposComprobantesPosibles As New List(Of String)

    ''' <summary>
    ''' Because of Option Compare Text, tipo matches regardless of case; the next two checks also
    ''' upper-case and trim descripcion, so " cheque tercero " still matches CHEQUE TERCERO.
    ''' </summary>
    Private existeCarOperaCon As Boolean =
        ClsEnumerados.Instancia.lstCaracteristica.Exists(
            Function(x As caracteristica)
                Return x.tipo = "CLIENTE.OPERA CON"
            End Function)
    Private existeCarOperaConCheque As Boolean =
        ClsEnumerados.Instancia.lstCaracteristica.Exists(
            Function(x As caracteristica)
                Return x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO"
            End Function)
    Private existeCarOperaConCtaCte As Boolean =
        ClsEnumerados.Instancia.lstCaracteristica.Exists(
            Function(x As caracteristica)
                Return x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE"
            End Function)

    Private ModificarDuplicar As Boolean = False

    Private modificandoLinea As Boolean = False
    Private permiteCambiarConciliado As Boolean = False
    Private dejarPantallaAbierta As Boolean = False
    Private precargarConsumidorFinal As Boolean = False
    ''' <summary>
    ''' True when any active salutation template has a category whose vTipoAdic equals FACTURA
    ''' CLIENTE, compared without regard to case.
    ''' </summary>
    Private existePlantillaMail =
        ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(
            Function(x As salutacion)
                Return x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE"
            End Function)

    Protected lstFrmUPresupuesto As New List(Of FrmUtilidadesPresupuesto)

    ''' <summary>
    ''' Defaults to True and is only overwritten by the reg_real argument of the third constructor.
    ''' </summary>
    Private regReal As Boolean = True

    Private sumarAltoSpcLineas As Boolean = True
    Private restarAltoSpcLineas As Boolean = True
    Private FormatoVtoFactura As String =
        cfg_Configuracion.Param_FORMATO_FECHA_VTO_FACTURA

    Private lstProductoLote As New List(Of producto_lote)

    Private esPreNC As Boolean = False

    Private usaEquipo As Boolean = False
    Private usaVehiculo As Boolean = False
    Protected Friend presupuestoDeGestion As Boolean = False
    Protected cargarEstadoEquipo As Boolean = False
    Private clsPres As New ClsPresupuesto

#End Region

    Protected Friend WithEvents frmImg As New FrmImagenes(True, False, "IMAGEN", True, True, True, True, False, True)
    ''' <summary>
    ''' The parameter defaults to 0, which CBool turns into False, so photos come from the database
    ''' unless the parameter is set to a non-zero value.
    ''' </summary>
    Protected fotosPorWebService As Boolean = CBool(parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")) 'Por ser tema delicado.
    Private reservarStock As Boolean = True
    Private imprimirComprobante As Boolean = True
    Private apiTiendaDePuntos As New api_tienda_de_puntos
    Private _layoutMaximizadoCorregido As Boolean = False
    Private _gapDerechoPanel As Integer = 0
    Private _gapInferiorPanel As Integer = 18
    Private _reduccionArriba As Integer = 0
    Private _ajustandoAltoGrilla As Boolean = False
    Private lstPVprobados As New List(Of pto_vta)
    ''' <summary>
    ''' Comma-separated rubros registered as a private VENTA parameter, with an empty default.
    ''' </summary>
    Private strRubrosDescModif As String =
        parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", ClsEnumerados.Acceso.Privado, "VENTA")
    Private permisoDeposito As ClsEnumerados.PermisoDeposito = ClsEnumerados.PermisoDeposito.Ninguno
    Private intentaGuardar As Boolean = False
    Private ajustandoFuenteDif As Boolean = False
    Private ajustandoFuentePromo As Boolean = False
    Private ajustandoFuenteFin As Boolean = False
    Private ajustandoFuenteFact As Boolean = False

#Region "Factory Methods"

    ''' <summary>
    ''' Passes the mostrarPrecios field, which still holds its initial True, so this path always
    ''' shows prices. With the default empty comprobante, Split yields one empty entry, the selected
    ''' type becomes empty and the form ends up named FrmExistencia with the caption Nueva Operacion
    ''' de Venta.
    ''' </summary>
    <Obsolete("Utilizar: New(strComprobantesPermitidos, mostrarImportes, conciliado, ent )")>
    Sub New(ByVal ent As entidad, ByVal conciliado As Boolean,
            Optional ByVal comprobante As String = "")

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        If ClsVariablesSesion.Instancia.Usuario.superusuario Then
            MessageBox.Show("Obsoleto. Ver: Caso C.")
        End If

        ' The match is exact after upper-casing, so a list such as Presupuesto,Factura does not
        ' enable equipment or vehicle here.
        If comprobante.ToUpper() = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
            If ent IsNot Nothing AndAlso ent.id <> 0 Then presupuestoDeGestion = True
        End If

        Constructor(comprobante, mostrarPrecios, conciliado, ent)
    End Sub

    ''' <summary>
    ''' Never attaches an entity because it passes Nothing, and unlike the other constructors it
    ''' never sets presupuestoDeGestion.
    ''' </summary>
    Sub New(ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliadoPorDefecto As Boolean,
            ByVal permitirCambiarConciliado As Boolean, ByVal dejarPantallaAbierta As Boolean, ByVal precargarConsumidorFinal As Boolean)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Me is required because the parameter names dejarPantallaAbierta and
        ' precargarConsumidorFinal shadow the fields; all three are set before NuevaOperacionVenta
        ' runs.
        Me.permiteCambiarConciliado = permitirCambiarConciliado
        Me.dejarPantallaAbierta = dejarPantallaAbierta
        Me.precargarConsumidorFinal = precargarConsumidorFinal
        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
        End If
        Constructor(strComprobantesPermitidos, mostrarImportes, conciliadoPorDefecto, Nothing)
    End Sub

    Sub New(ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliado As Boolean,
            ByVal ent As entidad, Optional ByVal reg_real As Boolean = True,
            Optional ByVal lstProdLote As List(Of producto_lote) = Nothing, Optional ByVal observaciones As String = "",
            Optional ByVal DeshabilitarGenerarOT As Boolean = False)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Stored before Constructor, so it is already in place when NuevaOperacionVenta is called.
        regReal = reg_real

        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO

            ' A gestión presupuesto needs an entity with a non-zero id; a missing entity or id 0
            ' leaves the flag False.
            If ent IsNot Nothing AndAlso ent.id <> 0 Then presupuestoDeGestion = True
            ' MostrarEquipo and MostrarVehiculo run before Constructor, which means before the new
            ' operation is started.
            If usaEquipo Then MostrarEquipo()
            If usaVehiculo Then MostrarVehiculo()
        End If

        Constructor(strComprobantesPermitidos, mostrarImportes, conciliado, ent)
        ' Written after Constructor has run NuevaOperacionVenta, and only when PRESUPUESTO is the
        ' sole requested type.
        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then Cls.Factura.observacion = observaciones

        ' Lots load only from a non-empty list, using the type Constructor selected; the row state
        ' is then set to N.
        If lstProdLote IsNot Nothing AndAlso lstProdLote.Any Then
            lstProductoLote = lstProdLote
            Cls.CargarFacturaFromProductoLote(lstProductoLote, Nothing, Nothing, False, tipoComprobanteSeleccionado)
            Cls.Factura.EstadoFila = "N"c
        End If

        ' Both order buttons are set explicitly either way, so the visibility never depends on the
        ' designer default.
        If DeshabilitarGenerarOT Then
            btnGenerarOrden.Visible = False
            btnGenerarOrdenAgil.Visible = False
        Else
            btnGenerarOrden.Visible = True
            btnGenerarOrdenAgil.Visible = True
        End If

    End Sub

    Private Sub Constructor(ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliado As Boolean, ByVal ent As entidad)
        Me.conciliadoDefecto = conciliado
        ' Example: "Presupuesto, factura" becomes [PRESUPUESTO, FACTURA] and PRESUPUESTO is
        ' selected. A null string would fail at ToUpper.
        lstTiposComprobantesPosibles = strComprobantesPermitidos.ToUpper.Split(","c).Select(Function(x) x.Trim()).ToList()
        ' Split on a non-null string always returns at least one element, so this branch always
        ' runs, even for an empty string.
        If lstTiposComprobantesPosibles.Any Then tipoComprobanteSeleccionado = lstTiposComprobantesPosibles.First

        Me.Text = "Nueva Operacion de Venta"
        Me.Name = "Frm"
        ' Example: with [PRESUPUESTO, FACTURA] the name grows Frm, FrmPresu, FrmPresuFac and
        ' finally FrmPresuFacExistencia, and the caption stays generic. With only FACTURA it
        ' becomes FrmFacturaExistencia with the caption Nueva Factura.
        If lstTiposComprobantesPosibles.Contains("PRESUPUESTO") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Me.Name += "Presupuesto"
                Me.Text = "Nuevo Presupuesto"
            Else
                Me.Name += "Presu"
            End If
        End If
        If lstTiposComprobantesPosibles.Contains("PREFACTURA") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Me.Name += "Prefactura"
                Me.Text = "Nueva Prefactura"
            Else
                Me.Name += "Prefac"
            End If
        End If
        If lstTiposComprobantesPosibles.Contains("FACTURA") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Me.Name += "Factura"
                Me.Text = "Nueva Factura"
            Else
                Me.Name += "Fac"
            End If
        End If
        Me.Name += "Existencia"

        ' Stored before NuevaOperacionVenta so the new operation starts with the requested price
        ' visibility.
        Me.mostrarPrecios = mostrarImportes
        NuevaOperacionVenta(False)

        With Cls.Factura
            ' Only an entity with a positive id is attached; otherwise the entity left by
            ' NuevaOperacionVenta is kept.
            If ent IsNot Nothing AndAlso ent.id > 0 Then
                .Entidad = ent
                .entidad_id = .Entidad.id
            End If
        End With
    End Sub

#End Region

End Class
