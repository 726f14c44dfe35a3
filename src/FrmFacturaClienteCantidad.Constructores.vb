' Builds the shared invoice object Cls.Factura from one of four sources: a delivery order, a
' pre-invoice, a bare entity with a chosen invoice type, or an existing invoice being reopened as
' a credit note. Every constructor first calls InitializeComponent and then stores the given
' session in ClsVariablesSesion.Instancia. Later steps read the branch and user from that session,
' so this order matters. Invoice lines copy product, quantity, description and bar code. Their VAT
' is filled only when conciliado is true and is zero otherwise.
Imports modEntities

Partial Public Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The invoice takes entity, user and branch from the delivery order, and each order line
    ''' becomes one invoice line.
    ''' </summary>
    Public Sub New(OrdenEntrega As orden_entrega, conciliado As Boolean, VariableSesion As ClsVariablesSesion)
        InitializeComponent()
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
            'Cargo la linea
            For Each oel In OrdenEntrega.lstOrdenEntregaLinea
                Dim fl As New factura_linea
                fl.producto_id = oel.producto_id
                ' The price is not copied from the order line. It is computed from the product's
                ' calculation list and the order entity's client.
                fl.precio = oel.Producto.ObtenerPrecioVtaCliente(oel.Producto.lstProductoCalculo, OrdenEntrega.Entidad.Cliente)
                fl.cantidad = oel.cantidad
                fl.descripcion = oel.descripcion
                fl.cod_bar = oel.cod_bar
                ' Currency id 1 is fixed for every line.
                fl.moneda_id = 1
                If conciliado Then
                    ' When conciliado is false, no VAT is computed and the line's VAT stays zero.
                    fl.iva = oel.Producto.ObtenerIVA(oel.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                Else
                    fl.iva = 0
                End If

                'Agrego la orden de entrega a la lista de la factura_linea
                fl.lst_OrdenEntregaLinea.Add(oel)

                Dim final As Boolean = False
                .lst_FacturaLinea.Add(fl)
            Next

        End With
        ' This flag is set only by this constructor.
        FacturarOrden = True
    End Sub
    ''' <summary>
    ''' Copies header, lines, payments and taxes from a pre-invoice, and rebuilds delivery orders
    ''' from its pre-delivery lines.
    ''' </summary>
    Public Sub New(prefactura As prefactura, VariableSesion As ClsVariablesSesion, conciliado As Boolean, Optional ByVal FacturarSinOE As Boolean = False)
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        'Agrego Prefactura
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
            ' The branch comes from the session set just above, not from the pre-invoice, so
            ' Instancia must already be assigned here.
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            'Cargo la linea
            For Each pl In prefactura.lst_PrefacturaLinea
                Dim fl As New factura_linea
                fl.producto_id = pl.producto_id
                fl.promocion_linea_id = pl.promocion_linea_id
                fl.precio = pl.precio
                fl.cantidad = pl.cantidad
                fl.descripcion = pl.descripcion
                fl.bonificacion = pl.bonificacion
                fl.cod_bar = pl.cod_bar
                fl.moneda_id = 1
                If conciliado Then
                    ' The VAT is the pre-invoice's stored value, not recomputed.
                    fl.iva = pl.iva
                Else
                    fl.iva = 0
                End If
                fl.v_orden_entrega_linea_id = pl.orden_entrega_linea_id

                Dim final As Boolean = False
                ' Only one orden_entrega is created per invoice line. The final flag limits it to
                ' the first pre-delivery line's header, and every later delivery line of the same
                ' invoice line shares it. For example, three pre-delivery lines give one order and
                ' three lines pointing to it. If there are no pre-delivery lines, oe stays Nothing
                ' and the invoice line gets no delivery lines.
                Dim oe As orden_entrega = Nothing
                For Each poel In pl.lst_PreOrdenEntregaLinea
                    If Not final Then
                        'Creo la orden de entrega a la que pertenece la linea
                        oe = New orden_entrega
                        oe.cliente_sucursal_id = poel.Preorden_entrega.cliente_sucursal_id
                        oe.entidad_id = poel.Preorden_entrega.entidad_id
                        oe.fecha_entrega = poel.Preorden_entrega.fecha_entrega
                        oe.fechahora = poel.Preorden_entrega.fechahora
                        oe.horario = poel.Preorden_entrega.horario
                        oe.log_cambios = poel.Preorden_entrega.log_cambios
                        oe.observacion = poel.Preorden_entrega.observacion
                        oe.retira_orden = poel.Preorden_entrega.retira_orden

                        final = True
                    End If

                    ' Each pre-delivery line becomes a new delivery line that carries its own
                    ' product and deposit.
                    Dim oel As New orden_entrega_linea
                    With oel
                        .cantidad = poel.cantidad
                        .cod_bar = poel.cod_bar
                        .deposito_id = poel.deposito_id
                        .Deposito = poel.Deposito
                        .descripcion = poel.descripcion
                        .producto_id = poel.producto_id
                        .Producto = poel.Producto
                        .tipo_entrega = poel.tipo_entrega
                        .Orden_entrega = oe
                    End With

                    'Agrego la orden de entrega a la lista de la factura_linea
                    fl.lst_OrdenEntregaLinea.Add(oel)
                Next

                .lst_FacturaLinea.Add(fl)
            Next

            'Cargo los pagos
            'Cargo el pago
            For Each pp In prefactura.lst_PrefacturaPago
                Dim pago As New pago
                pago.importe = pp.importe
                pago.forma_pago_id = pp.forma_pago_id
                pago.recargo = pp.recargo
                ' The payment is added to the list before its card, cheque or account details are
                ' filled. Those details are set on the same object, so they still show up in the
                ' list.
                .lst_Pago.Add(pago)
                ' Each detail type is checked on its own. A payment gets card, cheque or account
                ' data only when the matching pre-payment record has an id above zero.
                If pp.PrePagoTarjeta.id > 0 Then
                    With pago.PagoTarjeta
                        .cuotas = pp.PrePagoTarjeta.cuotas
                        .cupon = pp.PrePagoTarjeta.cupon
                        .fecha = pp.PrePagoTarjeta.fecha
                        .lote = pp.PrePagoTarjeta.lote
                        .tarjeta_cobro_id = pp.PrePagoTarjeta.tarjeta_cobro_id
                    End With
                End If
                If pp.PreCheque.id > 0 Then
                    With pago.Cheque
                        .importe = pp.PreCheque.importe
                        .banco = pp.PreCheque.banco
                        .fecha_emision = pp.PreCheque.fecha_emision
                        .nro_cheque = pp.PreCheque.nro_cheque
                        .pertenece = pp.PreCheque.pertenece
                        .vencimiento = pp.PreCheque.vencimiento
                    End With
                End If
                If pp.PrepagoCtacte.id > 0 Then
                    With pago.PagoCtaCte
                        .cuotas = pp.PrepagoCtacte.cuotas
                        .vencimiento = pp.PrepagoCtacte.vencimiento
                        ' The link uses the pre-invoice payment's id, because the new payment has
                        ' not been assigned one.
                        .pago_id = pp.id
                    End With
                End If
            Next
            ' Cargamos los impuestos.
            For Each impuesto In Cls.Prefactura.lst_PreFacturaImpuesto
                Dim fzImp As New factura_impuesto
                fzImp.impuesto_id = impuesto.impuesto_id
                fzImp.importe = impuesto.importe
                .lst_FacturaImpuesto.Add(fzImp)
            Next
        End With
        ' This stores whether invoicing may skip delivery orders. It defaults to False.
        NoHacerOE = FacturarSinOE
    End Sub
    ''' <summary>
    ''' Creates an empty invoice of the given type. Branch and user come from the session, so no
    ''' lines or payments are added.
    ''' </summary>
    Public Sub New(ent As modEntities.entidad, tipoFactura As String, conciliado As Boolean, VariableSesion As ClsVariablesSesion, Optional ByVal com As modEntities.comunicacion = Nothing)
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
            ' The session user is cast to entidad to read its id. This assumes the stored user is
            ' an entidad.
            .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
        End With
    End Sub

    Public Sub New(fac As modEntities.factura, VariableSesion As ClsVariablesSesion)
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        'Cargo el cls
        Cls.Factura = fac
        ' This runs after the assignment so that it works on the invoice just loaded.
        Cls.RemanenteDeFacturaLinea()
        With Cls.Factura
            ' The row is marked "U" so that it counts as an existing record being updated.
            .EstadoFila = "U"c
            .tipo_factura = "NOTA DE CREDITO"
            .lst_Pago = .lst_Pago
        End With
    End Sub

    ''' <summary>
    ''' These instance fields are set to 26 and 110 before each constructor body runs.
    ''' </summary>
    Dim min As Integer = 26
    Dim max As Integer = 110

End Class
