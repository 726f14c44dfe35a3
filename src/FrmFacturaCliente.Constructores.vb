' Constructors that prepare the form's ClsFacturaVta for a new sale invoice, a credit note from
' returned lines, or a batch invoice from orders. The basic constructor marks the invoice as new
' and fills in the entity, the reconciliation flag, and the session's branch and user. The
' credit-note overload chains to it, and the payment overload chains to the credit-note one. The
' orders overload does not use that chain and leaves loading to Cls.
Imports modEntities

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    Private WithEvents chkObservaciones As CheckBox

    Protected Cls As New ClsFacturaVta
    Private bgsPagos As New BindingSource
    Private soloPagos As Boolean = False
    Protected cerrarPantalla As Boolean = False
    Private intentaGuardar As Boolean = False

    Sub New(ByVal ent As entidad, ByVal conciliado As Boolean)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        With Cls.Factura
            .EstadoFila = "N"
            .tipo_factura = "VENTA"
            .Entidad = ent
            .entidad_id = ent.id
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).id
        End With
    End Sub

    'Para las NC hechas desde devoluciones
    Sub New(ByVal ent As entidad, ByVal conciliado As Boolean, lineas As List(Of factura_linea))
        Me.New(ent, conciliado)
        ' Replaces the "VENTA" type set by the chained constructor.
        Cls.Factura.tipo_factura = "NOTA DE CREDITO"
        If lineas IsNot Nothing Then
            For Each li In lineas
                ' The caller's line objects are changed in place, not copied: each is marked new
                ' and bound to this invoice with factura_id 0.
                li.EstadoFila = "N"
                li.Factura = Cls.Factura
                li.factura_id = 0
                Cls.Factura.lst_FacturaLinea.Add(li)
            Next
        End If
    End Sub


    Sub New(ByVal ent As entidad, ByVal conciliado As Boolean, lineas As List(Of factura_linea), formaPagoId As Integer, importePago As Decimal)
        Me.New(ent, conciliado, lineas)

        ' A payment is added only when both the id and the amount are positive; otherwise the
        ' invoice has no payment.
        If formaPagoId > 0 AndAlso importePago > 0 Then
            Dim fp As New forma_pago
            fp.FillByforma_pago(formaPagoId, ClsVariablesSesion.Instancia.getConn)
            ' The payment is added only if the loaded form of payment has a positive id.
            If fp.id > 0 Then
                Dim pa As New pago
                pa.EstadoFila = "N"
                pa.Forma_pago = fp
                pa.forma_pago_id = fp.id
                pa.importe = importePago
                pa.Factura = Cls.Factura
                Cls.Factura.lst_Pago.Add(pa)
            End If
        End If

    End Sub


    'Nueva factura masiva desde ordenes
    Public Sub New(ByVal lstOrden As List(Of orden), ByVal conciliado As Boolean, Optional ByVal otraEntidad As entidad = Nothing)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The orders are assigned before the load call runs.
        Cls.lstOrden = lstOrden
        Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, False)

    End Sub

End Class
