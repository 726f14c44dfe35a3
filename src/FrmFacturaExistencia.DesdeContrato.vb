' Builds the invoice form in one of three modes: editing only the payments of an existing invoice,
' creating an invoice from a contract, or creating one from a list of delivery notes. Each
' constructor initializes the designer controls, loads its source data into Cls, and then calls
' Constructor with the voucher type and reconciliation flag.
Option Compare Text
Imports modEntities
Imports modFiscal
Imports modLogistica
Imports modImagenes
Imports modWebServices
Imports modEstilos
Partial Public Class FrmFacturaExistencia
Inherits Form


    Public Sub New(ByVal factura As factura)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        ' These are set before Constructor is called, and the invoice's own conciliado value is
        ' passed as the reconciliation flag.
        soloPagos = True
        Cls.Factura = factura

        Constructor("FACTURA", True, factura.conciliado, Nothing)
        Me.Text = "Modificar Pagos de " & factura.v_PrefijoTipoNro
        ' The invoice data, product, line and delivery-order controls are disabled so their values
        ' cannot be changed in this mode.
        Me.gbxDatosFactura.Enabled = False
        Me.gbxProdPed.Enabled = False
        Me.gbxLineas.Enabled = False
        Me.chkOrdenEntrega.Enabled = False
        ' The accept button's ButtonClick is moved from the normal save handler to
        ' btnGuardarSoloPagos_Click, so accepting in this mode runs only the payments save.
        RemoveHandler btnAceptar.ButtonClick, AddressOf btnAceptar_ButtonClick
        AddHandler btnAceptar.ButtonClick, AddressOf btnGuardarSoloPagos_Click
    End Sub

    Public Sub New(ByVal contrato As contrato, ByVal conciliado As Boolean, ByVal tipoComprobante As String, ByVal permitirCambiarConciliado As Boolean, Optional ByVal incluirGarantia As Boolean = False, Optional ByVal incluirCuota As Boolean = True, Optional ByVal cantCuotasAgregar As Int32 = 0)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        Cls.Contrato = contrato
        Cls.Cliente = contrato.Cliente
        Me.permiteCambiarConciliado = permitirCambiarConciliado

        Constructor(tipoComprobante, mostrarPrecios, conciliado, Nothing)
        ' Any error while loading from the contract is rethrown as a plain Exception carrying only
        ' the original message.
        Try
            Cls.CargarFacturaFromContrato(conciliado, incluirGarantia, incluirCuota, cantCuotasAgregar)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Row-state flags are set only after loading succeeds: the contract gets "U" and the
        ' invoice gets "N".
        Cls.Contrato.EstadoFila = "U"
        Cls.Factura.EstadoFila = "N"
    End Sub

    Public Sub New(ByVal ListaRemito As List(Of remito), ByVal conciliado As Boolean, ByVal tipoComprobante As String, ByVal permitirCambiarConciliado As Boolean)

        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        Cls.lstRemito = ListaRemito
        ' Lines from every delivery note are appended to one shared list, with one
        ' FillListByRemito call per note.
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
        ' Only the invoice gets a row-state flag here, unlike the contract constructor.
        Cls.Factura.EstadoFila = "N"
    End Sub

End Class
