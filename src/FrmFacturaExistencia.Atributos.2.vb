' Sets up the form that creates a sales document (budget, pre-invoice or invoice) from existing
' stock: the fields it reads from session data and parameters, and the constructors that open it.
' Every public constructor calls InitializeComponent first, sets its own flags, and then hands
' over to the shared Constructor. Constructor turns the comma-separated list of allowed document
' types into the selected type, the window title and the form Name. It then starts a new sale and
' attaches the given entity. Option Compare Text makes the string "=" comparisons in this file
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modEntities.ClsEnumerados
Imports modRecursos
Imports modStock
Imports modProduccion.clsProduccion
Imports modReportes.ReportesForm
Imports Telerik.Reporting.Processing
Imports Telerik.WinControls.Enumerations
Imports modFiscal
Imports modFunciones
Imports modPermisos
Imports modLogistica
Imports UC_FechaAmigable.UC_FechaAmigable

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Private estadoArcaActual As modFiscal.EstadoArca = 0
    Private inicializandoArca As Boolean = False, validacionInicialPendiente As Boolean = True
    Private listaPrecioDefectoId As Integer = 0, refrescarListaPrecio As Boolean = True

    ''' <summary>
    ''' Created here so the list exists before Constructor replaces it with the parsed document
    ''' types.
    ''' </summary>
    Private lstTiposComprobantesPosibles As List(Of String) = New List(Of String)

    ''' <summary>
    ''' These flags are computed once, when the form is built, from the session's characteristic
    ''' list. Because of Option Compare Text, the type comparison ignores case.
    ''' </summary>
    Private existeCarOperaCon As Boolean = Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON")
    ''' <summary>
    ''' The description must equal the text exactly once upper-cased and trimmed, so " cheque
    ''' tercero " matches but "CHEQUE TERCEROS" does not.
    ''' </summary>
    Private existeCarOperaConCheque As Boolean = Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE")
    Private existePlantillaMail = Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

    Private lstProductoLote As List(Of producto_lote) = New List(Of producto_lote)

    ''' <summary>
    ''' When the parameter is not set, the default 0 ends up as False in this Boolean field.
    ''' </summary>
    Protected fotosPorWebService As Boolean = parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")
    Private apiTiendaDePuntos As New modWebServices.api_tienda_de_puntos
    Private clsEst As New modEstilos.ClsEstilo(Nothing)
    ''' <summary>
    ''' Holds a comma-separated list of category names. The products in those categories may have
    ''' their description and price edited on the document.
    ''' </summary>
    Private strRubrosDescModif As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", ClsEnumerados.Acceso.USUARIO, "VENTA")
    Private permisoDeposito As ClsEnumerados.PermisoDeposito = ClsEnumerados.PermisoDeposito.TOTAL

    <Obsolete("Utilizar: New(strComprobantesPermitidos, mostrarImportes, conciliado, ent )")>
    Public Sub New(ent As entidad, conciliado As Boolean, Optional ByVal comprobante As String = "")

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Superusers get a warning when this constructor is used. Everyone else gets no warning.
        If ClsVariablesSesion.Instancia.Usuario.superusuario Then
            MessageBox.Show("Obsoleto. Ver: Caso C.")
        End If

        If comprobante.ToUpper = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
            ' Comparing id with Nothing compares it with 0. So any entity with a non-zero id marks
            ' the budget as coming from management.
            If Not ent Is Nothing AndAlso ent.id <> Nothing Then
                presupuestoDeGestion = True
            End If
        End If
        Constructor(comprobante, mostrarPrecios, conciliado, ent)
    End Sub

    Public Sub New(ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliadoPorDefecto As Boolean, ByVal permitirCambiarConciliado As Boolean, ByVal dejarPantallaAbierta As Boolean, ByVal precargarConsumidorFinal As Boolean)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' These options are stored before Constructor runs, so they are already set for anything
        ' Constructor calls.
        permiteCambiarConciliado = permitirCambiarConciliado
        Me.dejarPantallaAbierta = dejarPantallaAbierta
        Me.precargarConsumidorFinal = precargarConsumidorFinal
        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
        End If
        Constructor(strComprobantesPermitidos, mostrarImportes, conciliadoPorDefecto, Nothing)
    End Sub

    ''' <summary>
    ''' This constructor is the only one that can preload product lots, set budget observations or
    ''' hide the work-order buttons.
    ''' </summary>
    Public Sub New(ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliado As Boolean, ByVal ent As entidad, Optional ByVal reg_real As Boolean = True,
                   Optional lstProdLote As List(Of producto_lote) = Nothing, Optional observaciones As String = "", Optional ByVal DeshabilitarGenerarOT As Boolean = False)
        InitializeComponent()
        regReal = reg_real
        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then
            usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
            usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
            If ent IsNot Nothing AndAlso ent.id <> 0 Then
                presupuestoDeGestion = True
            End If
            ' The equipment and vehicle panels are shown before Constructor starts the new sale.
            If usaEquipo Then MostrarEquipo()
            If usaVehiculo Then MostrarVehiculo()
        End If
        Constructor(strComprobantesPermitidos, mostrarImportes, conciliado, ent)
        If strComprobantesPermitidos.ToUpper = "PRESUPUESTO" Then
            Cls.Factura.observacion = observaciones
        End If
        ' Only a non-empty list replaces the form's lot list. The invoice is loaded from that
        ' list, and EstadoFila is then set to "N", overriding whatever the load left there.
        If lstProdLote IsNot Nothing AndAlso lstProdLote.Any Then
            lstProductoLote = lstProdLote
            Cls.CargarFacturaFromProductoLote(lstProductoLote, Nothing, Nothing, False, "")
            Cls.Factura.EstadoFila = "N"c
        End If
        ' Both branches set the visibility explicitly, so the buttons never keep their designer
        ' value.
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
        ' The input is upper-cased before List.Contains runs below, because Contains is
        ' case-sensitive and ignores Option Compare. For example, "presupuesto, Factura" becomes
        ' ["PRESUPUESTO", "FACTURA"].
        Me.lstTiposComprobantesPosibles = strComprobantesPermitidos.ToUpper.Split(","c).Select(Function(x) x.Trim).ToList()
        ' An empty input still splits into one empty entry. In that case Any is true and the
        ' selected type becomes "".
        If lstTiposComprobantesPosibles.Any Then
            tipoComprobanteSeleccionado = lstTiposComprobantesPosibles.First
        End If

        Text = "Nueva Operacion de Venta"
        Name = "Frm"
        ' With one type, the full word goes into Name and the title changes. With several types,
        ' short forms are used and the generic title stays. For example, "PRESUPUESTO,FACTURA"
        ' gives "FrmPresuFacExistencia", while "FACTURA" alone gives "FrmFacturaExistencia" and
        ' "Nueva Factura".
        If lstTiposComprobantesPosibles.Contains("PRESUPUESTO") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Name = Name & "Presupuesto"
                Text = "Nuevo Presupuesto"
            Else
                Name = Name & "Presu"
            End If
        End If
        If lstTiposComprobantesPosibles.Contains("PREFACTURA") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Name = Name & "Prefactura"
                Text = "Nueva Prefactura"
            Else
                Name = Name & "Prefac"
            End If
        End If
        If lstTiposComprobantesPosibles.Contains("FACTURA") Then
            If lstTiposComprobantesPosibles.Count = 1 Then
                Name = Name & "Factura"
                Text = "Nueva Factura"
            Else
                Name = Name & "Fac"
            End If

        End If
        Name = Name & "Existencia"

        ' The price flag is set before the new sale is started.
        mostrarPrecios = mostrarImportes
        NuevaOperacionVenta(False)
        With Cls.Factura
            ' The entity is attached after NuevaOperacionVenta, and only when its id is positive.
            ' Its id is then copied to entidad_id.
            If Not ent Is Nothing AndAlso ent.id > 0 Then
                .Entidad = ent
                .entidad_id = .Entidad.id
            End If
        End With
    End Sub

End Class
