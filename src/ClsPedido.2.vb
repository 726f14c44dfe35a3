' Manages a sales order: it holds the current order and its related records in properties that
' create empty objects on first read, loads customer branches and products for entry, builds order
' lines from a quote, and applies automatic promotions by splitting a product line into a plain
' line and a promotion line. Line and header changes are recorded as EstadoFila flags "N", "U" and
' "D", which PersistirPedido and ModificarPedidosLineas later turn into inserts, updates and
' deletes through the current connection and transaction. Invoicing, payment entry, printing and
' perception taxes are handed to other classes and forms. Option Compare Text makes every = and
' Select Case string comparison in this file case-insensitive, so state flags and parameter values
' match regardless of letter case.
Option Compare Text
Imports modPermisos.ClsPermisos
Imports modEntities.ClsEnumerados
Imports modEntities.ClsMain
Imports modEntities.ClsVariablesSesion
Imports modEntities.cfg_Configuracion
Imports modEntities
Imports modFiscal
Imports modTesoreria
Imports modReportes
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modEstilos

''' <summary>
''' Most persistence goes through the unqualified getConn and gettrn, while EliminarPedido deletes
''' the header through Instancia.getConn and Instancia.getTrn and AsignarComprobante inserts through
''' Instancia as well.
''' </summary>
Public Class ClsPedido
    Inherits ClsMain
    Private _Pedido As pedido
    Private _PedidoLinea As pedido_linea
    Private _PromocionLinea As promocion_linea
    Private _Zona As zona
    Private _HojaRuta As hoja_ruta
    Private _Cliente As cliente
    Private _ClienteSucursal As cliente_sucursal
    ''' <summary>
    ''' Invoice helper whose iFiscal backs this class's iFiscal property; GenerarFactura does not
    ''' use it and creates its own ClsFacturaVta instead.
    ''' </summary>
    Public ClsV As ClsFacturaVta = New ClsFacturaVta
    Private _productoResumen As ProductoResumen
    Private _lstPedidoLineaAuxiliar As List(Of PedidoLineaAuxiliar)
    Private _lstPedidosLineas As List(Of pedido_linea)
    ''' <summary>
    ''' Rebuilt as a new list on every RecalcularImpuestos call, so it only holds the perceptions
    ''' from the latest calculation.
    ''' </summary>
    Public lstFacturaImpuestosAux As List(Of factura_impuesto) = New List(Of factura_impuesto)

#Region "Properties"
    Dim _lstClienteSuc As List(Of cliente_sucursal)
    ''' <summary>
    ''' Like the other entity and list properties in this region, the getter creates an empty
    ''' instance on first read, so a reader never gets Nothing; setting Nothing just makes the next
    ''' read create a fresh empty object.
    ''' </summary>
    Public Property HojaRuta As hoja_ruta
        Get
            If _HojaRuta Is Nothing Then
                _HojaRuta = New hoja_ruta
            End If
            Return _HojaRuta
        End Get
        Set(ByVal value As hoja_ruta)
            _HojaRuta = value
        End Set
    End Property
    Public Property Zona As zona
        Get
            If _Zona Is Nothing Then
                _Zona = New zona
            End If
            Return _Zona
        End Get
        Set(ByVal value As zona)
            _Zona = value
        End Set
    End Property
    Public Property Pedido As pedido
        Get
            If _Pedido Is Nothing Then
                _Pedido = New pedido
            End If
            Return _Pedido
        End Get
        Set(ByVal value As pedido)
            _Pedido = value
        End Set
    End Property
    Public Property PedidoLinea As pedido_linea
        Get
            If _PedidoLinea Is Nothing Then
                _PedidoLinea = New pedido_linea
            End If
            Return _PedidoLinea
        End Get
        Set(ByVal value As pedido_linea)
            _PedidoLinea = value
        End Set
    End Property
    Public Property PromocionLinea As promocion_linea
        Get
            If _PromocionLinea Is Nothing Then
                _PromocionLinea = New promocion_linea
            End If
            Return _PromocionLinea
        End Get
        Set(ByVal value As promocion_linea)
            _PromocionLinea = value
        End Set
    End Property
    Public Property Cliente As cliente
        Get
            If _Cliente Is Nothing Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
        Set(ByVal value As cliente)
            _Cliente = value
        End Set
    End Property
    Public Property ClienteSucursal As cliente_sucursal
        Get
            If _ClienteSucursal Is Nothing Then
                _ClienteSucursal = New cliente_sucursal
            End If
            Return _ClienteSucursal
        End Get
        Set(ByVal value As cliente_sucursal)
            _ClienteSucursal = value
        End Set
    End Property
    Public Property lstClienteSuc As List(Of cliente_sucursal)
        Get
            If _lstClienteSuc Is Nothing Then
                _lstClienteSuc = New List(Of cliente_sucursal)
            End If
            Return _lstClienteSuc
        End Get
        Set(ByVal value As List(Of cliente_sucursal))
            _lstClienteSuc = value
        End Set
    End Property

    Dim _lstPedidosIguales As List(Of pedido)
    Public Property lstPedidosIguales As List(Of pedido)
        Get
            If _lstPedidosIguales Is Nothing Then
                _lstPedidosIguales = New List(Of pedido)
            End If
            Return _lstPedidosIguales
        End Get
        Set(ByVal value As List(Of pedido))
            _lstPedidosIguales = value
        End Set
    End Property

    Dim _lstPedido As List(Of pedido)
    Public Property lstPedido As List(Of pedido)
        Get
            If _lstPedido Is Nothing Then
                _lstPedido = New List(Of pedido)
            End If
            Return _lstPedido
        End Get
        Set(ByVal value As List(Of pedido))
            _lstPedido = value
        End Set
    End Property

    Public ReadOnly Property lstRubrosVenta As List(Of rubro)
        Get
            Dim lstAux As New List(Of rubro)
            ' A new filtered list is built on every read, keeping only rubros whose adicional
            ' es_venta equals "1"; the list allocated just above is discarded.
            lstAux = ClsEnumerados.Instancia.lst_Rubro.FindAll(Function(x) x.hasAdicional("es_venta", "1"))
            Return lstAux
        End Get
    End Property

    Public Property ProductoResumen As ProductoResumen
        Get
            If _productoResumen Is Nothing Then
                _productoResumen = New ProductoResumen
            End If
            Return _productoResumen
        End Get
        Set(value As ProductoResumen)
            _productoResumen = value
        End Set
    End Property

    Public Property iFiscal As ClsFiscal
        Set(value As ClsFiscal)
            ' The fiscal object is not stored here; reads and writes both go to ClsV.
            ClsV.iFiscal = value
        End Set
        Get
            Return ClsV.iFiscal
        End Get
    End Property

    Public Property lstPedidoLineaAuxiliar As List(Of PedidoLineaAuxiliar)
        Get
            If _lstPedidoLineaAuxiliar Is Nothing Then
                _lstPedidoLineaAuxiliar = New List(Of PedidoLineaAuxiliar)
            End If
            Return _lstPedidoLineaAuxiliar
        End Get
        Set(value As List(Of PedidoLineaAuxiliar))
            _lstPedidoLineaAuxiliar = value
        End Set
    End Property

    Public Property lstPedidosLineas As List(Of pedido_linea)
        Get
            If _lstPedidosLineas Is Nothing Then
                _lstPedidosLineas = New List(Of pedido_linea)
            End If
            Return _lstPedidosLineas
        End Get
        Set(value As List(Of pedido_linea))
            _lstPedidosLineas = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Only acts when the zone has branches, or when it is the pseudo-zone with id 0 named "TODAS";
    ''' otherwise lstClienteSuc keeps its previous content. Both ayn and cod must be non-Nothing
    ''' because their Length is read.
    ''' </summary>
    Public Sub CargarListaClienteSuc(ayn As String, cod As String)
        If zona.lstClienteSucursal.Any Then

            ' Clients and their entities are fetched in two batched queries and joined in memory,
            ' rather than one query per branch.
            Dim lstCliente As List(Of cliente) = cliente.FillListByEntidadIdsCliente(zona.lstClienteSucursal.Select(Function(cs) cs.cliente_id).ToList, getConn, False)
            Dim lstEntidad As List(Of entidad) = entidad.FillListByEntidadIds(lstCliente.Select(Function(c) c.entidad_id).Distinct.ToList, getConn)

            For Each cs In zona.lstClienteSucursal
                ' Each branch's client and that client's entity must be found in the batched
                ' lists, because the next member access on a missing one fails.
                cs.Cliente = lstCliente.Find(Function(x) x.id = cs.cliente_id)
                cs.Cliente.Entidad = lstEntidad.Find(Function(x) x.id = cs.Cliente.entidad_id)
            Next

            ' A branch is dropped if the branch, its client or the client's entity is marked as
            ' removed.
            Me.lstClienteSuc = zona.lstClienteSucursal.FindAll(Function(x) Not x.vBaja AndAlso Not x.Cliente.vBaja AndAlso Not x.Cliente.Entidad.baja)

            If ayn.Length > 0 Then
                ' Name filter is a case-insensitive substring match, e.g. "per" keeps "Pereyra"
                ' and "López".
                Me.lstClienteSuc = (From cs In Me.lstClienteSuc Where cs.vClienteAyN.ToLower.Contains(ayn.ToLower) Select cs).ToList
            End If

            If cod.Length > 0 Then
                ' Code filter is an exact match after trimming and lowercasing; when both filters
                ' are given a branch must pass both.
                Me.lstClienteSuc = (From cs In Me.lstClienteSuc Where cs.vClienteCodigo.Trim.ToLower.Equals(cod.Trim.ToLower) Select cs).ToList
            End If
        ElseIf zona.id = 0 AndAlso zona.nombre = "TODAS" Then
            ' For "TODAS" the search goes straight to the database by name and code instead of
            ' filtering a zone's loaded branches.
            Me.lstClienteSuc = cliente_sucursal.FillListByStrAyNLegajo(ayn, cod, False)
        End If
    End Sub

    Public Sub BuscarProductosVenta(codigo As String)
        ''Busca los productos con el rubro es_venta=1 para buscar en pedidos
        Dim lstId As List(Of Integer) = rubro.GetListaIdRubros(lstRubrosVenta)
        ' Rubro ids are joined as a comma list, e.g. ids 3 and 7 give "3,7"; only the non-stock
        ' path below uses it.
        Dim aux As String = String.Join(",", lstId)
        Dim lst As List(Of producto) = New List(Of producto)

        If Param_VERIFICA_STOCK_PEDIDO Then
            lst = producto.FillListConStock(Instancia.getConn, Nothing, "", codigo)
            ' Only a single unambiguous match is taken; zero or several stocked products leave
            ' PedidoLinea.Producto as it was.
            If lst IsNot Nothing AndAlso lst.Any AndAlso lst.Count = 1 Then
                PedidoLinea.Producto = lst.First
            End If
        Else
            PedidoLinea.Producto.FillByProductoVenta(codigo, aux, getConn)
        End If



    End Sub

    ''' <summary>
    ''' Appends to the current order rather than replacing its lines; text-only quote lines with
    ''' neither product nor promotion are skipped.
    ''' </summary>
    Public Sub CargarLineasPedidoFromPresupuesto(Presupuesto As presupuesto)
        ' Numbering continues after the existing lines: with 2 lines already present the new ones
        ' get vOrdenAdic 3, 4, and so on.
        Dim maxOrdenAdic As Integer = Pedido.lst_Pedido_linea.Count

        For Each fl In Presupuesto.lstPresupuestoLinea
            If fl.producto_id > 0 Or fl.promocion_linea_id > 0 Then
                Dim pl As New pedido_linea
                With pl
                    ' Marked "N" so PersistirPedido inserts the line when the order is saved.
                    .EstadoFila = "N"
                    .producto_id = fl.producto_id
                    .promocion_linea_id = fl.promocion_linea_id
                    .cantidad = fl.cantidad
                    .descripcion = fl.descripcion
                    .precio = fl.precio

                    If .producto_id > 0 Then
                        .iva = fl.Producto.vIva
                        .setAdicional("cod_bar", .Producto.cod_bar)
                    Else
                        ' Promotion-only lines carry no product, so a fixed 21 is used as their
                        ' VAT rate.
                        .iva = 21
                    End If

                    .bonificacion = fl.descuento
                    If .promocion_linea_id > 0 AndAlso .producto_id > 0 Then
                        ' An amount-type promotion has no percentage; otherwise the percentage is
                        ' recovered from the discount, e.g. price 100, quantity 2, discount 20
                        ' gives 20 * 100 / 200 = 10. Math.Round on Decimal rounds halves to even.
                        If .Promocion_linea.tipo = "IMPORTE" Then
                            .vAdicPorcPromocion = 0
                        Else
                            Dim imp As Decimal = (.precio * .cantidad)
                            If imp <> 0 Then
                                .vAdicPorcPromocion = Math.Round((.bonificacion * 100) / imp)
                            End If
                        End If
                    End If
                    .moneda_id = fl.moneda_id
                    maxOrdenAdic += 1
                    .vOrdenAdic = maxOrdenAdic

                End With
                Pedido.lst_Pedido_linea.Add(pl)
            End If
        Next
    End Sub

    Public Sub CargarPedidosIguales(ClienteSucursal As cliente_sucursal)
        ' Loads every unbilled order and filters by branch in memory.
        lstPedidosIguales = pedido.FillListNoFacturados(getConn, 0, 0).Where(Function(p) p.cliente_sucursal_id = ClienteSucursal.id).ToList
    End Sub

    Public Sub CargarPedidosPendientes()
        lstPedido = (From p As pedido In pedido.FillListNoFacturados(getConn, 0, 0)
                     Select p).ToList
    End Sub

    ''' <summary>
    ''' cliente must not be Nothing, since its id is read to build the filter.
    ''' </summary>
    Public Sub CargarPedidos(desde As Date, hasta As Date, cliente As cliente, sucId As Integer, lstEstados As List(Of String))
        lstPedido = (From p As pedido In pedido.FillListByFiltrer(desde, hasta, sucId, 0, cliente.id, lstEstados)
                     Select p).ToList
    End Sub

    ''' <summary>
    ''' A header marked "D" is removed after all its lines. Otherwise a new header (id 0) is stamped
    ''' with date, user and branch and inserted before its lines, so new lines can take its id; an
    ''' existing header is written only when marked "U".
    ''' </summary>
    Public Function PersistirPedido() As Boolean
        Try
            With Pedido
                If .EstadoFila = "D" Then
                    ' Lines are deleted before the header, whatever their own EstadoFila.
                    For Each li In .lst_Pedido_linea
                        li.Delete(Me.getConn, Me.gettrn)
                    Next
                    .Delete(Me.getConn, Me.gettrn)
                Else
                    If .id = 0 Then
                        .fechahora = FechaHora
                        .usuario_id = Instancia.Usuario.id
                        .sucursal_id = Instancia.Sucursal.id
                        .Insert(Me.getConn, Me.gettrn)
                    Else
                        If .EstadoFila = "U" Then
                            .Update(Me.getConn, Me.gettrn)
                        End If
                    End If

                    '' DETALLE 
                    For Each dp In .lst_Pedido_linea
                        ' Lines marked "D" are deleted even if they were never saved.
                        If dp.EstadoFila = "D" Then
                            dp.Delete(Me.getConn, Me.gettrn)
                        Else
                            If dp.id = 0 Then
                                dp.pedido_id = .id
                                dp.Insert(Me.getConn, Me.gettrn)
                            Else
                                ' An existing line is updated only when the header itself is "U";
                                ' a line's own "U" flag is not checked here.
                                If .EstadoFila = "U" Then
                                    dp.Update(Me.getConn, Me.gettrn)
                                End If
                            End If
                        End If
                    Next
                End If

            End With
            Return True
        Catch ex As Exception
            ' Errors reach the caller as a new Exception that carries only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Invoices one order by wrapping it in a single-item list and passing it to a fresh
    ''' ClsFacturaVta; puntoVenta may stay Nothing and is passed through unchanged.
    ''' </summary>
    Public Function GenerarFactura(pedido As pedido, Optional FormaPago As forma_pago = Nothing, Optional puntoVenta As pto_vta = Nothing) As factura
        Dim clsPed As New ClsFacturaVta
        Dim Factura As New factura
        Dim lstPedidos As New List(Of pedido)
        lstPedidos.Add(pedido)

        ' The default deposit falls back to the first deposit of the branch, so the branch must
        ' have at least one deposit or First throws.
        Dim deposito As String = parametro.GetValor("DEPOSITO POR DEFECTO", ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString, "Deposito predeterminado de la sucursal cuando no se selecciona un deposito, por ejemplo al momento de factura un pedido como una factura directa.", Instancia.Sucursal.id)

        If FormaPago Is Nothing Then
            Dim idFormaPago As String = ""
            idFormaPago = parametro.GetValor("FORMA DE PAGO ID FACTURACION PEDIDOS", "2", "ID de la forma de pago a utilizar para la facturación de pedidos", ClsEnumerados.Acceso.Configuraciones, "")
            ' The configured id, "2" by default, is looked up among the loaded payment methods; if
            ' none matches, FormaPago stays Nothing.
            FormaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = idFormaPago)
        End If

        clsPed.FacturarPedidos(lstPedidos, puntoVenta, FechaHoy, FormaPago, "NINGUNA", deposito, False, Nothing, "")
        Return clsPed.Factura
    End Function

    ''' <summary>
    ''' Returns Nothing when the payment dialog is cancelled; on OK the dialog's Tag must hold a
    ''' pago, whose Forma_pago is returned.
    ''' </summary>
    Public Function cargarFormaPago(fecha As Date, comprobante As String, PuntoVenta As pto_vta) As forma_pago
        cargarFormaPago = Nothing
        Dim ofrm As Form = loadForm(New FrmPago(Instancia, False, CalcularTotalPedido(), Nothing, fecha, True, Pedido.ClienteSucursal.Cliente, 1), False)
        With DirectCast(ofrm, FrmPago)
            .Conciliado = PuntoVenta.conciliado
            .ComprobanteFormaPago = comprobante
        End With
        ' A form that is an MDI child cannot be shown modally, so the parent is cleared before
        ' ShowDialog.
        ofrm.MdiParent = Nothing
        If ofrm.ShowDialog() = DialogResult.OK Then
            cargarFormaPago = DirectCast(ofrm.Tag, pago).Forma_pago
        End If
        ofrm.Dispose()
    End Function

    Private Function CalcularTotalPedido(Optional fechaCotizacion As DateTime = Nothing) As Decimal
        CalcularTotalPedido = 0D
        Dim totalFactura As Decimal = 0
        ' Only lines not marked "D" count toward the total.
        For Each l In Pedido.lst_Pedido_linea.Where(Function(pl) pl.EstadoFila <> "D").ToList
            totalFactura += l.v_SubTotal
        Next
        ' Rounded once on the sum, not per line, e.g. 10.005 becomes 10.01 with AwayFromZero.
        totalFactura = Math.Round(totalFactura, 2, MidpointRounding.AwayFromZero)
        CalcularTotalPedido = totalFactura
    End Function

    Public Function AsignarComprobante(factura As factura) As hoja_ruta_comprobante
        Dim hojaRutaComp As New hoja_ruta_comprobante
        ' The integer id is used as a Boolean: only a saved route sheet (nonzero id) gets a link;
        ' otherwise an empty, unsaved object is returned.
        If HojaRuta.id Then
            Try
                hojaRutaComp.hoja_ruta_id = HojaRuta.id
                hojaRutaComp.factura_id = factura.id
                hojaRutaComp.id = hojaRutaComp.Insert(Instancia.getConn, Instancia.getTrn)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If
        Return hojaRutaComp
    End Function

    ''' <summary>
    ''' The category list must not be Nothing even though its name says optional. With producto_id 0
    ''' an empty producto is passed to the lookup.
    ''' </summary>
    Public Function getLstPromocionLinea(aplicable As String, producto_id As Integer,
                                         cliente_categoria_id_opcional As List(Of cliente_cliente_cat),
                                         lista_precio_id As Integer,
                                         cant As Integer) As List(Of promocion_linea)
        Dim p As New producto
        If producto_id > 0 Then
            p.FillByproducto(producto_id, getConn)
        End If
        ' Duplicate category ids are removed before the lookup.
        Dim lstClCat = (From c In cliente_categoria_id_opcional Select c.cliente_categoria_id).Distinct.ToList
        Dim lst As List(Of promocion_linea) = promocion_linea.getLstPromocionLinea(aplicable, p, lstClCat, lista_precio_id, cant, 0, "", 0)
        Return lst
    End Function

    ''' <summary>
    ''' Recomputes the automatic promotion for one product. It totals that product's quantity, asks
    ''' for matching promotions, then splits the quantity between a plain product line and a
    ''' promotion line, or strips the promotion when none applies. All changes are flags and
    ''' quantities on lines in Pedido.lst_Pedido_linea, saved later by PersistirPedido.
    ''' </summary>
    Public Sub AgregarPromocionAutomatica(pedLin As pedido_linea, Optional ExluirPedidoLinea As Boolean = False)
        If Not pedLin Is Nothing Then
            If pedLin.producto_id = 0 Then
                Exit Sub
            End If
            ' Matching lines are the active, non-exchange lines of the same product that are not
            ' zero-price customer-invoice promotion lines.
            Dim lstPedidoLinea = Pedido.lst_Pedido_linea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso Not x.vEsCambio AndAlso x.producto_id > 0 AndAlso x.producto_id = pedLin.producto_id AndAlso Not x.vEsLineaPromoFacturaCliente).ToList

            ' pedLin's own quantity counts unless ExluirPedidoLinea is set, pedLin is an exchange
            ' line or it is marked "D"; the matching lines' quantities are added to it.
            Dim cantidadProducto As Decimal = If(ExluirPedidoLinea Or pedLin.vEsCambio Or pedLin.EstadoFila = "D", 0, pedLin.cantidad) + (From l In lstPedidoLinea Where Not l.vEsLineaPromoFacturaCliente Select l.cantidad).Sum
            Dim aplicableA As String = String.Join(",", {applicable_a.FACTURACLIENTE, applicable_a.FACTURALINEACLIENTE}.ToList)

            Dim lstPromocionLinea As List(Of promocion_linea) = getLstPromocionLinea(aplicableA, pedLin.producto_id, Pedido.ClienteSucursal.Cliente.lst_ClienteClienteCat, Pedido.ClienteSucursal.Cliente.lista_precio_id, cantidadProducto)

            ' An existing promotion line is recognised by vProductoIdAdic pointing at this
            ' product.
            Dim pedLinPromoAplicable As pedido_linea = Pedido.lst_Pedido_linea.Find(Function(x) x.EstadoFila <> "D" AndAlso Not x.vEsCambio AndAlso x.vProductoIdAdic = pedLin.producto_id)
            ' The plain line for this product is the first active non-exchange one without a
            ' promotion.
            Dim pedLinProductoSinPromo As pedido_linea = Pedido.lst_Pedido_linea.Find(Function(x) x.EstadoFila <> "D" AndAlso Not x.vEsCambio AndAlso x.promocion_linea_id = 0 AndAlso x.producto_id = pedLin.producto_id)

            Dim salirAgregarLinea As Boolean = False


            If lstPromocionLinea.Count > 0 Then
                ' Only the first promotion returned is applied.
                Dim promLin As promocion_linea = lstPromocionLinea.First
                Dim cantAux As Decimal = CantidadAgregar(promLin, cantidadProducto)

                ' The promotion takes cantAux units and the product line keeps the rest, e.g.
                ' quantity 7 with one promo unit for each 3 gives cantAux 2 and cantProducto 5.
                Dim cantProducto As Decimal = cantidadProducto - cantAux

                If promLin.vAplicableA(applicable_a.FACTURACLIENTE) Then
                    ' For customer-invoice promotions the product line keeps the full quantity,
                    ' since the promotion line only adds a zero-price discount.
                    cantProducto = cantidadProducto
                End If

                Dim descripcionAuxiliar As String = pedLin.descripcion

                If cantAux <> 0 Then
                    ' Here every unit goes to the promotion: pedLin itself becomes the promotion
                    ' line when none exists. Otherwise the same-product lines are marked "D";
                    ' since the existing promotion line carries the same producto_id, the loop
                    ' also marks it, so it is set back to "U" afterwards.
                    If cantProducto = 0 Then
                        'no hay linea de facturacion cliente, pero si la promo en el pedido
                        If pedLinPromoAplicable Is Nothing Then
                            pedLinPromoAplicable = pedLin
                        Else

                            If pedLin.EstadoFila = pedLinPromoAplicable.EstadoFila AndAlso pedLin.EstadoFila <> "N" Then
                                pedLin.EstadoFila = "D"
                                For Each pl In Pedido.lst_Pedido_linea.FindAll(Function(l As pedido_linea) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id)
                                    pl.EstadoFila = "D"
                                Next

                                pedLinPromoAplicable.EstadoFila = "U"

                            Else
                                For Each pl In Pedido.lst_Pedido_linea.FindAll(Function(l As pedido_linea) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id)
                                    pl.EstadoFila = "D"
                                Next
                                pedLinPromoAplicable.EstadoFila = "U"
                            End If
                        End If


                    Else

                        ' When there is no promotion line yet, or pedLin itself carries a
                        ' promotion, all same-product non-exchange lines are marked "D" and a
                        ' clone of pedLin with id 0 and state "N" is added so it is inserted as a
                        ' new row.
                        If pedLinPromoAplicable Is Nothing OrElse pedLin.promocion_linea_id <> 0 Then

                            For Each pl In Pedido.lst_Pedido_linea.FindAll(Function(l As pedido_linea) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id)
                                pl.EstadoFila = "D"
                            Next

                            pedLinPromoAplicable = DirectCast(pedLin.Clone, pedido_linea)
                            pedLinPromoAplicable.EstadoFila = "N"
                            pedLinPromoAplicable.id = 0

                            ' Stock movement is skipped on the clone when both the product line
                            ' and the promotion cover the whole quantity.
                            If cantProducto = cantidadProducto AndAlso cantAux = cantidadProducto Then
                                pedLinPromoAplicable.vExcluirMovStockAdic = True
                            End If

                            Pedido.lst_Pedido_linea.Add(pedLinPromoAplicable)

                            ' pedLin becomes "U" unless its state is "N" here; if pedLin is in the
                            ' order, the loop above has already marked it "D", so it ends as "U".
                            If pedLin.EstadoFila <> "N" Then
                                pedLin.EstadoFila = "U"
                            End If

                        End If
                        pedLin.cantidad = cantProducto

                    End If

                    ' The promotion line's description is the promotion text followed by the
                    ' product text.
                    pedLinPromoAplicable.cantidad = cantAux
                    pedLinPromoAplicable.descripcion = String.Format("{0} {1}", promLin.descripcion, pedLin.descripcion)
                    pedLinPromoAplicable.Promocion_linea = promLin
                    pedLinPromoAplicable.promocion_linea_id = promLin.id
                    pedLinPromoAplicable.vEsCambio = False
                    pedLinPromoAplicable.vProductoIdAdic = pedLin.producto_id

                    ' Percentage promotion on a customer invoice uses the unit price net of
                    ' pedLin's own discount, e.g. price 100, discount 20 over 4 units, 2 promo
                    ' units at 10% gives 95 * 2 * 10 / 100 = 19; otherwise it is 100 * 2 * 10 /
                    ' 100 = 20.
                    If promLin.tipo = "PORCENTAJE" Then
                        If promLin.vAplicableA(applicable_a.FACTURACLIENTE) Then
                            'li descuento aplicado
                            pedLinPromoAplicable.bonificacion = (((pedLin.precio - (pedLin.bonificacion / pedLin.cantidad)) * cantAux * promLin.descuento) / 100)
                        Else
                            pedLinPromoAplicable.bonificacion = (pedLin.precio * cantAux * promLin.descuento) / 100
                        End If
                        pedLinPromoAplicable.vAdicPorcPromocion = promLin.descuento
                    Else
                        ' Any other type gives a fixed amount per promo unit, e.g. 15 * 2 = 30.
                        pedLinPromoAplicable.bonificacion = promLin.descuento * cantAux
                        pedLinPromoAplicable.vAdicPorcPromocion = 0
                    End If

                    If promLin.vAplicableA(applicable_a.FACTURACLIENTE) Then
                        ' Customer-invoice promotion lines carry only the discount, and the
                        ' quantity totals above leave them out.
                        pedLinPromoAplicable.precio = 0
                        pedLinPromoAplicable.vEsLineaPromoFacturaCliente = True
                    Else
                        pedLinPromoAplicable.vEsLineaPromoFacturaCliente = False
                    End If

                    ' When a plain line exists and units remain, the remainder moves onto it and
                    ' pedLin is dropped unless it is an exchange. The promotion line's state is
                    ' saved and restored because it may be the same object as pedLin.
                    If Not pedLinProductoSinPromo Is Nothing AndAlso cantProducto > 0 Then
                        pedLinProductoSinPromo.cantidad = cantProducto

                        Dim aux_est As Char = pedLinPromoAplicable.EstadoFila
                        If Not pedLin.vEsCambio Then
                            pedLin.EstadoFila = "D"
                        End If
                        If Not pedLinPromoAplicable Is Nothing Then pedLinPromoAplicable.EstadoFila = aux_est
                        pedLinProductoSinPromo.EstadoFila = "U"
                    End If
                Else
                    salirAgregarLinea = True
                End If

            Else
                salirAgregarLinea = True
            End If
            ' When no promotion applies, an automatic promotion carried by pedLin is stripped back
            ' to a plain line; otherwise any separate promotion line found is marked "D".
            If salirAgregarLinea Then
                If pedLin.promocion_linea_id > 0 AndAlso pedLin.Promocion_linea.vAutomaticaAdic Then
                    pedLin.bonificacion = 0
                    pedLin.promocion_linea_id = 0
                    pedLin.Promocion_linea = Nothing
                    pedLin.vAdicPorcPromocion = 0
                Else
                    If Not pedLinPromoAplicable Is Nothing Then
                        pedLinPromoAplicable.EstadoFila = "D"
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns how many units the promotion covers: quantity divided by the "every" amount, times
    ''' the units given. A "given" amount of 0 counts as 1, and an "every" of 0 applies the
    ''' multiplier to the whole quantity.
    ''' </summary>
    Public Function CantidadAgregar(promLin As promocion_linea, cant As Decimal) As Decimal
        'PROMO AUTOMATICA PARA AGREGAR O NO LINEAS
        Dim cantPromocionAdic = promLin.vPLCantPromocionAdic
        If cantPromocionAdic = 0 Then cantPromocionAdic = 1

        If promLin.vPLCantCadaAdic <> 0 Then
            Dim div As Decimal = (cant / promLin.vPLCantCadaAdic)
            ' Fractions are kept only when both product-quantity parameters allow decimals and the
            ' promotion allows them, e.g. every 2 on quantity 5 gives 2.5, otherwise 2.
            If Not (Param_USA_PRODUCTO_CANTIDAD = "1" AndAlso Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI") OrElse Not promLin.vCantCadaDecimalAdic Then
                div = Math.Truncate(div)
            End If
            Return div * cantPromocionAdic
        Else
            Return cant * cantPromocionAdic
        End If
    End Function

    Friend Function GetPrefijoNroFactura(tipo As String, tipo_factura As String, ptoVta As pto_vta) As String
        ' Delegates to a fresh ClsVentaAgilProdCant that shares this fiscal object and takes the
        ' given invoice type.
        Dim clsfc As New ClsVentaAgilProdCant
        clsfc.iFiscal = iFiscal
        clsfc.Factura.tipo_factura = tipo_factura
        Return clsfc.GetPrefijoNroFactura(tipo, ptoVta)
    End Function

    ''' <summary>
    ''' Spreads each grouped amount to take out over the lines of the same customer branch, in list
    ''' order. Normal lines, exchange lines and 100% promotion lines draw from separate pending
    ''' amounts. Weight products are then switched to kilograms, and ModificarPedidosLineas applies
    ''' and saves the selections.
    ''' </summary>
    Public Sub ModificarPedidosLineasAgrupados()
        lstPedidosLineas = ProductoResumen.LstPedidoLineas
        'recorremos el listado de linea de pedidos agrupado
        For Each pedLinAux In lstPedidoLineaAuxiliar
            For Each pedidoLinea In lstPedidosLineas.FindAll(Function(x) x.Pedido.cliente_sucursal_id = pedLinAux.cliente_sucursal_id)

                If pedLinAux.vPedidoASacar > 0 AndAlso pedidoLinea.vAdicPorcPromocion <> 100 AndAlso Not pedidoLinea.vEsCambio Then
                    ' The pending amount shrinks as lines absorb it, e.g. 5 to take over lines of
                    ' 3 and 4 selects 3 and then 2.
                    calcularCantidadASacar(pedidoLinea.cantidad, pedLinAux.vPedidoASacar, pedidoLinea.v_CantidadSeleccionada)
                ElseIf pedLinAux.vCambioASacar > 0 AndAlso pedidoLinea.vEsCambio Then
                    calcularCantidadASacar(pedidoLinea.cantidad, pedLinAux.vCambioASacar, pedidoLinea.v_CantidadSeleccionada)
                ElseIf pedLinAux.vPromocionASacar > 0 AndAlso pedidoLinea.vAdicPorcPromocion = 100 Then
                    calcularCantidadASacar(pedidoLinea.cantidad, pedLinAux.vPromocionASacar, pedidoLinea.v_CantidadSeleccionada)
                End If

                ' The original unit count is kept in "bultos" before the quantity becomes the
                ' kilograms, and the price is recomputed for the branch's client.
                If pedLinAux.vMagnitud = "PESO" AndAlso pedLinAux.vKilogramos > 0 Then
                    If pedidoLinea.getAdicional("bultos").Length = 0 OrElse pedidoLinea.getAdicional("bultos") = 0 Then
                        pedidoLinea.setAdicional("bultos", pedidoLinea.cantidad)
                    End If
                    pedidoLinea.cantidad = pedLinAux.vKilogramos
                    pedidoLinea.precio = pedidoLinea.Producto.getPrecioVentaParaCLiente(Nothing, pedidoLinea.Pedido.ClienteSucursal.Cliente)
                End If
            Next
        Next
        ModificarPedidosLineas()
    End Sub

    ''' <summary>
    ''' Each line with a selected quantity is logged and then reduced and updated, or deleted when
    ''' nothing would remain. Unselected weight lines that still have bultos and a positive quantity
    ''' are updated so their kilogram changes are saved.
    ''' </summary>
    Public Sub ModificarPedidosLineas()
        Try
            For Each linea In lstPedidosLineas
                'si se selecciono una cantidad
                If linea.v_CantidadSeleccionada > 0 Then
                    If linea.Producto.magnitud = "PESO" Then
                        ' A weight line that is being taken out has its stored unit count reset to
                        ' 0.
                        linea.setAdicional("bultos", 0D)
                    End If
                    Dim log As New log
                    ' The log category is looked up by its exact description and must exist, since
                    ' its id is read next.
                    log.Log_categoria = ClsEnumerados.Instancia.lstLogCategoria.Find(Function(x) x.descripcion.Equals("MODIFICACION PEDIDO LINEA POR PRODUCTO"))
                    log.log_categoria_id = log.Log_categoria.id
                    log.fechahora = Instancia.FechaHora
                    log.Usuario = Instancia.Usuario
                    log.usuario_id = Instancia.Usuario.id
                    log.log = ""
                    log.log = "Cantidad anterior: " & linea.cantidad

                    'luego calculamos la cantidad nueva, si es mayor a 0 entocnes actualizamos el registro
                    If linea.cantidad > linea.v_CantidadSeleccionada Then
                        log.tabla = "pedido_linea"
                        log.clave = linea.id
                        log.log &= " - Cantidad nueva: " & linea.cantidad - linea.v_CantidadSeleccionada

                        linea.EstadoFila = "U"

                        ' A text promotion line keeps a proportional discount, worked out before
                        ' the quantity changes, e.g. discount 30 on 3 units with 1 taken gives 30
                        ' / 3 * 2 = 20.
                        If linea.producto_id = 0 And linea.promocion_linea_id > 0 Then
                            'si es texto entonces restamos el importe
                            linea.bonificacion = Math.Round((linea.bonificacion / linea.cantidad) * (linea.cantidad - linea.v_CantidadSeleccionada), 2, MidpointRounding.AwayFromZero)
                        End If

                        linea.cantidad = linea.cantidad - linea.v_CantidadSeleccionada

                        linea.Update(Me.getConn, Me.gettrn)
                    Else
                        'si no queda cantidad entonces eliminamos la linea
                        log.tabla = "pedido"
                        log.clave = linea.pedido_id
                        log.log &= " - Linea eliminada: " & linea.descripcion

                        linea.EstadoFila = "D"
                        ' Taking the whole quantity or more deletes the line, and the log entry is
                        ' keyed on the order rather than the line.
                        linea.Delete(Me.getConn, Me.gettrn)
                    End If
                    log.Insert(getConn, gettrn)

                Else
                    'si la cantidad es 0, salteamos el check point
                    'Ahora mira si vino de pedidos con cantidad seleccionado en 0 y si estaba en modificar pedido
                    If linea.Producto.magnitud = "PESO" Then
                        If (linea.getAdicional("bultos").Length <> 0 AndAlso linea.getAdicional("bultos") > 0) And linea.cantidad > 0 Then
                            linea.Update(Me.getConn, Me.gettrn)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If the line holds less than the pending amount, the whole line is taken and the shortfall
    ''' stays pending; otherwise the pending amount is taken and set to 0. Both ByRef arguments are
    ''' written back to the caller's values.
    ''' </summary>
    Private Sub calcularCantidadASacar(cantidadTotal As Integer, ByRef cantidadASacar As Integer, ByRef sacar As Integer)
        Dim dif As Integer = 0
        dif = cantidadTotal - cantidadASacar
        If dif < 0 Then 'significa que hay que tomar la cantidad total del pedido lineo
            sacar = cantidadTotal
            cantidadASacar = Math.Abs(dif)
        Else 'significa que con lo del pedido linea le alcanza
            sacar = cantidadASacar
            cantidadASacar = 0
        End If
    End Sub

    ''' <summary>
    ''' The log entry is written first, then the lines, then the header; lines are deleted whatever
    ''' their EstadoFila.
    ''' </summary>
    Public Sub EliminarPedido()
        With Pedido
            Dim log_Descripcion As String = "ELIMINACION FACTURA " & .nro & ". Fecha: " & .fechahora & ". Entidad: " & .ClienteSucursal.vClienteApeyNom & ". Importe: $" & .vTotalPedido
            Dim log As New log("ELIMINACION PEDIDO", "pedido", .id, log_Descripcion)
            log.Insert(getConn, gettrn)
            For Each pl In Pedido.lst_Pedido_linea
                pl.Delete(getConn, gettrn)
            Next
            .Delete(Instancia.getConn, Instancia.getTrn)
        End With

    End Sub

    Friend Function ModificarImporte(pl As pedido_linea) As Boolean
        If Not pl Is Nothing Then
            ' Asks for a decimal amount, starting from the current price.
            Dim frm As New FrmIngresar(String.Format("Indique el Importe para: {0}", pl.descripcion), "Importe", pl.precio, "D"c, 0D, True, False)
            ClsEstilo.AplicarEstilo(frm, Instancia)
            If frm.ShowDialog() = DialogResult.OK Then
                Dim valor = frm.Tag
                ' The first order line with the same producto_id must exist, since its price is
                ' set directly; when it is pl itself both assignments hit the same line.
                Pedido.lst_Pedido_linea.Find(Function(x) x.producto_id = pl.producto_id).precio = CDec(valor)
                pl.precio = CDec(valor)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The progress bar is closed on every path, including errors, which only show a generic
    ''' message.
    ''' </summary>
    Public Sub ImprimirPedidos(lstPedidos As List(Of pedido))
        Dim frmProgreso As New Form
        Try
            frmProgreso = CargarBarraDeProgreso("IMPRIMIENDO PEDIDOS")
            'Preguntamos si hay listado de pedidos


            If lstPedidos.Count > 0 Then
                'si hay mostramos el form del report viewer
                Dim frm As New FrmConsultaReports

                Dim verBotonImpresionPedido As String = parametro.GetValor("VER BOTON IMPRESION PEDIDO", "1", "1=Ver el boton, 0=No ver el boton", ClsEnumerados.Acceso.Usuario, "PEDIDO")
                ' A parameter value of "0" hides printing and export in the viewer.
                If IsNumeric(verBotonImpresionPedido) AndAlso (verBotonImpresionPedido = "0") Then
                    frm.ReportViewer1.ShowPrintButton = False
                    frm.ReportViewer1.ShowExportButton = False
                End If

                ' Declared as Object, so the CargarDatos call below is resolved at run time.
                Dim Reporte = Nothing
                Dim repo As String = Param_REPORTE_COMPROBANTE_PEDIDO
                If Not String.IsNullOrWhiteSpace(repo) Then
                    ' Only "rptPedidoDuplicado" is recognised; any other configured name shows a
                    ' message and stops, and an empty setting uses rptPedidoCliente.
                    Select Case repo
                        Case "rptPedidoDuplicado"
                            Dim rptPedCli As New rptPedidoDuplicado
                            rptPedCli.CargarDatos(lstPedidos, Nothing, True, False)
                            Reporte = rptPedCli
                            Exit Select
                        Case Else
                            MessageBox.Show(String.Format("No se encontró el reporte {0} configurado", repo.ToUpper))
                            CerrarBarraDeProgreso(frmProgreso)
                            Exit Sub
                    End Select
                Else
                    'asignamos la seleccion del combo al reporte factura
                    Reporte = New rptPedidoCliente
                    Reporte.CargarDatos(lstPedidos)
                End If


                frm.ReportViewer1.Report = Reporte

                frm.ReportViewer1.RefreshReport()
                CerrarBarraDeProgreso(frmProgreso)
                frm.ShowDialog()
            Else
                CerrarBarraDeProgreso(frmProgreso)
            End If

        Catch ex As Exception
            MessageBox.Show("Ocurrio un error al intentar imprimir algun Pedido")
            CerrarBarraDeProgreso(frmProgreso)
        End Try

    End Sub

    ''' <summary>
    ''' Only a perception agent gets entries: one per perception matching the client's iibb, each
    ''' taking its rate as a percentage of a VAT-free base. No rounding is applied.
    ''' </summary>
    Public Function RecalcularImpuestos(pedido As pedido) As List(Of factura_impuesto)
        lstFacturaImpuestosAux = New List(Of factura_impuesto)
        If Param_ES_AGENTE_DE_PERCEPCION Then
            Dim lstPerc As List(Of percepcion) = ClsEnumerados.Instancia.lstPercepciones
            Dim lstPercAgente As List(Of percepcion) = lstPerc.FindAll(Function(x) x.iibb = pedido.ClienteSucursal.Cliente.iibb)

            If Not lstPercAgente Is Nothing AndAlso lstPercAgente.Any Then
                For Each perc In lstPercAgente
                    'Calculamos el monto para la percepcion de cada linea
                    Dim importeGravado As Decimal = 0

                    Dim importe_item As Decimal
                    If perc.rubro_id > 0 Then
                        ' A rubro-specific perception only counts product lines of that rubro;
                        ' each subtotal is taken net of VAT, e.g. 121 at 21% gives 100.
                        importeGravado = pedido.lst_Pedido_linea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id > 0 AndAlso x.Producto.rubro_id > 0 AndAlso x.Producto.rubro_id = perc.rubro_id).Sum(Function(l) (l.v_SubTotal / (1 + (l.iva / 100))))
                        importe_item = ((perc.Impuesto.valor * importeGravado) / 100)
                    Else
                        importeGravado = pedido.lst_Pedido_linea.Where(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.v_SubTotal / (1 + (x.iva / 100))) 'calculamos el importe sobre el que se aplica la percepcion
                        ' With a rate of 3 on a base of 100 the entry amount is 3.
                        importe_item = ((perc.Impuesto.valor * importeGravado) / 100)
                    End If

                    Dim factImp As New factura_impuesto
                    factImp.impuesto_id = perc.impuesto_id
                    factImp.importe = importe_item
                    lstFacturaImpuestosAux.Add(factImp)
                Next
            End If
        End If
        Return lstFacturaImpuestosAux
    End Function

End Class
