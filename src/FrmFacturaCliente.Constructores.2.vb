' Constructors that prepare a new sales invoice on the form before it is shown. The base
' constructor marks Cls.Factura as a new row of type VENTA, links the entity and the conciliado
' flag, and copies branch and user from the session singleton. The overloads chain to it, then
' attach the given invoice lines and, if asked, one payment. The order-based constructor instead
' stores the orders on Cls and lets CargarFacturaOrdenesVehiculos build the invoice.
Imports System.Windows.Forms.DataGridViewCellEventArgs
Imports modComunicacion.ClsComunicacionEnvioMail
Imports modEntities
Imports modFuncionesGenerales
Imports modLogistica.ClsEstadoStock
Imports modLogistica.clsValidacionesEntrega
Imports modProduccion.ClsProduccion
Imports modStock.ClsStock
Imports modSucursal
Imports modTesoreria.ClsDeposito
Imports modVentas.ClsCliente
Imports modVentas.ClsEstadoFacturas
Imports modVentas.ClsFacturaVta
Imports modVentas.ClsPrecio
Imports MySql.Data.MySqlClient
Imports modFuncionesGenerales.Moneda
Imports modFuncionesGenerales.Formato
Imports modAsientos

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal ent As entidad, ByVal conciliado As Boolean)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        With Cls.Factura
            .EstadoFila = "N"c
            .tipo_factura = "VENTA"
            .Entidad = ent
            ' ent.id is read here, so ent must not be Nothing.
            .entidad_id = ent.id
            .conciliado = conciliado

            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
        End With
    End Sub
    Public Sub New(ByVal ent As entidad, ByVal conciliado As Boolean, lineas As List(Of factura_linea))

        Me.New(ent, conciliado)
        ' Each line is marked new, pointed at this invoice and given factura_id 0, so it is saved
        ' as a new row of this invoice; a Nothing list adds no lines.
        If lineas IsNot Nothing Then
            For Each linea In lineas
                linea.EstadoFila = "N"c
                linea.Factura = Cls.Factura
                linea.factura_id = 0
                Cls.Factura.lst_FacturaLinea.Add(linea)
            Next
        End If

    End Sub
    Public Sub New(ent As entidad, conciliado As Boolean, lineas As List(Of factura_linea), formaPagoId As Integer, importePago As Decimal)

        Me.New(ent, conciliado, lineas)

        ' A payment is added only when both values are positive; for example, importePago 0 adds
        ' none.
        If formaPagoId > 0 AndAlso importePago > 0 Then
            Dim fp As New forma_pago

            fp.FillByforma_pago(formaPagoId, ClsVariablesSesion.Instancia.getConn)
            ' The payment is attached only if the lookup left a positive id.
            If fp.id > 0 Then
                Dim PAGO As New pago
                PAGO.EstadoFila = "N"c
                PAGO.Forma_pago = fp
                PAGO.forma_pago_id = fp.id
                PAGO.importe = importePago
                PAGO.Factura = Cls.Factura
                Cls.Factura.lst_Pago.Add(PAGO)
            End If
        End If

    End Sub

    ''' <summary>
    ''' This constructor does not chain to the others, so the invoice setup above does not run here.
    ''' </summary>
    Public Sub New(lstOrden As List(Of orden), conciliado As Boolean, Optional otraEntidad As entidad = Nothing)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        Cls.lstOrden = lstOrden

        Call Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, False)

    End Sub
End Class
