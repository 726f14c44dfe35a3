Option Compare Text

Imports modComunicacion
Imports modEntities
Imports modEstilos
Imports modFiscal
Imports modFunciones
Imports modImagenes
Imports modLogistica
Imports modProduccion
Imports modReportes
Imports modStock
Imports modTesoreria
Imports modWebServices
Imports System.ComponentModel
Imports Telerik.Reporting
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

#Region "ATRIBUTOS"

    ' ARCA

    ' VALIDACIONES INICIALES

    ' LISTA PRECIO

    ' GENERALES

    ' PRODUCTOS / PRECIOS

    ' TIPOS DE COMPROBANTES Y FORMULARIOS

    ' CARACTERISTICAS PARA SABER SI LAS OPERACIONES DEL CLIENTE SON EN CHEQUE / CTA CTE
    Protected clsEst As New ClsEstilo()

    ' EVENTOS
#End Region

#Region "CONTROLES"

#End Region

#Region "CONSTRUCTORES"

    ''' <summary>
    ''' Cuando modifca un prefactura
    ''' </summary>
    ''' <param name="prefactura"></param>
    ''' <param name="conciliado"></param>
    ''' <remarks></remarks>
    Public Sub New(prefactura As prefactura, conciliado As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        Constructor("PREFACTURA", mostrarPrecios, True, Nothing)

        Text = "Modificar Prefactura Nro " & prefactura.nro_prefactura

        Cls.Prefactura = prefactura
        Cls.CargarFacturaFromPrefactura(conciliado, Nothing, True, tipoComprobanteSeleccionado)

        ' ESTADO FILA DE PREFACTURA Y LA FACTURA
        Cls.Prefactura.EstadoFila = "U"
        ' When modifying, both the prefactura and its invoice are marked as updates rather than
        ' inserts.
        Cls.Factura.EstadoFila = "U"
        ' HACERLO DESPUES DE CARGAR LA PREFACTURA ( 
        ModificarDuplicar = True

    End Sub

    ''' <summary>
    ''' Cuando convierte una prefactura en factura 
    ''' </summary>
    ''' <param name="prefactura"></param>
    ''' <param name="tipoComprobante"></param>
    ''' <remarks></remarks>
    Public Sub New(prefactura As prefactura, conciliado As Boolean, tipoComprobante As String, Optional ByVal otraEntidad As entidad = Nothing, Optional ByVal imprimirComprobante As Boolean = True, Optional ByRef FacturaOrig As factura = Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        ' The parameter shadows the field of the same name; without Me the assignment would not
        ' reach the field.
        Me.imprimirComprobante = imprimirComprobante

        ' Add any initialization after the InitializeComponent() call.
        Cls.Prefactura = prefactura
        ' Here the prefactura is assigned before Constructor runs, while the modify overload
        ' assigns it afterwards.
        Constructor(tipoComprobante, mostrarPrecios, conciliado, otraEntidad)

        Cls.CargarFacturaFromPrefactura(conciliado, otraEntidad, False, tipoComprobanteSeleccionado)

        ' ESTADO FILA DE PREFACTURA Y LA FACTURA
        Cls.Prefactura.EstadoFila = "U"
        ' The prefactura is updated, but the invoice built from it is a new row.
        Cls.Factura.EstadoFila = "N"

        If FacturaOrig Is Nothing Then
            FacturaOrig = New factura
        End If

        ' This hands the loaded invoice back to the caller through the ByRef parameter and
        ' replaces any object created above.
        FacturaOrig = Cls.Factura

    End Sub

    ''' <summary>
    ''' Cuando modifica o duplica un presupeusto
    ''' </summary>
    ''' <param name="presupuesto"></param>
    ''' <remarks></remarks>
    Public Sub New(presupuesto As presupuesto, Optional duplicar As Boolean = False, Optional ByVal mostrarPrecios As Boolean = True, Optional ByVal DeshabilitarGenerarOT As Boolean = False)
        InitializeComponent()
        ' The parameter shadows the field, so Me is needed both to store the value and to pass the
        ' stored value to Constructor.
        Me.mostrarPrecios = mostrarPrecios
        Constructor("PRESUPUESTO", Me.mostrarPrecios, True, Nothing)
        ' These flags are set after Constructor has run, so Constructor still sees them as False.
        usaEquipo = cfg_Configuracion.Param_USA_EQUIPO
        usaVehiculo = cfg_Configuracion.Param_USA_VEHICULO
        presupuestoDeGestion = True
        Cls.Presupuesto = presupuesto
        clsPres.Presupuesto = presupuesto
        clsPres.Presupuesto.setAdicional("foto_id", "")

        Cls.CargarPresupuesto()
        If usaEquipo Then
            MostrarEquipo()
        End If
        If usaVehiculo Then
            MostrarVehiculo()
        End If
        Me.Text = "Modificar Presupuesto Nro " & presupuesto.nro_presupuesto

        If duplicar Then

            ' NO SACA LOS NUMEROS PERO NO GUARDA ALGUNOS DATOS
            ' CUANDO SE USA EL NRO ENTONCES SE DUPLICA
            If String.IsNullOrWhiteSpace(presupuesto.nro_presupuesto) Then
                Me.Text = "Nuevo Presupuesto"
            Else
                Me.Text = "Duplicar Presupuesto Nro " & presupuesto.nro_presupuesto
            End If

            With Cls.Factura

                .EstadoFila = "N"

                For Each linea In .lst_FacturaLinea
                    ' ACTUALIZACION DE PRECIO POR PRECIO ACTUAL DE PRODUCTO
                    If linea.trabajo_precio_id Then
                        linea.precio = linea.TrabajoPrecio.precio
                    ElseIf linea.producto_id Then
                        ' The line's own price list id is used. A Nothing value converts to 0.
                        linea.precio = ObtenerPrecioRedondo(linea.Producto.ObtenerPrecioVta(linea.Producto.lstProductoCalculo, False, 0, Convert.ToInt32(linea.vAdicListaPrecioId)))
                    End If
                    ' Ids go to 0 on the invoice, its lines, the quote and the quote lines.
                    ' Together with EstadoFila "N", this leaves the copy with no link to the
                    ' source records, nor with the pre-invoice the source was turned into.
                    linea.id = 0
                Next

                .id = 0

                Cls.Presupuesto.id = 0
                Cls.Presupuesto.prefactura_id = 0
                ' The quote lines are a separate list from the invoice lines, so they need their
                ' own reset.
                For Each linea In Cls.Presupuesto.lstPresupuestoLinea
                    linea.id = 0
                Next

            End With


        Else
            ' ESTADO FILA DEL PRESUPUESTO Y EL PRESUPUESTO
            Cls.Presupuesto.EstadoFila = "U"
            ' When editing rather than duplicating, the ids are kept and both rows are marked as
            ' updates.
            Cls.Factura.EstadoFila = "U"
        End If
        ' HACERLO DESPUES DE CARGAR LA PREFACTURA ( 
        ModificarDuplicar = True

        ' The flag sets both buttons to visible or hidden, so each call gets a definite state.
        If DeshabilitarGenerarOT = True Then
            btnGenerarOrden.Visible = False
            btnGenerarOrdenAgil.Visible = False
        Else
            btnGenerarOrden.Visible = True
            btnGenerarOrdenAgil.Visible = True
        End If

    End Sub

#End Region


End Class
