Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modRecursos
Imports modWeb

Partial Public Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

    Dim Cls As New ClsFacturaVta
    Private bgsPagos As New BindingSource
    Private bgsFacturaLinea As New BindingSource
    Private bgsFacturaImpuesto As New BindingSource
    Private tieneFiscal As Boolean = False
    Private esPrefactura As Boolean = False
    Private FacturarOrden As Boolean = False
    Private NoHacerOE As Boolean = False

    Private min As Int32 = 26
    Private max As Int32 = 110
#End Region
    Public Sub New()
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de InitializeComponent().
    End Sub

    ''' <summary>
    ''' Builds a sales invoice from a delivery order. Customer, user and branch come from the order.
    ''' Each order line becomes an invoice line priced at that customer's sale price.
    ''' </summary>
    Public Sub New(ByVal OrdenEntrega As orden_entrega, ByVal conciliado As Boolean, ByVal VariableSesion As ClsVariablesSesion)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ' This sets the shared session instance, so it must run before anything here reads
        ' ClsVariablesSesion.Instancia.
        ClsVariablesSesion.Instancia = VariableSesion
        With Cls.Factura
            .tipo_factura = "VENTA"
            .Entidad = OrdenEntrega.Entidad
            .entidad_id = OrdenEntrega.entidad_id
            .Usuario = OrdenEntrega.Usuario
            .usuario_id = OrdenEntrega.usuario_id
            .conciliado = conciliado
            .Sucursal = OrdenEntrega.Sucursal
            .sucursal_id = OrdenEntrega.sucursal_id

            For Each Linea As orden_entrega_linea In OrdenEntrega.lstOrdenEntregaLinea
                Dim fl As New factura_linea
                fl.producto_id = Linea.producto_id
                fl.precio = Linea.Producto.ObtenerPrecioVtaCliente(Linea.Producto.lstProductoCalculo, OrdenEntrega.Entidad.Cliente)
                fl.cantidad = Linea.cantidad
                fl.descripcion = Linea.descripcion
                fl.cod_bar = Linea.cod_bar
                fl.moneda_id = 1
                ' IVA is only computed when the invoice is conciliado. Otherwise every line
                ' carries zero IVA.
                If conciliado Then
                    fl.iva = Linea.Producto.ObtenerIVA(Linea.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                Else
                    fl.iva = 0
                End If
                ' Each invoice line receives every delivery line of the order, not only its own.
                ' An order with 3 lines gives each of the 3 invoice lines all 3 delivery lines.
                fl.lst_OrdenEntregaLinea.AddRange(OrdenEntrega.lstOrdenEntregaLinea)
                .lst_FacturaLinea.Add(fl)
            Next
        End With
        ' Marks this form as started from a delivery order. The other constructors leave it False.
        FacturarOrden = True
    End Sub

    ''' <summary>
    ''' Builds a sales invoice from a pro-forma invoice. Lines, payments, taxes and pending
    ''' deliveries are copied over. The branch is taken from the session, not from the pro-forma.
    ''' </summary>
    Public Sub New(ByVal prefactura As prefactura, ByVal VariableSesion As ClsVariablesSesion, ByVal conciliado As Boolean, Optional ByVal FacturarSinOE As Boolean = False)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        Cls.Prefactura = prefactura
        With Cls.Factura
            .tipo_factura = "VENTA"
            .Entidad = prefactura.Entidad
            .entidad_id = prefactura.entidad_id
            .Usuario = prefactura.Usuario
            .usuario_id = prefactura.usuario_id
            .conciliado = conciliado
            .observacion = prefactura.observaciones
            .ticket_proforma = prefactura.ticket_proforma
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            For Each Linea As prefactura_linea In prefactura.lst_PrefacturaLinea
                Dim fl As New factura_linea
                fl.producto_id = Linea.producto_id
                fl.promocion_linea_id = Linea.promocion_linea_id
                fl.precio = Linea.precio
                fl.cantidad = Linea.cantidad
                fl.descripcion = Linea.descripcion
                fl.bonificacion = Linea.bonificacion
                fl.cod_bar = Linea.cod_bar
                fl.moneda_id = 1
                ' When conciliado, the pro-forma's own IVA is kept. Otherwise the line gets zero
                ' IVA.
                If conciliado Then
                    fl.iva = Linea.iva
                Else
                    fl.iva = 0
                End If
                fl.v_orden_entrega_linea_id = Linea.orden_entrega_linea_id
                ' The flag is reset for every pro-forma line, so each invoice line gets its own
                ' new orden_entrega. All of that line's pre-delivery lines share this one order.
                Dim crear_orden_entrega As Boolean = False
                ' Only assigned when the line has at least one pre-delivery line. With none, fl
                ' gets no delivery lines.
                Dim orden_entrega As orden_entrega
                For Each preOEL As preorden_entrega_linea In Linea.lst_PreOrdenEntregaLinea
                    ' The order header is copied only from the first pre-delivery line's preorden.
                    ' Later lines do not change it.
                    If Not crear_orden_entrega Then
                        orden_entrega = New orden_entrega
                        orden_entrega.cliente_sucursal_id = preOEL.Preorden_entrega.cliente_sucursal_id
                        orden_entrega.entidad_id = preOEL.Preorden_entrega.entidad_id
                        orden_entrega.fecha_entrega = preOEL.Preorden_entrega.fecha_entrega
                        orden_entrega.fechahora = preOEL.Preorden_entrega.fechahora
                        orden_entrega.horario = preOEL.Preorden_entrega.horario
                        orden_entrega.log_cambios = preOEL.Preorden_entrega.log_cambios
                        orden_entrega.observacion = preOEL.Preorden_entrega.observacion
                        orden_entrega.retira_orden = preOEL.Preorden_entrega.retira_orden
                        crear_orden_entrega = True
                    End If
                    Dim orden_entrega_linea As New orden_entrega_linea
                    orden_entrega_linea.cantidad = preOEL.cantidad
                    orden_entrega_linea.cod_bar = preOEL.cod_bar
                    orden_entrega_linea.deposito_id = preOEL.deposito_id
                    orden_entrega_linea.Deposito = preOEL.Deposito
                    orden_entrega_linea.descripcion = preOEL.descripcion
                    orden_entrega_linea.producto_id = preOEL.producto_id
                    orden_entrega_linea.Producto = preOEL.Producto
                    orden_entrega_linea.tipo_entrega = preOEL.tipo_entrega
                    orden_entrega_linea.Orden_entrega = orden_entrega
                    fl.lst_OrdenEntregaLinea.Add(orden_entrega_linea)
                Next
                .lst_FacturaLinea.Add(fl)
            Next
            For Each pagoPre As prefactura_pago In prefactura.lst_PrefacturaPago
                Dim pago As New pago
                pago.importe = pagoPre.importe
                pago.forma_pago_id = pagoPre.forma_pago_id
                pago.recargo = pagoPre.recargo

                ' The payment is added before its card, cheque or account details are filled in
                ' below.
                .lst_Pago.Add(pago)

                ' PrePagoTarjeta, PreCheque and PrepagoCtacte are read with no Nothing check, so
                ' all three must exist on every pro-forma payment. An id above zero decides which
                ' ones are copied.
                If pagoPre.PrePagoTarjeta.id > 0 Then
                    With pago.PagoTarjeta
                        .cuotas = pagoPre.PrePagoTarjeta.cuotas
                        .cupon = pagoPre.PrePagoTarjeta.cupon
                        .fecha = pagoPre.PrePagoTarjeta.fecha
                        .lote = pagoPre.PrePagoTarjeta.lote
                        .tarjeta_cobro_id = pagoPre.PrePagoTarjeta.tarjeta_cobro_id
                    End With
                End If
                If pagoPre.PreCheque.id > 0 Then
                    With pago.Cheque
                        .importe = pagoPre.PreCheque.importe
                        .banco = pagoPre.PreCheque.banco
                        .fecha_emision = pagoPre.PreCheque.fecha_emision
                        .nro_cheque = pagoPre.PreCheque.nro_cheque
                        .pertenece = pagoPre.PreCheque.pertenece
                        .vencimiento = pagoPre.PreCheque.vencimiento
                    End With
                End If
                If pagoPre.PrepagoCtacte.id > 0 Then
                    With pago.PagoCtaCte
                        .cuotas = pagoPre.PrepagoCtacte.cuotas
                        .vencimiento = pagoPre.PrepagoCtacte.vencimiento
                        .pago_id = pagoPre.id
                    End With
                End If
            Next
            For Each Pre As prefactura_impuesto In Cls.Prefactura.lst_PreFacturaImpuesto
                Dim Impuesto As New factura_impuesto
                Impuesto.impuesto_id = Pre.impuesto_id
                Impuesto.importe = Pre.importe
                .lst_FacturaImpuesto.Add(Impuesto)
            Next
        End With

        ' Stored for later use. It defaults to False when the caller omits it.
        NoHacerOE = FacturarSinOE
    End Sub

    ''' <summary>
    ''' Starts an empty invoice of the given type for a customer. Branch and user come from the
    ''' current session.
    ''' </summary>
    Public Sub New(ByVal ent As entidad, ByVal tipoFactura As String, ByVal conciliado As Boolean, ByVal VariableSesion As ClsVariablesSesion, Optional ByVal com As comunicacion = Nothing)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        With Cls.Factura
            .tipo_factura = tipoFactura
            .Entidad = ent
            .entidad_id = ent.id
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            ' The session user is cast to entidad. This throws if it holds any other type.
            .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, Global.modEntities.entidad).id
        End With
    End Sub

    ''' <summary>
    ''' Reopens an existing invoice as a credit note.
    ''' </summary>
    Public Sub New(ByVal fac As factura, ByVal VariableSesion As ClsVariablesSesion)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        Cls.Factura = fac
        ' Runs while tipo_factura still holds the invoice's original type, before it is changed
        ' below.
        Cls.RemanenteDeFacturaLinea()

        With Cls.Factura
            .EstadoFila = "U"c

            .tipo_factura = "NOTA DE CREDITO"
            .lst_Pago = .lst_Pago
        End With
    End Sub

End Class
