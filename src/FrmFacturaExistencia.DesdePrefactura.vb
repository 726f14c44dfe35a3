' Three constructors of the invoice form that load data from a prefactura or a presupuesto into
' the shared Cls object and mark each row's save state. Editing a prefactura marks both the
' prefactura and the invoice "U". Building an invoice from a prefactura keeps the prefactura at
' "U", marks the invoice "N" and hands it back through FacturaOrig. A presupuesto is either edited
' in place or duplicated, which reprices its lines and zeroes every id.
Option Compare Text

Imports modEcom
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.Utilidades
Imports modEstilos
Imports modFiscal
Imports modImagenes
Imports modLogistica
Imports modReportes
Imports modServicios
Imports modStock
Imports modTesoreria
Imports modWebServices
Imports system.data.common

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Private estadoArcaActual As EstadoArca = EstadoArca.siempre_vacio

    ''' <summary>
    ''' Computed once per form instance; under Option Compare Text these "=" comparisons already
    ''' ignore case.
    ''' </summary>
    Private existeCarOperaCon As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x As caracteristica) x.tipo = "CLIENTE.OPERA CON")
    Private existeCarOperaConCheque As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x As caracteristica) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x As caracteristica) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE")
    Private existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x As salutacion) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

    Protected Friend WithEvents frmImg As New FrmImagenes(True, False, "IMAGEN", True, True, True, True, False, True)
    ''' <summary>
    ''' Read from the parameter table with a default of 0 when no value exists.
    ''' </summary>
    Protected fotosPorWebService As Boolean = parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")
    Dim clsEst As New ClsEstilo(Nothing)
    ''' <summary>
    ''' Comma-separated rubros whose products may have their description and price edited; the
    ''' default is an empty string.
    ''' </summary>
    Private strRubrosDescModif As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", Acceso.Gasto, "VENTA")
    Dim permisoDeposito As PermisoDeposito = PermisoDeposito.sin_permiso 'Permiso para cambio de depositos de linea

    Public Sub New(prefactura As prefactura, conciliado As Boolean)

        InitializeComponent()
        Dim T As String = "PREFACTURA"
        Constructor(T, mostrarPrecios)
        ' Inicializar y Cargar los DATOS DE LA PREFACTURA
        Me.Text = "Modificar Prefactura Nro " & prefactura.nro_prefactura
        Cls.Prefactura = prefactura
        ' The third argument is True here and False in the other prefactura constructor.
        Cls.CargarFacturaFromPrefactura(conciliado, , True, tipoComprobanteSeleccionado)
        ' "U" on both objects marks them to be updated, not inserted, when saved.
        Cls.Prefactura.EstadoFila = "U"
        Cls.Factura.EstadoFila = "U"
        ModificarDuplicar = True

    End Sub
    Public Sub New(prefactura As prefactura, conciliado As Boolean, tipoComprobante As String, Optional otraEntidad As entidad = Nothing, Optional imprimirComprobante As Boolean = True, Optional ByRef FacturaOrig As factura = Nothing)

        InitializeComponent()
        ' Inicializar y Cargar los DATOS DE LA PREFACTURA
        Me.imprimirComprobante = imprimirComprobante
        ' Assigned before Constructor runs, unlike the first overload, so Constructor can already
        ' see the prefactura.
        Cls.Prefactura = prefactura
        Constructor(tipoComprobante, mostrarPrecios, conciliado, otraEntidad)
        Cls.CargarFacturaFromPrefactura(conciliado, otraEntidad, False, tipoComprobanteSeleccionado)
        Cls.Prefactura.EstadoFila = "U"
        ' The prefactura is updated while the invoice built from it is saved as a new row.
        Cls.Factura.EstadoFila = "N"
        If FacturaOrig Is Nothing Then FacturaOrig = New factura
        ' The caller's ByRef variable ends up pointing at Cls.Factura, so the New factura made on
        ' the line above is replaced at once.
        FacturaOrig = Cls.Factura

    End Sub
    Public Sub New(presupuesto As presupuesto, Optional duplicar As Boolean = False, Optional mostrarPrecios As Boolean = True, Optional DeshabilitarGenerarOT As Boolean = False)

        InitializeComponent()
        Dim tipo As String = "PRESUPUESTO"
        Me.mostrarPrecios = mostrarPrecios
        Constructor(tipo, Me.mostrarPrecios)
        usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
        usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
        presupuestoDeGestion = True
        Cls.Presupuesto = presupuesto
        ' Cls and clsPres both reference the same presupuesto object.
        clsPres.Presupuesto = presupuesto
        clsPres.Presupuesto.setAdicional("foto_id", "")
        Cls.CargarPresupuesto()
        If usaEquipo Then MostrarEquipo()
        If usaVehiculo Then MostrarVehiculo()
        Me.Text = "Modificar Presupuesto Nro " & presupuesto.nro_presupuesto
        If duplicar Then
            If String.IsNullOrWhiteSpace(presupuesto.nro_presupuesto) Then
                Me.Text = "Nuevo Presupuesto"
            Else
                Me.Text = "Duplicar Presupuesto Nro " & presupuesto.nro_presupuesto
            End If
            Dim facturaDuplicada = Cls.Factura
            facturaDuplicada.EstadoFila = "N"
            For Each Linea In facturaDuplicada.lst_FacturaLinea
                ' A nonzero id counts as True, so work prices take precedence over product prices.
                If Linea.trabajo_precio_id Then
                    Linea.precio = Linea.TrabajoPrecio.precio
                ElseIf Linea.producto_id Then
                    ' The price is recalculated from the line's price-list id stored as an
                    ' additional value, then rounded.
                    Dim precio = Linea.Producto.ObtenerPrecioVta(Linea.Producto.lstProductoCalculo, False, 0, Convert.ToInt32(Linea.vAdicListaPrecioId))
                    Linea.precio = ObtenerPrecioRedondo(precio)
                End If
                ' Line, invoice, presupuesto and presupuesto-line ids all go to 0 so the duplicate
                ' is saved as new rows.
                Linea.id = 0
            Next
            facturaDuplicada.id = 0
            Cls.Presupuesto.id = 0
            For Each n In Cls.Presupuesto.lstPresupuestoLinea
                n.id = 0
            Next
            ' Clears only the local reference; the edited Cls.Factura keeps the changes.
            facturaDuplicada = Nothing
        Else
            Cls.Presupuesto.EstadoFila = "U"
            Cls.Factura.EstadoFila = "U"
        End If
        ModificarDuplicar = True
        ' Both order-generation buttons are hidden only when the caller passes
        ' DeshabilitarGenerarOT as True.
        If Not DeshabilitarGenerarOT Then
            btnGenerarOrden.Visible = True
            btnGenerarOrdenAgil.Visible = True
        Else
            btnGenerarOrden.Visible = False
            btnGenerarOrdenAgil.Visible = False
        End If

    End Sub

End Class
