' Builds the invoice form from budgets or from a list of orders. Each constructor runs the
' designer setup, then the shared Constructor routine with the voucher type, price visibility,
' reconciled flag and optional other entity, and finally hands the source data to Cls and calls
' one of its loading methods.
Option Compare Text

Imports modComunicacion.ClsSmtp
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsEnumerados.EstadoFactura
Imports modEntities.ClsEnumerados.PermisoDeposito
Imports modEntities.ClsEnumerados.Rubro
Imports modEntities.ClsEnumerados.TipoDeComprobante
Imports modEntities.ClsEnumerados.TipoListadoCarac
Imports modEntities.ClsFuncionesExtensionVtoNet
Imports modEntities.ClsRepositorio
Imports modEntities.ClsVariablesSesion
Imports modEntity
Imports modFunciones
Imports modFunciones.ClsFuncionesVtoNet
Imports modFunciones.ClsFuncionesWeb
Imports modImagenes
Imports modLogistica
Imports modRecursos
Imports modReportes
Imports modStock
Imports modStock.ClsProductoExistencia
Imports modTesoreria
Imports modWebServices
Imports modVentas.ClsFacturaVta
Imports MySql.Data.MySqlClient

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

#Region "CONSTRUCTOR"
    Public Sub New(ByVal presupuesto As presupuesto, ByVal conciliado As Boolean, ByVal tipoComprobante As String, Optional ByVal otraEntidad As entidad = Nothing)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        Me.Constructor(tipoComprobante, mostrarPrecios, conciliado, otraEntidad)
        Me.Text = "Nueva Factura de Presupuesto Nro " + presupuesto.nro_presupuesto
        ' Option Compare Text makes this comparison case-insensitive, so "prefactura" also picks
        ' the prefactura title.
        If tipoComprobante = "PREFACTURA" Then
            Me.Text = "Nueva Prefactura de Presupuesto Nro " + presupuesto.nro_presupuesto
        End If
        'carga la factura desde presupuesto
        Me.Cls.Presupuesto = presupuesto
        ' Passes the tipoComprobanteSeleccionado member rather than the tipoComprobante argument,
        ' so the load uses whatever that member holds after Constructor has run.
        Me.Cls.CargarPreFacturaFromPresupuesto(conciliado, tipoComprobanteSeleccionado)

    End Sub
    Public Sub New(ByVal PresupuestoTramiteCliente As presupuesto, ByVal tipoComprobante As String)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Budget-procedure invoices are always opened as reconciled and with no other entity.
        Me.Constructor(tipoComprobante, mostrarPrecios, True, Nothing)
        Me.Text = "Nueva Factura de Presupuesto Nro " + PresupuestoTramiteCliente.nro_presupuesto

        'carga la factura desde presupuesto
        Me.Cls.Presupuesto = PresupuestoTramiteCliente
        Me.Cls.PresupuestoDeTramiteClienteAFactura()

    End Sub
    ''' <summary>
    ''' Takes several budgets at once. It fills lstPresupuesto instead of Presupuesto but calls the
    ''' same loading method as the single-budget constructor, and the title carries no budget
    ''' number.
    ''' </summary>
    Public Sub New(ByVal lstPresupuestoTramites As List(Of presupuesto), ByVal tipoComprobante As String)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        Me.Constructor(tipoComprobante, mostrarPrecios, True, Nothing)
        Me.Text = "Nueva Factura de Presupuestos"

        'carga la factura desde presupuesto
        Me.Cls.lstPresupuesto = lstPresupuestoTramites
        Me.Cls.PresupuestoDeTramiteClienteAFactura()

    End Sub
#End Region

    Public Sub New(ByVal lstOrden As List(Of orden), ByVal strComprobantesPermitidos As String, ByVal mostrarImportes As Boolean, ByVal conciliado As Boolean, otraEntidad As entidad, ByVal registrarSenia As Boolean)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' Unlike the budget constructors, the source list is assigned before Constructor runs, and
        ' no window title is set.
        Me.Cls.lstOrden = lstOrden
        Me.Constructor(strComprobantesPermitidos, mostrarImportes, conciliado, otraEntidad)
        Me.Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, registrarSenia)

    End Sub

End Class
