' Legacy members of the stock invoice form: field initializers that read characteristic lists, the
' active mail templates and configuration parameters, plus two obsolete constructors. Each
' constructor builds the designer components, warns superusers with a message box, then delegates
' to the shared Constructor routine. Option Compare Text makes the string "=" comparisons in this
' file case-insensitive.
Option Compare Text
Imports modEntities
Imports Telerik.WinControls.UI
Imports modRecursos

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

#Region "Atributos"
    Private ClsPE As New modStock.ClsProductoExistencia
#End Region

#Region "Tipo de Comprobante"




#End Region

#Region "Variables Característica'CLIENTE.OPERA CON'"
    ''' <summary>
    ''' Evaluated once per form instance, so list changes made after the form opens are not seen.
    ''' </summary>
    Private existeCarOperaCon As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON")
    ''' <summary>
    ''' Trim plus case-insensitive comparison means a description such as "cheque tercero " still
    ''' matches.
    ''' </summary>
    Private existeCarOperaConCheque As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CHEQUE TERCERO")
    Private existeCarOperaConCtaCte As Boolean = ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON" AndAlso x.descripcion.ToUpper.Trim = "CTA CTE")
#End Region

    Private existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")
    'presupuesto

    Private clsPres As New modLogistica.ClsPresupuesto

    Protected Friend WithEvents frmImg As modImagenes.FrmImagenes = New modImagenes.FrmImagenes(True, False, "IMAGEN", True, True, True, True, False, True)

    Protected fotosPorWebService As Boolean = parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Si las fotos se guardan en un webservice en vez de la BD.")

    Private apiTiendaDePuntos As New modWebServices.api_tienda_de_puntos

    Private clsEst As New modEstilos.ClsEstilo(Nothing)

    ''' <summary>
    ''' The parameter default is an empty string, and the value is expected as a comma-separated
    ''' list of rubros.
    ''' </summary>
    Private strRubrosDescModif As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", ClsEnumerados.Acceso.Modulo, "VENTA")
    Private permisoDeposito As ClsEnumerados.PermisoDeposito = ClsEnumerados.PermisoDeposito.DepositoAlCliente

#Region "Constructor"

    <Obsolete("")>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        If modEntities.ClsVariablesSesion.Instancia.Usuario.superusuario Then MessageBox.Show("Obsoleto. Ver: Caso A.")

        ' Only these two voucher types are passed on, so this constructor cannot offer any other
        ' type.
        Dim strComprobantesPermitidos As String = "PRESUPUESTO,PREFACTURA"
        Constructor(strComprobantesPermitidos, mostrarPrecios, True, Nothing)
    End Sub
    <Obsolete("Utilizar: New(lstOrden, strComprobantesPermitidos,mostrarImportes,conciliado,otraEntidad,registrarSenia)")>
    Public Sub New(lstOrden As List(Of orden), conciliado As Boolean, Optional otraEntidad As entidad = Nothing)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        If modEntities.ClsVariablesSesion.Instancia.Usuario.superusuario Then MessageBox.Show("Obsoleto. Ver: Caso B.")

        ' The orders are assigned before Constructor runs, and the vehicle-order invoice data is
        ' loaded only after it.
        Cls.lstOrden = lstOrden
        Constructor(tipoComprobanteSeleccionado, mostrarPrecios, conciliado, otraEntidad)

        ' The final argument is passed as False in this path.
        Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, False)
    End Sub
#End Region

End Class
