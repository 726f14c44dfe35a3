' Holds the order being edited, with its current line, client, zone and route sheet, and drives
' the work on it: finding clients and sale products, copying quote lines, saving or deleting
' through the session connection and transaction, invoicing, printing and perception taxes.
' Promotions come in through AgregarPromocionAutomatica. It first asks the web calculation through
' AgregarPromocionesDesdeLaWeb, and it falls back to the local promotion-line rules when that path
' is off or returns False. Grouped quantity reductions go through ModificarPedidosLineasAgrupados,
' which fills the selected quantities that ModificarPedidosLineas then writes. Option Compare Text
' makes string comparisons such as EstadoFila = "D" or Select Case on it case-insensitive.
Option Compare Text

Imports modEntities
Imports System.Drawing.Text
Imports modFiscal
Imports MySql.Data.MySqlClient
Imports Telerik.ReportViewer.WinForms
Imports modReportes
Imports modFunciones
Imports modEstilos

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
    ''' The fiscal logic exposed by iFiscal lives on this instance, so assigning a new ClsV also
    ''' changes what iFiscal returns.
    ''' </summary>
    Public ClsV As New ClsFacturaVta
    Private _productoResumen As ProductoResumen
    Private _lstPedidoLineaAuxiliar As List(Of PedidoLineaAuxiliar)
    Private _lstPedidosLineas As List(Of pedido_linea)
    Public lstFacturaImpuestosAux As New List(Of factura_impuesto)
    Private _lstClienteSuc As List(Of cliente_sucursal)
    Private _lstPedidosIguales As List(Of pedido)
    Private _lstPedido As List(Of pedido)
    ''' <summary>
    ''' Once set, the warning that the web promotion calculation failed is not shown again for the
    ''' life of this instance.
    ''' </summary>
    Private _avisoWebCaida As Boolean
    ''' <summary>
    ''' Notices already shown from the web promotion result; HashSet.Add returns False for a repeat,
    ''' which is how repeats are filtered out.
    ''' </summary>
    Private _avisosPromoWebMostrados As New HashSet(Of String)


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Like the other entity and list properties here, the getter creates an empty object on first
    ''' read, so it never returns Nothing; assigning Nothing only makes the next read create a fresh
    ''' one.
    ''' </summary>
    Public Property HojaRuta As hoja_ruta
        Get
            If _HojaRuta Is Nothing Then _HojaRuta = New hoja_ruta
            Return _HojaRuta
        End Get
        Set(ByVal value As hoja_ruta)
            _HojaRuta = value
        End Set
    End Property

    Public Property Zona As zona
        Get
            If _Zona Is Nothing Then _Zona = New zona
            Return _Zona
        End Get
        Set(ByVal value As zona)
            _Zona = value
        End Set
    End Property
    Public Property Pedido As pedido
        Get
            If _Pedido Is Nothing Then _Pedido = New pedido
            Return _Pedido
        End Get
        Set(ByVal value As pedido)
            _Pedido = value
        End Set
    End Property

    Public Property PedidoLinea As pedido_linea
        Get
            If _PedidoLinea Is Nothing Then _PedidoLinea = New pedido_linea
            Return _PedidoLinea
        End Get
        Set(ByVal value As pedido_linea)
            _PedidoLinea = value
        End Set
    End Property
    Public Property PromocionLinea As promocion_linea
        Get
            If _PromocionLinea Is Nothing Then _PromocionLinea = New promocion_linea
            Return _PromocionLinea
        End Get
        Set(ByVal value As promocion_linea)
            _PromocionLinea = value
        End Set
    End Property

    Public Property Cliente As cliente
        Get
            If _Cliente Is Nothing Then _Cliente = New cliente
            Return _Cliente
        End Get
        Set(ByVal value As cliente)
            _Cliente = value
        End Set
    End Property

    Public Property ClienteSucursal As cliente_sucursal
        Get
            If _ClienteSucursal Is Nothing Then _ClienteSucursal = New cliente_sucursal
            Return _ClienteSucursal
        End Get
        Set(ByVal value As cliente_sucursal)
            _ClienteSucursal = value
        End Set
    End Property

    Public Property lstClienteSuc As List(Of cliente_sucursal)
        Get
            If _lstClienteSuc Is Nothing Then _lstClienteSuc = New List(Of cliente_sucursal)
            Return _lstClienteSuc
        End Get
        Set(value As List(Of cliente_sucursal))
            _lstClienteSuc = value
        End Set
    End Property

    Public Property lstPedidosIguales As List(Of pedido)
        Get
            If _lstPedidosIguales Is Nothing Then _lstPedidosIguales = New List(Of pedido)
            Return _lstPedidosIguales
        End Get
        Set(value As List(Of pedido))
            _lstPedidosIguales = value
        End Set
    End Property


    Public Property lstPedido As List(Of pedido)
        Get
            If _lstPedido Is Nothing Then _lstPedido = New List(Of pedido)
            Return _lstPedido
        End Get
        Set(value As List(Of pedido))
            _lstPedido = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read from the enumerated rubros whose adicional "es_venta" is "1"; the list
    ''' created first is replaced by the FindAll result.
    ''' </summary>
    Public ReadOnly Property lstRubrosVenta() As List(Of rubro)
        Get
            Dim lst As New List(Of rubro)
            lst = ClsEnumerados.Instancia.lst_Rubro.FindAll(Function(x) x.hasAdicional("es_venta", "1"))
            Return lst
        End Get
    End Property

    Public Property ProductoResumen() As ProductoResumen
        Get
            If _productoResumen Is Nothing Then _productoResumen = New ProductoResumen
            Return _productoResumen
        End Get
        Set(ByVal value As ProductoResumen)
            _productoResumen = value
        End Set
    End Property

    ''' <summary> En esta propiedad se encuentra toda la logica fiscal de la APP </summary>
    Public Property iFiscal As ClsFiscal
        Get
            Return ClsV.iFiscal
        End Get
        Set(ByVal value As ClsFiscal)
            ClsV.iFiscal = value
        End Set
    End Property

    Public Property lstPedidoLineaAuxiliar() As List(Of PedidoLineaAuxiliar)
        Get
            If _lstPedidoLineaAuxiliar Is Nothing Then _lstPedidoLineaAuxiliar = New List(Of PedidoLineaAuxiliar)
            Return _lstPedidoLineaAuxiliar
        End Get
        Set(ByVal value As List(Of PedidoLineaAuxiliar))
            _lstPedidoLineaAuxiliar = value
        End Set
    End Property
    Public Property lstPedidosLineas() As List(Of pedido_linea)
        Get
            If _lstPedidosLineas Is Nothing Then _lstPedidosLineas = New List(Of pedido_linea)
            Return _lstPedidosLineas
        End Get
        Set(ByVal value As List(Of pedido_linea))
            _lstPedidosLineas = value
        End Set
    End Property

    ''' <summary>
    ''' Fills lstClienteSuc for the current zone. When the zone has branches, their clients and
    ''' entities are loaded in two bulk queries and attached, inactive ones are dropped, and the
    ''' name and code filters run in memory. The id 0 "TODAS" zone searches the database instead.
    ''' Any other zone leaves lstClienteSuc as it was. cod is read with .Length, so it must not be
    ''' Nothing.
    ''' </summary>
    Public Sub CargarListaClienteSuc(ByVal ayn As String, ByVal cod As String)

        Dim lstCliente As List(Of cliente)
        Dim lstEntidad As List(Of entidad)

        ' Commas count as separators and repeated spaces collapse, so "Perez,  Juan" gives the
        ' words Perez and Juan and ayn becomes "Perez Juan".
        Dim lstPalabras = If(ayn, "").Replace(",", " ").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        ayn = String.Join(" ", lstPalabras)
        If Zona.lstClienteSucursal.Any() Then

            lstCliente = cliente.FillListByEntidadIdsCliente((From x In Zona.lstClienteSucursal Select x.cliente_id).ToList, getConn, False)
            lstEntidad = entidad.FillListByEntidadIds((From x In lstCliente Select x.entidad_id).Distinct.ToList, getConn)
            ' Each branch's client and each client's entity are expected to be in the bulk
            ' results, since the next line reads cs.Cliente.Entidad directly.
            For Each cs In Zona.lstClienteSucursal
                cs.Cliente = lstCliente.Find(Function(x) x.id = cs.cliente_id)
                cs.Cliente.Entidad = lstEntidad.Find(Function(x) x.id = cs.Cliente.entidad_id)
            Next
            ' Keeps a branch only if the branch, its client and the client's entity are all not
            ' marked as dropped.
            lstClienteSuc = Zona.lstClienteSucursal.FindAll(Function(x) x.vBaja = False AndAlso x.Cliente.vBaja = False AndAlso x.Cliente.Entidad.baja = False)


            ' Each word is matched on its own, lower-cased, in any order, so "juan per" matches
            ' "PEREZ JUAN".
            If ayn.Length > 0 Then lstClienteSuc = (From cs In lstClienteSuc
                                                  Where lstPalabras.All(Function(p) cs.vClienteAyN.ToLower.Contains(p.ToLower))
                                                  Select cs).ToList

            ' The code filter is an exact match after trimming and lower-casing, not a partial
            ' one.
            If cod.Length > 0 Then lstClienteSuc = (From cs In lstClienteSuc
                                                  Where cs.vClienteCodigo.Trim.ToLower.Equals(cod.Trim.ToLower)
                                                  Select cs).ToList
        ElseIf Zona.id = 0 AndAlso Zona.nombre = "TODAS" Then

            lstClienteSuc = cliente_sucursal.FillListByStrAyNLegajo(ayn, cod, False)
        End If

    End Sub

    ''' <summary>
    ''' Loads the product for PedidoLinea by code. With stock checking on, the product is assigned
    ''' only when exactly one product with stock matches; zero or several matches leave
    ''' PedidoLinea.Producto unchanged. Otherwise the search is limited to sale rubros, passed as a
    ''' comma list of ids such as "3,7,12".
    ''' </summary>
    Public Sub BuscarProductosVenta(ByVal codigo As String)
        Dim lstIdRubro = rubro.GetListaIdRubros(lstRubrosVenta)
        Dim idRubro As String = String.Join(",", lstIdRubro)
        Dim lstProducto As New List(Of producto)
        If cfg_Configuracion.Param_VERIFICA_STOCK_PEDIDO Then
            With ClsVariablesSesion.Instancia
                lstProducto = producto.FillListConStock(.getConn, Nothing, "", codigo)
            End With

            If lstProducto IsNot Nothing AndAlso lstProducto.Any AndAlso lstProducto.Count = 1 Then
                PedidoLinea.Producto = lstProducto.First
                Exit Sub
            End If
        Else
            PedidoLinea.Producto.FillByProductoVenta(codigo, idRubro, getConn)
        End If
    End Sub

    ''' <summary>
    ''' Appends the quote's lines to the order as new lines ("N"). Lines with neither a product nor
    ''' a promotion line are skipped. Numbering continues from the current count: with 3 lines
    ''' already present, the first added line gets vOrdenAdic 4.
    ''' </summary>
    Public Sub CargarLineasPedidoFromPresupuesto(Presupuesto As presupuesto)
        Dim _nueva As pedido_linea
        Dim orden As Integer = Pedido.lst_Pedido_linea.Count
        For Each item In Presupuesto.lstPresupuestoLinea
                If item.producto_id > 0 Or item.promocion_linea_id > 0 Then
                    _nueva = New pedido_linea
                    With _nueva
                        .EstadoFila = "N"
                        .producto_id = item.producto_id
                        .promocion_linea_id = item.promocion_linea_id
                        .cantidad = item.cantidad
                        .descripcion = item.descripcion
                        .precio = item.precio
                        If .producto_id > 0 Then
                            .iva = item.Producto.vIva
                            .setAdicional("cod_bar", .Producto.cod_bar)
                        Else
                            ' Promotion-only lines have no product to take the VAT rate from, so
                            ' they get 21.
                            .iva = 21
                        End If
                        .bonificacion = item.descuento
                        ' For percentage promotions, the quote's discount amount is turned back
                        ' into a percent: price 100, quantity 2 and discount 30 give 30*100/200 =
                        ' 15. Amount promotions store 0, and a zero total leaves the value
                        ' untouched.
                        If (.promocion_linea_id > 0 AndAlso .producto_id > 0) Then
                            If .Promocion_linea.tipo = "IMPORTE" Then
                                .vAdicPorcPromocion = 0
                            Else
                                Dim totalPromoEnPesos = .precio * .cantidad
                                If totalPromoEnPesos <> 0 Then
                                    Dim desc = ((.bonificacion * 100) / totalPromoEnPesos)
                                    .vAdicPorcPromocion = Math.Round(desc)
                                End If
                            End If
                        End If
                        .moneda_id = item.moneda_id
                        orden += 1
                        .vOrdenAdic = orden
                    End With
                    Pedido.lst_Pedido_linea.Add(_nueva)
                End If
            Next
    End Sub

    ''' <summary>
    ''' Pending (not invoiced) orders are all loaded and then filtered in memory to the given
    ''' branch.
    ''' </summary>
    Public Sub CargarPedidosIguales(ByVal ClienteSucursal As cliente_sucursal)
        lstPedidosIguales = pedido.FillListNoFacturados(getConn, 0, 0).Where(Function(p) p.cliente_sucursal_id = ClienteSucursal.id).ToList()
    End Sub

    Public Sub CargarPedidosPendientes()
        lstPedido = (From p In pedido.FillListNoFacturados(getConn, 0, 0) Select p).ToList
    End Sub
    ''' <summary>
    ''' cliente must not be Nothing, since its id is read for the filter.
    ''' </summary>
    Public Sub CargarPedidos(ByVal desde As Date, ByVal hasta As Date, ByVal cliente As cliente, ByVal sucId As Integer, ByVal lstEstados As List(Of String))
        lstPedido = (From p In pedido.FillListByFiltrer(desde, hasta, sucId, 0, cliente.id, lstEstados) Select p).ToList
    End Sub

    ''' <summary>
    ''' Writes the order and its lines inside the session transaction from getConn and gettrn;
    ''' nothing here commits or rolls back. An order marked "D" deletes its lines and then itself.
    ''' Otherwise a new order (id 0) is stamped with time, user and branch and inserted, while an
    ''' existing order is updated only when marked "U".
    ''' </summary>
    Public Function PersistirPedido() As Boolean
        Try
            With Pedido
                Select Case .EstadoFila
                    Case "D"
                        ' Lines are removed before the header, so no line row is left for a
                        ' deleted order.
                        For Each pl In .lst_Pedido_linea
                            pl.Delete(getConn, gettrn)
                        Next

                        .Delete(getConn, gettrn)
                        Return True

                    Case Else
                        If .id = 0 Then
                            .fechahora = ClsMain.FechaHora
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                            .Insert(getConn, gettrn)
                        Else

                            Select Case .EstadoFila
                                Case "U"
                                    Pedido.Update(getConn, gettrn)

                            End Select
                        End If

                        For Each pl In .lst_Pedido_linea
                            Select Case pl.EstadoFila
                                Case "D"
                                    pl.Delete(getConn, gettrn)
                                Case Else
                                    ' New lines take the order id, which is only known after the
                                    ' header insert above when the order is new.
                                    If pl.id = 0 Then
                                        pl.pedido_id = .id
                                        pl.Insert(getConn, gettrn)
                                    Else
                                        ' Existing lines are written only when the order header is
                                        ' marked "U"; the line's own state is checked only for
                                        ' "D".
                                        Select Case .EstadoFila
                                            Case "U"
                                                pl.Update(getConn, gettrn)
                                        End Select
                                    End If
                            End Select
                        Next

                End Select
            End With
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Invoices a single order through a separate ClsFacturaVta, not ClsV, and returns the invoice
    ''' it builds. When FormaPago is not passed, the payment method comes from a parameter whose
    ''' default id is "2". The deposit comes from a per-branch parameter whose default is the first
    ''' deposit of the branch list.
    ''' </summary>
    Public Function GenerarFactura(ByVal pedido As pedido, Optional ByVal FormaPago As forma_pago = Nothing, Optional ByVal puntoVenta As pto_vta = Nothing) As factura
        Dim _ClsFactura As New ClsFacturaVta
        Dim _factura As New factura
        Dim lstPedidos As New List(Of pedido)
        lstPedidos.Add(pedido)

        Dim predeter = parametro.GetValor("DEPOSITO POR DEFECTO", ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString,
        "Deposito predeterminado de la sucursal cuando no se selecciona un deposito, por ejemplo al momento de factura un pedido como una factura directa.", ClsVariablesSesion.Instancia.Sucursal.id)
        'Forma de pago
        If IsNothing(FormaPago) Then
            Dim fomaPagoId As String = ""
            fomaPagoId = parametro.GetValor("FORMA DE PAGO ID FACTURACION PEDIDOS", "2", "ID de la forma de pago a utilizar para la facturación de pedidos", ClsEnumerados.Acceso.SUPER_USUARIO_Lectura, "")
            FormaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = fomaPagoId)
        End If
        _ClsFactura.FacturarPedidos(lstPedidos, puntoVenta, FechaHoy, FormaPago, "NINGUNA", predeter, False, Nothing, "")

        Return _ClsFactura.Factura
    End Function

    ''' <summary>
    ''' Opens the payment form for the order total and returns the payment method from the pago in
    ''' the form's Tag, or Nothing if the dialog is not closed with OK.
    ''' </summary>
    Public Function cargarFormaPago(ByVal fecha As Date, ByVal comprobante As String, ByVal PuntoVenta As pto_vta) As forma_pago

        Dim Total As Decimal = CalcularTotalPedido()

        Dim _forma_pago As forma_pago = Nothing
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modTesoreria.FrmPago(ClsVariablesSesion.Instancia, False, Total, Nothing, fecha, True, Pedido.ClienteSucursal.Cliente, 1), False)
        Dim frmPago As modTesoreria.FrmPago = frm
        frmPago.Conciliado = PuntoVenta.conciliado
        frmPago.ComprobanteFormaPago = comprobante
        frm.MdiParent = Nothing
        If (frm.ShowDialog() = DialogResult.OK) Then
            _forma_pago = CType(frm.Tag, pago).Forma_pago
        End If
        frm.Dispose()

        Return _forma_pago
    End Function

    ''' <summary>
    ''' Sums v_SubTotal over lines not marked "D" and rounds to 2 decimals away from zero, so 10.125
    ''' becomes 10.13.
    ''' </summary>
    Private Function CalcularTotalPedido(Optional ByVal fechaCotizacion As Date = Nothing) As Decimal
        CalcularTotalPedido = 0
        For Each pl As pedido_linea In Pedido.lst_Pedido_linea.Where(Function(x) Not x.EstadoFila = "D").ToList()
            CalcularTotalPedido += pl.v_SubTotal
        Next
        CalcularTotalPedido = Math.Round((CalcularTotalPedido), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Links the invoice to the current route sheet only when HojaRuta.id is non-zero. Otherwise it
    ''' returns an unsaved object with no ids set.
    ''' </summary>
    Public Function AsignarComprobante(factura As factura) As hoja_ruta_comprobante
        Dim hr_comp As New hoja_ruta_comprobante
        If HojaRuta.id Then
            Try
                hr_comp.hoja_ruta_id = HojaRuta.id
                hr_comp.factura_id = factura.id
                hr_comp.id = hr_comp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End If
        Return hr_comp
    End Function

    ''' <summary>
    ''' An id of 0 or less leaves the product empty. The client categories are reduced to distinct
    ''' ids before the promotion lookup, and the remaining lookup arguments are fixed at 0, "" and
    ''' 0.
    ''' </summary>
    Public Function getLstPromocionLinea(aplicable As String, producto_id As Integer, cliente_categoria_id_opcional As List(Of cliente_cliente_cat), lista_precio_id As Integer, cant As Integer) As List(Of promocion_linea)
        Dim Producto As New producto
        If producto_id > 0 Then Producto.FillByproducto(producto_id, getConn)
        Dim lstClienteCategoriaId As List(Of Integer) = (From x In cliente_categoria_id_opcional
                                                         Select x.cliente_categoria_id).Distinct.ToList()
        Return promocion_linea.getLstPromocionLinea(aplicable, Producto, lstClienteCategoriaId, lista_precio_id, cant, 0, "", 0)
    End Function

    ''' <summary>
    ''' Recomputes the automatic promotion for the product of pedLin. The web calculation is tried
    ''' first for product lines; if it is off or returns False, the local rule below runs. The local
    ''' rule picks the first promotion applicable to "FACTURA CLIENTE" or "FACTURA LINEA CLIENTE"
    ''' for the total quantity of that product, then splits the quantity between a normal line and a
    ''' promotion line by setting their EstadoFila values. ExluirPedidoLinea leaves pedLin's own
    ''' quantity out of that total.
    ''' </summary>
    Public Sub AgregarPromocionAutomatica(ByVal pedLin As pedido_linea, Optional ByVal ExluirPedidoLinea As Boolean = False)

        If pedLin IsNot Nothing AndAlso pedLin.producto_id > 0 AndAlso ClsPromocionesWeb.CalcularEnLaWeb AndAlso AgregarPromocionesDesdeLaWeb(pedLin, ExluirPedidoLinea) Then
            Return
        End If

        If pedLin IsNot Nothing AndAlso pedLin.producto_id Then
            Dim lstPedLin = Pedido.lst_Pedido_linea.FindAll(Function(x) x IsNot pedLin AndAlso x.EstadoFila <> "D" AndAlso x.vEsCambio = False AndAlso x.producto_id > 0 AndAlso x.producto_id = pedLin.producto_id AndAlso Not x.vEsLineaPromoFacturaCliente).ToList
            ' The line's own quantity is left out when it is excluded, an exchange or marked for
            ' deletion.
            Dim cantNueva As Decimal = If(ExluirPedidoLinea Or pedLin.vEsCambio Or pedLin.EstadoFila = "D", 0, pedLin.cantidad)
            ' The total is this line plus the other live, non-exchange lines of the same product:
            ' a new line of 4 with an existing line of 2 gives 6.
            Dim cantidad = cantNueva + (lstPedLin.FindAll(Function(l) l.vEsLineaPromoFacturaCliente = False).Sum(Function(x) x.cantidad))
            Dim lstAplicable = {"FACTURA CLIENTE", "FACTURA LINEA CLIENTE"}
            Dim aplicableStr As String = String.Join(",", lstAplicable.ToList)
            Dim lstPromocionLinea = getLstPromocionLinea(aplicableStr, pedLin.producto_id, Pedido.ClienteSucursal.Cliente.lst_ClienteClienteCat, Pedido.ClienteSucursal.Cliente.lista_precio_id, cantidad)
            ' pedLinP is the promotion line already generated for this product (vProductoIdAdic),
            ' and pedLinT is the first plain, promotion-free line of it, which can be pedLin
            ' itself.
            Dim pedLinP = Pedido.lst_Pedido_linea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vEsCambio = False AndAlso x.vProductoIdAdic > 0 AndAlso x.vProductoIdAdic = pedLin.producto_id)
            Dim pedLinT = Pedido.lst_Pedido_linea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vEsCambio = False AndAlso x.promocion_linea_id = 0 AndAlso x.producto_id > 0 AndAlso x.producto_id = pedLin.producto_id)
            Dim sinPromo As Boolean = False
            If lstPromocionLinea.Count > 0 Then
                Dim promocionLinea = lstPromocionLinea.First
                ' With the promotion "every 3 gives 1", a quantity of 7 yields 2 promotion units
                ' and a remainder of 5. For "FACTURA CLIENTE" the remainder stays 7, because the
                ' promotion line is added on top at price 0.
                Dim cantidadPromo = CantidadAgregar(promocionLinea, cantidad)
                Dim cantidadRestante = cantidad - cantidadPromo
                If (promocionLinea.vAplicableA("FACTURA CLIENTE")) Then
                    cantidadRestante = cantidad
                End If
                Dim descripcion = pedLin.descripcion
                If cantidadPromo <> 0 Then
                    ' The whole quantity is promotion. pedLin becomes the promotion line when
                    ' there is none; otherwise the existing one is kept and every line of the
                    ' product is marked deleted.
                    If (cantidadRestante = 0) Then
                        If (pedLinP Is Nothing) Then
                            pedLinP = pedLin
                        Else
                            If (pedLin.EstadoFila = pedLinP.EstadoFila AndAlso pedLin.EstadoFila <> "N") Then
                                pedLin.EstadoFila = "D"
                                Dim lstPedLinP As List(Of pedido_linea) = Pedido.lst_Pedido_linea.FindAll(Function(l) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id).ToList
                                For Each lpp In lstPedLinP
                                    lpp.EstadoFila = "D"
                                Next
                                ' The loop above also marks pedLinP, which has the same product,
                                ' so it is put back to "U" here.
                                pedLinP.EstadoFila = "U"
                            Else
                                Dim _pedLinT As List(Of pedido_linea) = Pedido.lst_Pedido_linea.FindAll(Function(l) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id).ToList
                                For Each l In _pedLinT
                                    l.EstadoFila = "D"
                                Next
                                pedLinP.EstadoFila = "U"
                            End If
                        End If
                    Else
                        ' A new promotion line is cloned from pedLin when there is none yet or
                        ' pedLin itself carries a promotion. The loop also marks pedLin "D", so a
                        ' pedLin that is not new goes back to "U", and pedLin then keeps only the
                        ' remainder.
                        If (pedLinP Is Nothing Or Not pedLin.promocion_linea_id = 0) Then
                            Dim _pedLinT As List(Of pedido_linea) = Pedido.lst_Pedido_linea.FindAll(Function(l) l.vEsCambio = False AndAlso l.producto_id = pedLin.producto_id).ToList
                            For Each l In _pedLinT
                                l.EstadoFila = "D"
                            Next
                            pedLinP = pedLin.Clone
                            pedLinP.EstadoFila = "N"
                            pedLinP.id = 0
                            ' This happens only when both the normal line and the promotion line
                            ' carry the full quantity, so the promotion copy is flagged through
                            ' vExcluirMovStockAdic.
                            If cantidadRestante = cantidad AndAlso cantidadPromo = cantidad Then pedLinP.vExcluirMovStockAdic = True
                            Pedido.lst_Pedido_linea.Add(pedLinP)
                            If (pedLin.EstadoFila <> "N") Then pedLin.EstadoFila = "U"
                        End If
                        pedLin.cantidad = cantidadRestante
                    End If
                    pedLinP.cantidad = cantidadPromo
                    pedLinP.descripcion = String.Format("{0} {1}", promocionLinea.descripcion, pedLin.descripcion)
                    pedLinP.Promocion_linea = promocionLinea
                    pedLinP.promocion_linea_id = promocionLinea.id
                    pedLinP.vEsCambio = False
                    pedLinP.vProductoIdAdic = pedLin.producto_id

                    ' For "FACTURA CLIENTE" the percentage applies to the unit price after
                    ' pedLin's own per-unit discount: price 100, discount 20 over 4 units, 2
                    ' promotion units at 10% gives 95*2*10/100 = 19. Otherwise price 100 gives 20.
                    If (promocionLinea.tipo = "PORCENTAJE") Then
                        If (promocionLinea.vAplicableA("FACTURA CLIENTE")) Then
                            pedLinP.bonificacion = CDec((pedLin.precio - (pedLin.bonificacion / pedLin.cantidad)) * cantidadPromo * promocionLinea.descuento / 100)
                        Else
                            pedLinP.bonificacion = CDec((pedLin.precio * cantidadPromo * promocionLinea.descuento / 100))
                        End If
                        pedLinP.vAdicPorcPromocion = promocionLinea.descuento
                    Else
                        ' Amount promotions discount a fixed value per promotion unit: 15 per unit
                        ' over 2 units gives 30.
                        pedLinP.bonificacion = promocionLinea.descuento * cantidadPromo
                        pedLinP.vAdicPorcPromocion = 0
                    End If
                    If (promocionLinea.vAplicableA("FACTURA CLIENTE")) Then
                        pedLinP.precio = 0
                        pedLinP.vEsLineaPromoFacturaCliente = True
                    Else
                        pedLinP.vEsLineaPromoFacturaCliente = False
                    End If
                    ' The remainder moves onto the existing plain line and pedLin is dropped. The
                    ' promotion line's state is saved and restored in case it is the same object
                    ' as pedLin. If pedLinT is pedLin, the final "U" wins.
                    If (pedLinT IsNot Nothing AndAlso cantidadRestante > 0) Then
                        pedLinT.cantidad = cantidadRestante
                        Dim edoF = pedLinP.EstadoFila
                        If (Not pedLin.vEsCambio) Then pedLin.EstadoFila = "D"
                        If (pedLinP IsNot Nothing) Then pedLinP.EstadoFila = edoF
                        pedLinT.EstadoFila = "U"
                    End If
                Else
                    sinPromo = True
                End If
            Else
                sinPromo = True
            End If
            ' With no promotion left, a line that carried an automatic promotion loses its
            ' discount and promotion. Otherwise any leftover promotion line for the product is
            ' marked for deletion.
            If sinPromo Then
                If pedLin.promocion_linea_id > 0 AndAlso pedLin.Promocion_linea.vAutomaticaAdic Then
                    pedLin.bonificacion = 0
                    pedLin.promocion_linea_id = 0
                    pedLin.Promocion_linea = Nothing
                    pedLin.vAdicPorcPromocion = 0
                Else
                    If pedLinP IsNot Nothing Then
                        pedLinP.EstadoFila = "D"
                    End If
                End If
            End If
        End If
    End Sub

    Private Function AgregarPromocionesDesdeLaWeb(pedLin As pedido_linea, excluirPedLin As Boolean) As Boolean
        ' Returning False makes the caller use the local promotion rules, so a missing or unsaved
        ' branch always falls back.
        If Pedido Is Nothing OrElse Pedido.ClienteSucursal Is Nothing OrElse Pedido.ClienteSucursal.id <= 0 Then Return False

        ' lineasPedido is the order's own list, so lines added to it below land in the order. lst is a
        ' copy, so adding pedLin to it does not.
        Dim lineasPedido = Pedido.lst_Pedido_linea
        Dim lst = New List(Of pedido_linea)(lineasPedido)

        ' pedLin is counted even when the caller has not yet added it to the order, unless it is
        ' excluded.
        If Not lst.Contains(pedLin) AndAlso Not excluirPedLin Then lst.Add(pedLin)

        Dim lstActivos = lst.FindAll(Function(x) x.EstadoFila <> "D")

        ' The product configured as the rounding line is kept out of the groups sent to the web.
        Dim idProductoRedondeo = CInt(Val(parametro.GetValor("IDENTIFICADOR PRODUCTO REDONDEO", "162", "")))
        Dim lineasConPromo As HashSet(Of Integer) = ClsPromocionesWeb.PromocionesAutomaticas(lstActivos.Select(Function(x) x.promocion_linea_id))

        ' A line counts here when its promotion is one the web calculation treats as automatic or
        ' it carries the "regalo" adicional. Lines with another promotion id are treated as manual
        ' promotions and keep it.
        Dim EsReg As Func(Of pedido_linea, Boolean) = Function(x) x.promocion_linea_id > 0 AndAlso (lineasConPromo.Contains(x.promocion_linea_id) OrElse x.getAdicional("regalo") = "1")

        ' These generated gift and discount lines are not sent. They are removed at the end
        ' because the web result produces them again.
        Dim lineasRegaloPromo = lstActivos.FindAll(Function(x) EsReg.Invoke(x) AndAlso (x.producto_id = 0 OrElse x.getAdicional("regalo") = "1" OrElse x.precio = 0 OrElse x.vEsLineaPromoFacturaCliente))
        Dim lineasNormales = lstActivos.FindAll(Function(x) x.producto_id > 0 AndAlso x.producto_id <> idProductoRedondeo AndAlso Not x.vEsCambio AndAlso Not lineasRegaloPromo.Contains(x))

        Dim grupos As New List(Of List(Of pedido_linea))
        ' pedLin is ordered last, so lines already in the order fill a group first. A line with a
        ' manual promotion always gets its own group; the others join the group with the same
        ' product and price, so two lines of one product at 50 become one group, and one at 45
        ' gets a separate group.
        For Each ln In lineasNormales.OrderBy(Function(x) If(x Is pedLin, 1, 0)).ToList()
            Dim esReg_ln = (ln.promocion_linea_id > 0 AndAlso Not EsReg.Invoke(ln))
            Dim grupo As List(Of pedido_linea) = Nothing
            If Not esReg_ln Then
                grupo = grupos.Find(Function(g) (g(0).promocion_linea_id <= 0 OrElse EsReg.Invoke(g(0))) AndAlso g(0).producto_id = ln.producto_id AndAlso g(0).precio = ln.precio)
            End If
            If grupo Is Nothing Then
                grupo = New List(Of pedido_linea)
                grupos.Add(grupo)
            End If
            grupo.Add(ln)
        Next

        ' Each group becomes one web line keyed "g0", "g1" and so on, with the group's quantities
        ' summed. Only manual-promotion groups send their discount; the rest send 0 so the web
        ' applies its own.
        Dim lineasWeb As New List(Of ClsPromocionesWeb.LineaBase)
        For i = 0 To grupos.Count - 1
            Dim g = grupos(i)
            Dim esRegalo As Boolean = (g(0).promocion_linea_id > 0 AndAlso Not EsReg.Invoke(g(0)))
            Dim generico = g.FirstOrDefault(Function(x) x.promocion_linea_id = 0)
            lineasWeb.Add(New ClsPromocionesWeb.LineaBase With {
                       .Clave = "g" & i,
                       .ProductoId = g(0).producto_id,
                       .Descripcion = If(generico IsNot Nothing, generico.descripcion, g(0).Producto.descripcion),
                       .Cantidad = g.Sum(Function(x) x.cantidad),
                       .Precio = g(0).precio,
                       .Iva = g(0).iva,
                       .Bonificacion = If(Not esRegalo, 0, g.Sum(Function(x) x.bonificacion))
                   })
        Next

        Dim resultado As ClsPromocionesWeb.Resultado = ClsPromocionesWeb.CalcularPedido(Pedido.ClienteSucursal.id, Pedido.observaciones, Pedido.id, lineasWeb)

        ' Nothing in the order has been changed yet at this point, so returning False leaves the
        ' local path a clean start.
        If Not resultado.Ok Then
            If Not _avisoWebCaida Then
                _avisoWebCaida = True
                MessageBox.Show("No se pudieron calcular las promociones nuevas en la web, así que se aplicaron las de siempre." & vbCrLf & vbCrLf & resultado.Mensaje, "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If


        ' Result rows are matched back to groups by key. Row k of a group's product rows updates
        ' the group's k-th line; extra rows become cloned lines added to the order, and surplus
        ' lines are removed. For example, a group of 2 lines with 3 rows gains a line, and with 1
        ' row it loses one.
        For i = 0 To grupos.Count - 1
            Dim grupo = grupos(i)
            Dim claveGrupo As String = "g" & i
            Dim grupoBase As pedido_linea = grupo(0)
            Dim promoManual = If(grupoBase.promocion_linea_id > 0 AndAlso Not EsReg.Invoke(grupoBase), grupoBase.promocion_linea_id, 0)

            Dim filasGrupo As List(Of ClsPromocionesWeb.LineaCalculada) = resultado.Lineas.FindAll(Function(f) f.Clave = claveGrupo)
            Dim filas As List(Of ClsPromocionesWeb.LineaCalculada) = filasGrupo.FindAll(Function(f) f.ProductoId > 0 AndAlso Not f.EsRegalo AndAlso f.Cantidad <> 0)

            For k = 0 To filas.Count - 1
                Dim l As pedido_linea
                If k < grupo.Count Then
                    l = grupo(k)
                Else
                    l = NuevaLineaDesde(grupoBase)
                    lineasPedido.Add(l)
                End If
                AplicarFila(l, filas(k), promoManual)
                ' Saved lines become "U" and unsaved ones "N". pedLin keeps whatever state the
                ' caller gave it.
                If l.id > 0 Then
                    l.EstadoFila = "U"
                ElseIf l IsNot pedLin AndAlso l.EstadoFila <> "N" Then
                    l.EstadoFila = "N"
                End If
            Next

            For k = filas.Count To grupo.Count - 1
                Quitar(grupo(k), pedLin)
            Next

            ' Gift rows, those with no product or flagged EsRegalo, are always added as new lines
            ' with no manual promotion.
            For Each filaRegalo In filasGrupo.Where(Function(x) x.Cantidad <> 0 AndAlso (x.ProductoId = 0 OrElse x.EsRegalo))
                Dim lineaRegalo = NuevaLineaDesde(grupoBase)
                AplicarFila(lineaRegalo, filaRegalo, 0)
                lineasPedido.Add(lineaRegalo)
            Next
        Next
        For Each lp In lineasRegaloPromo
            Quitar(lp, pedLin)
        Next

        ' The Add inside Where lets through only notices not shown before, and ToList runs it
        ' once, so the same notice on a later call is skipped.
        Dim nuevos = resultado.Avisos.Where(Function(a) _avisosPromoWebMostrados.Add(a)).ToList()
        If nuevos.Count > 0 Then
            MessageBox.Show(String.Join(vbCrLf, nuevos), "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return True
    End Function

    ''' <summary>
    ''' A copy of the model line reset as unsaved and new. It keeps the model's order position and
    ''' is never an exchange.
    ''' </summary>
    Private Shared Function NuevaLineaDesde(modelo As pedido_linea) As pedido_linea
        Dim n As pedido_linea = modelo.Clone()
        n.id = 0
        n.EstadoFila = "N"
        n.vOrdenAdic = modelo.vOrdenAdic
        n.vEsCambio = False
        Return n
    End Function

    ''' <summary>
    ''' An unsaved line other than pedLin is simply taken out of the list, since there is no row to
    ''' delete. A saved line, or pedLin, is marked "D" so saving deletes it.
    ''' </summary>
    Private Sub Quitar(l As pedido_linea, pedLin As pedido_linea)
        If l.id = 0 AndAlso Not l Is pedLin Then
            Pedido.lst_Pedido_linea.Remove(l)
        Else
            l.EstadoFila = "D"
        End If
    End Sub

    ''' <summary>
    ''' Copies a web result row onto a line. A changed product clears the cached Producto, and the
    ''' cached Promocion_linea is always cleared. The row's promotion id wins when positive;
    ''' otherwise the manual one is kept. Promotion adicionales are copied only when there is no
    ''' manual promotion or the web set its own, with Decimal values stored as Decimal and the rest
    ''' as strings.
    ''' </summary>
    Private Shared Sub AplicarFila(l As pedido_linea, f As ClsPromocionesWeb.LineaCalculada, promoManual As Integer)
        If l.producto_id <> f.ProductoId Then
            l.producto_id = f.ProductoId
            l.Producto = Nothing
        End If
        l.descripcion = f.Descripcion
        l.cantidad = f.Cantidad
        l.precio = f.Precio
        l.iva = f.Iva
        l.bonificacion = f.Bonificacion
        l.promocion_linea_id = If(f.PromocionLineaId > 0, f.PromocionLineaId, promoManual)
        l.Promocion_linea = Nothing
        l.vEsLineaPromoFacturaCliente = False
        If l.vExcluirMovStockAdic Then l.vExcluirMovStockAdic = False
        If promoManual = 0 OrElse f.PromocionLineaId > 0 Then
            ClsPromocionesWeb.PonerAdicionalesDePromo(Sub(n, v)
                                                          If TypeOf v Is Decimal Then l.setAdicional(n, CDec(v)) Else l.setAdicional(n, CStr(v))
                                                      End Sub,
                                                      Function(n) l.getAdicional(n),
                                                      f.Adicionales)
        End If
    End Sub

    ''' <summary>
    ''' Promotion units for a quantity. With "every 3 gives 1", 7 gives Truncate(7/3)*1 = 2.
    ''' Fractions are kept only when decimal product quantities are enabled and the promotion allows
    ''' them. A zero "every" value gives quantity times the promotion units (5 gives 5), and a zero
    ''' promotion amount counts as 1.
    ''' </summary>
    Public Function CantidadAgregar(promLin As promocion_linea, cant As Decimal) As Decimal
        Dim cantPromocionAdic As Integer = promLin.vPLCantPromocionAdic
        If cantPromocionAdic = 0 Then cantPromocionAdic = 1
        Dim result As Decimal
        If (promLin.vPLCantCadaAdic) Then
            Dim cantSelecAdic = CDec(cant / promLin.vPLCantCadaAdic)
            If (Not (cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD = "1" AndAlso cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI")) OrElse Not promLin.vCantCadaDecimalAdic Then
                cantSelecAdic = Math.Truncate(cantSelecAdic)
            End If
            result = CDec(cantSelecAdic * cantPromocionAdic)
        Else
            result = CDec(cant * cantPromocionAdic)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Uses a temporary ClsVentaAgilProdCant sharing this iFiscal to build the invoice number
    ''' prefix for the given type and point of sale.
    ''' </summary>
    Friend Function GetPrefijoNroFactura(ByVal tipo As String, tipo_factura As String, ptoVta As pto_vta) As String
        Dim ventaAgil As New ClsVentaAgilProdCant With {.iFiscal = Me.iFiscal}
        ventaAgil.Factura.tipo_factura = tipo_factura
        Return ventaAgil.GetPrefijoNroFactura(tipo, ptoVta)
    End Function


    ''' <summary>
    ''' Spreads each branch's amounts to remove across that branch's lines, in list order: regular
    ''' lines (not exchanges, promotion below 100%), exchange lines, and 100% promotion lines. Each
    ''' call lowers the pending amount and sets the line's v_CantidadSeleccionada. For weight
    ''' products with kilograms entered, the original units are kept in "bultos" once, and the
    ''' quantity becomes the kilograms at the client's price. The results are then written by
    ''' ModificarPedidosLineas.
    ''' </summary>
    Public Sub ModificarPedidosLineasAgrupados()
        lstPedidosLineas = ProductoResumen.LstPedidoLineas

        For Each lPLA In lstPedidoLineaAuxiliar
            For Each pl In lstPedidosLineas.FindAll(Function(x) x.Pedido.cliente_sucursal_id = lPLA.cliente_sucursal_id)
                If lPLA.vPedidoASacar > 0 AndAlso pl.vAdicPorcPromocion <> 100 AndAlso Not pl.vEsCambio Then
                    calcularCantidadASacar(pl.cantidad, lPLA.vPedidoASacar, pl.v_CantidadSeleccionada)
                ElseIf lPLA.vCambioASacar > 0 AndAlso pl.vEsCambio Then
                    calcularCantidadASacar(pl.cantidad, lPLA.vCambioASacar, pl.v_CantidadSeleccionada)
                ElseIf lPLA.vPromocionASacar > 0 AndAlso pl.vAdicPorcPromocion = 100 Then
                    calcularCantidadASacar(pl.cantidad, lPLA.vPromocionASacar, pl.v_CantidadSeleccionada)
                End If

                If lPLA.vMagnitud = "PESO" AndAlso lPLA.vKilogramos > 0 Then
                    If pl.getAdicional("bultos").Length = 0 OrElse CDbl(pl.getAdicional("bultos")) = 0 Then pl.setAdicional("bultos", CDec(pl.cantidad))
                    pl.cantidad = lPLA.vKilogramos
                    pl.precio = pl.Producto.getPrecioVentaParaCLiente(Nothing, pl.Pedido.ClienteSucursal.Cliente)
                End If
            Next
        Next

        ModificarPedidosLineas()

    End Sub

    ''' <summary>
    ''' Writes the selected reductions in the session transaction, logging each one under the
    ''' "MODIFICACION PEDIDO LINEA POR PRODUCTO" category, which must exist. A line whose quantity
    ''' is larger than the selection is reduced: 10 with 4 selected becomes 6, logged as "Cantidad
    ''' anterior: 10 - Cantidad nueva: 6". Otherwise the line is deleted. Weight lines with no
    ''' selection are updated only when they carry "bultos" and a positive quantity.
    ''' </summary>
    Public Sub ModificarPedidosLineas()
        Dim log As log
        Try
            For Each pl In lstPedidosLineas
                If pl.v_CantidadSeleccionada > 0 Then
                    If pl.Producto.magnitud = "PESO" Then _
                        pl.setAdicional("bultos", 0)
                    log = New log
                    Dim categoria = ClsEnumerados.Instancia.lstLogCategoria.Find(Function(x) x.descripcion.Equals("MODIFICACION PEDIDO LINEA POR PRODUCTO"))
                    log.Log_categoria = categoria.descripcion
                    log.log_categoria_id = categoria.id
                    log.fechahora = ClsVariablesSesion.Instancia.FechaHora
                    log.Usuario = ClsVariablesSesion.Instancia.Usuario
                    log.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    log.log = ""
                    log.log = "Cantidad anterior: " & pl.cantidad
                    If pl.cantidad > pl.v_CantidadSeleccionada Then
                        log.tabla = "pedido_linea"
                        log.clave = pl.id
                        ' The subtraction runs before the string concatenation, because & has
                        ' lower precedence than -.
                        log.log += " - Cantidad nueva: " & pl.cantidad - pl.v_CantidadSeleccionada
                        pl.EstadoFila = "U"
                        ' Promotion-only lines scale their discount with the quantity: 30 over 10
                        ' units reduced to 6 gives 3*6 = 18.
                        If pl.producto_id = 0 And pl.promocion_linea_id > 0 Then pl.bonificacion = Math.Round((pl.bonificacion / pl.cantidad) * (pl.cantidad - pl.v_CantidadSeleccionada), 2, MidpointRounding.AwayFromZero)
                        pl.cantidad -= pl.v_CantidadSeleccionada
                        pl.Update(getConn, gettrn)
                    Else
                        log.tabla = "pedido"
                        log.clave = pl.pedido_id
                        log.log += " - Linea eliminada: " & pl.descripcion
                        pl.EstadoFila = "D"
                        pl.Delete(getConn, gettrn)
                    End If
                    log.Insert(getConn, gettrn)
                ElseIf pl.Producto.magnitud = "PESO" Then
                    If (pl.getAdicional("bultos").Length <> 0 AndAlso CDbl(pl.getAdicional("bultos")) > 0) And pl.cantidad > 0 Then
                        pl.Update(getConn, gettrn)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes what it can from one line and carries the rest: a total of 5 with 8 to remove sets
    ''' sacar to 5 and leaves 3 pending, while 5 with 2 to remove sets sacar to 2 and leaves 0.
    ''' </summary>
    Private Sub calcularCantidadASacar(ByVal cantidadTotal As Integer, ByRef cantidadASacar As Integer, ByRef sacar As Integer)
        Dim aux As Integer = 0

        aux = cantidadTotal - cantidadASacar
        If aux < 0 Then
            sacar = cantidadTotal
            cantidadASacar = Math.Abs(aux)
        Else
            sacar = cantidadASacar
            cantidadASacar = 0
        End If
    End Sub

    ''' <summary>
    ''' Logs the number, date, client and total before anything is deleted, then removes the lines
    ''' and finally the header, all in the session transaction.
    ''' </summary>
    Public Sub EliminarPedido()
        With Pedido
            Dim msg As String = "ELIMINACION FACTURA " & .nro & ". Fecha: " & .fechahora & ". Entidad: " & .ClienteSucursal.vClienteApeyNom & ". Importe: $" & .vTotalPedido
            Dim lg As New log("ELIMINACION PEDIDO", "pedido", .id, msg)
            lg.Insert(getConn, gettrn)

            For Each pl In Pedido.lst_Pedido_linea()
                pl.Delete(getConn, gettrn)
            Next
            Pedido.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End With

    End Sub

    ''' <summary>
    ''' Asks for a new price and applies it to the first order line with the same product and to pl
    ''' itself. It returns False when pl is Nothing or the dialog is cancelled.
    ''' </summary>
    Friend Function ModificarImporte(pl As pedido_linea) As Boolean
        If Not pl Is Nothing Then
            Dim f As New FrmIngresar($"Indique el Importe para: {pl.descripcion}", "Importe", pl.precio, "D", 0, True, False)
            ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)
            If f.ShowDialog = DialogResult.OK Then
                Dim newPrecio = f.Tag
                Pedido.lst_Pedido_linea.Find(Function(x) x.producto_id = pl.producto_id).precio = newPrecio
                pl.precio = newPrecio
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The progress form is closed on every path before the report dialog is shown. A parameter
    ''' value of "0" hides the print and export buttons. A configured report code is honoured only
    ''' for "rptPedidoDuplicado"; any other code shows a message and stops, and a blank code uses
    ''' rptPedidoCliente.
    ''' </summary>
    Public Sub ImprimirPedidos(ByVal lstPedidos As List(Of pedido))
        Dim frmEspera = New Form()

        Try
            frmEspera = FuncUtiles.CargarBarraDeProgreso("IMPRIMIENDO PEDIDOS")
            If lstPedidos.Count > 0 Then
                Dim frm As New FrmConsultaReports
                Dim Ver As String
                Ver = parametro.GetValor("VER BOTON IMPRESION PEDIDO", "1", "1=Ver el boton, 0=No ver el boton", ClsEnumerados.Acceso.SUPER_USUARIO_Lectura_Escritura, "PEDIDO")
                If IsNumeric(Ver) AndAlso Ver = "0" Then
                    frm.ReportViewer1.ShowPrintButton = False
                    frm.ReportViewer1.ShowExportButton = False
                End If
                Dim rptComprobante As Object
                Dim rptCodigo = cfg_Configuracion.Param_REPORTE_COMPROBANTE_PEDIDO
                If Not String.IsNullOrWhiteSpace(rptCodigo) Then
                    If rptCodigo = "rptPedidoDuplicado" Then
                        Dim rpt = New modReportes.rptPedidoDuplicado
                        rpt.CargarDatos(lstPedidos, Nothing, True, False)
                        rptComprobante = rpt
                    Else
                        MessageBox.Show($"No se encontró el reporte {rptCodigo.ToUpper} configurado")
                        FuncUtiles.CerrarBarraDeProgreso(frmEspera)
                        Exit Sub
                    End If
                Else
                    rptComprobante = New rptPedidoCliente
                    rptComprobante.CargarDatos(lstPedidos)
                End If
                frm.ReportViewer1.Report = rptComprobante
                frm.ReportViewer1.RefreshReport()

                FuncUtiles.CerrarBarraDeProgreso(frmEspera)
                frm.ShowDialog()
            Else
                FuncUtiles.CerrarBarraDeProgreso(frmEspera)
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error al intentar imprimir algun Pedido")
            FuncUtiles.CerrarBarraDeProgreso(frmEspera)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds lstFacturaImpuestosAux on every call and returns it. It stays empty unless the
    ''' company is a perception agent and some perception matches the client's iibb. The base is the
    ''' amount without VAT: a subtotal of 121 at 21% gives 100, and a 3% rate gives 3. A perception
    ''' with a rubro counts only lines whose product belongs to that rubro.
    ''' </summary>
    Public Function RecalcularImpuestos(pedido As pedido) As List(Of factura_impuesto)
        lstFacturaImpuestosAux = New List(Of factura_impuesto)
        If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION Then
            Dim percepciones = ClsEnumerados.Instancia.lstPercepciones.FindAll(Function(x) x.iibb = pedido.ClienteSucursal.Cliente.iibb)
            If percepciones IsNot Nothing AndAlso percepciones.Any Then
                Dim importeCalculado As Decimal
                For Each item In percepciones
                    Dim facturaImpuesto As factura_impuesto
                    If item.rubro_id > 0 Then
                        Dim importePedLin = pedido.lst_Pedido_linea.FindAll(Function(l) l.EstadoFila <> "D" AndAlso l.producto_id > 0 AndAlso l.Producto.rubro_id > 0 AndAlso l.Producto.rubro_id = item.rubro_id).Sum(Function(l) l.v_SubTotal / (1 + (l.iva / 100)))
                        importeCalculado = item.Impuesto.valor * importePedLin / 100
                    Else
                        importeCalculado = item.Impuesto.valor * pedido.lst_Pedido_linea.Where(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.v_SubTotal / (1 + (x.iva / 100))) / 100
                    End If

                    facturaImpuesto = New factura_impuesto()
                    facturaImpuesto.impuesto_id = item.impuesto_id
                    facturaImpuesto.importe = importeCalculado
                    lstFacturaImpuestosAux.Add(facturaImpuesto)
                Next
            End If
        End If
        Return lstFacturaImpuestosAux
    End Function

End Class
