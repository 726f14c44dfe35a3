' Loads the invoices issued between two dates and filters them by fiscal flag, branch, included
' and excluded sellers, requested client categories and, optionally, the wholesale category.
' Related entities, clients, payments, lines, stock products and movements are each fetched in one
' batch call keyed by the collected ids, then linked in memory with Find and FindAll. A
' modal-style progress form advances one step after each major load and is closed in the Finally
' block. When invoices remain, an anonymous-type list ready for display is returned; otherwise the
' empty factura list is returned. Option Compare Text makes the literal comparisons such as "NOTA
' DE CREDITO" and "CTA CTE" case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFunciones.FuncEncrypt
Imports modFunciones.FuncUtiles.FuncMsg
Imports modVentas.ClsFacturaVtaImportar

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' funcion que carga todas las facturas emitidas para los productos posibles ser refinanciados
    ''' en un conjunto de fechas desde - hasta
    ''' </summary>
    ''' <param name="desde"></param>
    ''' <param name="hasta"></param>
    ''' <param name="fiscal"></param>
    ''' <param name="lstVendedoresExcluidos"></param>
    ''' <returns></returns>
    Public Function CargarFacturasProductoRefinanciacion(
            desde As Date,
            hasta As Date,
            fiscal As Nullable(Of Boolean),
            Optional SucursalID As Integer = 0, Optional CatCliMayorista As Boolean = False,
            Optional cargarImportes As Boolean = True,
            Optional lstClienteCat As List(Of cliente_categoria) = Nothing,
            Optional lstVendedores As List(Of usuario) = Nothing,
            Optional tipoFactura As String = "CLIENTE",
            Optional lstVendedoresExcluidos As List(Of usuario) = Nothing) As Object
        Dim lstFacturas As New List(Of factura)
        Dim lstEntidades As New List(Of entidad)
        Dim lstPagos As New List(Of pago)
        Dim lstFacturaLinea As New List(Of factura_linea)
        Dim lstProductoStk As New List(Of producto_stk)
        Dim sFiscal As String
        Dim lstEntidadIDs As List(Of Integer)
        Dim lstClientes As List(Of cliente)
        Dim lstPagoCtaCte As List(Of pago_ctacte)
        Dim lstClienteClienteCat As List(Of cliente_cliente_cat)
        Dim lstProductoStkIds As List(Of Integer)
        Dim lstMovimiento As List(Of movimiento)

        ' The nullable flag becomes the text filter the query expects: Nothing gives "AMBOS", True
        ' gives "SI", False gives "NO".
        If fiscal Is Nothing Then
            sFiscal = "AMBOS"
        ElseIf fiscal Then
            sFiscal = "SI"
        Else
            sFiscal = "NO"
        End If

        Dim formEspera As New Form
        Dim barraCarga As New ProgressBar
        Dim labelEsperar As New Label

        ' The bar maximum of 5 matches the five increments made below, so the bar reaches full
        ' just before the result is built.
        formEspera = modFunciones.FuncUtiles.FormularioProgreso(barraCarga, labelEsperar)

        barraCarga.Value = 0
        barraCarga.Maximum = 5

        labelEsperar.Text = "Buscando información . . ."
        formEspera.Show()
        ' The Finally block closes the wait form whether the method returns normally, returns
        ' early or throws.
        Try

        ' Replacing Nothing with empty lists lets the seller-id projections in the invoice query
        ' run without a null check.
        If lstVendedores Is Nothing Then
            lstVendedores = New List(Of usuario)
        End If

        If lstVendedoresExcluidos Is Nothing Then
            lstVendedoresExcluidos = New List(Of usuario)
        End If


        ' All filters are positional; the seller list and the excluded-seller list are passed as
        ' distinct id lists, with empty lists when the caller gave none.
        lstFacturas = factura.FillListByParameters(ClsVariablesSesion.Instancia.getConn, "", desde, hasta, 0, False, tipoFactura, 0, sFiscal, False, SucursalID, 0, Nothing, 0, 0, False, 0, 0, Nothing, 0, False, False, lstVendedores.Select(Function(u) u.id).Distinct().Distinct().ToList(), Nothing, Nothing, Nothing, lstVendedoresExcluidos.Select(Function(u) u.id).Distinct().Distinct().ToList(), Nothing)
        barraCarga.Value += 1
        formEspera.Refresh()

        lstEntidadIDs = lstFacturas.Select(Function(f) f.entidad_id).Distinct().ToList()
        lstEntidades = entidad.FillListByEntidadIds(lstEntidadIDs, ClsVariablesSesion.Instancia.getConn)
        lstClientes = cliente.FillListByClienteIds(lstEntidadIDs, ClsVariablesSesion.Instancia.getConn)
        ' Each entity gets the first client whose entidad_id matches, or Nothing when there is
        ' none.
        For Each entidad As entidad In lstEntidades
            entidad.Cliente = lstClientes.Find(Function(c) c.entidad_id = entidad.id)
        Next

        If lstClienteCat IsNot Nothing AndAlso lstClienteCat.Any() Then
            Dim lstClienteCatComplete As New List(Of cliente_categoria)
            For Each clientecat In lstClienteCat
                ' Requested categories are resolved against the cached category list, so ids
                ' missing from the cache are silently dropped from the intersection test.
                Dim clientecategoria = ClsEnumerados.Instancia.lstClienteCategoria.Find(Function(cc) cc.id = clientecat.id)
                If Not clientecategoria Is Nothing Then
                    lstClienteCatComplete.Add(clientecategoria)
                End If
            Next
            ' Keeps only entities with at least one requested category, or with none when the
            ' SIN CATEGORIA entry (id 0) is requested, then keeps only invoices whose entity
            ' survived.
            lstEntidades = lstEntidades.Where(Function(e) e.Cliente.ClienteCatB.Intersect(lstClienteCatComplete.ToList()).Any() OrElse (lstClienteCat.Exists(Function(c) c.id = 0) AndAlso Not e.Cliente.ClienteCatB.Any())).ToList()
            lstFacturas = lstFacturas.Where(Function(f) lstEntidades.Any(Function(e) e.id = f.entidad_id)).ToList()
        End If


        barraCarga.Value += 1
        formEspera.Refresh()


        If CatCliMayorista = True Then
            ' The wholesale category id is read from a private parameter, falling back to "8", and
            ' only entities holding that category keep their invoices.
            Dim idCategoriaCliMayorista As String = parametro.GetValor("ID CATEGORIA MAYORISTA", "8", "", ClsEnumerados.Acceso.Privado)
            Dim CliCat = ClsEnumerados.Instancia.lstClienteCategoria.FindAll(Function(cc) cc.id = idCategoriaCliMayorista)
            lstEntidades = lstEntidades.Where(Function(e) e.Cliente.ClienteCatB.Intersect(CliCat).Any()).ToList()
            lstFacturas = lstFacturas.Where(Function(f) lstEntidades.Any(Function(e) e.id = f.entidad_id)).ToList()
        End If

        ' Payments are fetched only after both category filters, so they belong to surviving
        ' invoices only.
        lstPagos = pago.FillListByFacturaIds(lstFacturas.Select(Function(f) f.id).Distinct().ToList(), ClsVariablesSesion.Instancia.getConn)

        barraCarga.Value += 1
        formEspera.Refresh()


        lstFacturaLinea = factura_linea.FillListByFacturaIDS(lstFacturas.Select(Function(f) f.id).Distinct().ToList(), ClsVariablesSesion.Instancia.getConn)

        ' Each line is linked to its invoice, and credit-note lines get both quantity and price
        ' sign-flipped, e.g. 2 units at 100 become -2 at -100.
        For Each flinea In lstFacturaLinea
            flinea.Factura = lstFacturas.Find(Function(f) f.id = flinea.factura_id)
            If flinea.Factura.tipo_factura = "NOTA DE CREDITO" Then
                flinea.cantidad *= -1
                flinea.precio *= -1
            End If
        Next

        ' Tax, extra and line-price collections are set to empty lists rather than loaded from the
        ' database.
        For Each facturaDet In lstFacturas
            facturaDet.lst_FacturaLinea = lstFacturaLinea.FindAll(Function(l) l.factura_id = facturaDet.id)
            facturaDet.lst_FacturaImpuesto = New List(Of factura_impuesto)
            facturaDet.lst_FacturaExtra = New List(Of factura_extra)
            For Each facturaLinea As factura_linea In facturaDet.lst_FacturaLinea
                facturaLinea.lst_Factura_Linea_Precio = New List(Of factura_linea_precio)
            Next
        Next

        ' Account payment details are attached only to payments whose payment form type is "CTA
        ' CTE"; Find keeps the first match or Nothing.
        lstPagoCtaCte = pago_ctacte.FillListByPagoIds(lstPagos.Select(Function(x) x.id).ToList(), ClsVariablesSesion.Instancia.getConn)

        For Each pagoDet In lstPagos
            If pagoDet.Forma_pago.tipo = "CTA CTE" Then
                pagoDet.PagoCtaCte = lstPagoCtaCte.Find(Function(pcc) pcc.pago_id = pagoDet.id)
            End If
        Next

        ' Category links are fetched with the entity id list and matched to each client by
        ' cliente_id.
        lstClienteClienteCat = cliente_cliente_cat.FillListByClienteIds(lstEntidadIDs, ClsVariablesSesion.Instancia.getConn)

        For Each clienteDet In lstClientes
            clienteDet.lst_ClienteClienteCat = lstClienteClienteCat.FindAll(Function(x) x.cliente_id = clienteDet.id)
        Next

        barraCarga.Value += 1
        formEspera.Refresh()

        ' Stock ids are taken from every line without Distinct, so repeated products appear more
        ' than once in the id list.
        lstProductoStkIds = lstFacturaLinea.Select(Function(l) l.producto_stk_id).ToList()
        lstProductoStk = producto_stk.FillListByIds(lstProductoStkIds, ClsVariablesSesion.Instancia.getConn)

        barraCarga.Value += 1
        formEspera.Refresh()

        ' Lines are reassigned to the same result as before, and each invoice now also receives
        ' its payments.
        For Each facturaDet In lstFacturas
            facturaDet.lst_FacturaLinea = lstFacturaLinea.FindAll(Function(l) l.factura_id = facturaDet.id)
            facturaDet.lst_Pago = lstPagos.FindAll(Function(p) p.factura_id = facturaDet.id)
        Next

        ' Movements are fetched for the stock ids and each line's product receives those with its
        ' producto_stk_id.
        lstMovimiento = movimiento.FillListUltimosByProductoStkIds(lstProductoStkIds, ClsVariablesSesion.Instancia.getConn)

        For Each facturaLinea As factura_linea In lstFacturaLinea
            facturaLinea.Producto_stk = lstProductoStk.Find(Function(s) s.id = facturaLinea.producto_stk_id)
            facturaLinea.Producto_stk.lst_Movimiento = lstMovimiento.FindAll(Function(m) m.producto_stk_id = facturaLinea.Producto_stk.id)
        Next

        ' This date ordering matters only for the returned factura list; the projection below is
        ' reordered by vFecha.
        lstFacturas = lstFacturas.OrderBy(Function(x) x.fecha).ToList()

        ' The two inner joins drop invoices lacking a matching entity or client, while the group
        ' join keeps invoices with no payments, giving them the default forma_pago_id and an empty
        ' payment-form text. When cargarImportes is False the four amount fields become 0, but
        ' v_TotalFactura is still taken from the invoice. Several payment forms join as
        ' comma-separated names, e.g. "CASH, CARD".
        If lstFacturas.Any() Then
            Dim lstAuxFacturaDatosBasicos = From f In lstFacturas
                                            Join e In lstEntidades On f.entidad_id Equals e.id
                                            Select f, e
            Dim lstAuxFacturaEntidadCliente = From a In lstAuxFacturaDatosBasicos
                                              Join c In lstClientes On a.f.entidad_id Equals c.entidad_id
                                              Select a, c

            Dim query = (From a In lstAuxFacturaEntidadCliente
                         Group Join p In lstPagos On a.a.f.id Equals p.factura_id Into pagosGrp = Group
                         Select a.a.f.id, a.a.f.entidad_sucursal_id, a.a.f.canal_venta_sucursal_entidad_id, vFecha = a.a.f.vFecha(tipoFactura),
                                a.a.e.apellido, a.a.e.nombre, a.a.e.razon_social, a.a.f.tipo_factura, a.c.identificador_fiscal_codigo, a.c.cobrador,
                                importe_factura = If(cargarImportes, a.a.f.importe_factura, 0),
                                importe_neto_gravado = If(cargarImportes, a.a.f.importe_neto_gravado, 0),
                                importe_iva_liquidado = If(cargarImportes, a.a.f.importe_iva_liquidado, 0),
                                importe_total = If(cargarImportes, a.a.f.importe_total, 0),
                                a.a.f.tipo_comprobante, a.c.CanalVentaEntidadSucursalId, a.a.f.lst_FacturaLinea,
                                a.a.f.usuario, forma_pago_id = pagosGrp.Select(Function(p) p.forma_pago_id).FirstOrDefault,
                                vComprobante = a.a.f.v_PrefijoTipoNro, vCliente = a.a.e.ApeyNom, a.a.f.v_TotalFactura,
                                vDetalleFormaPago = String.Join(", ", pagosGrp.Select(Function(p) p.Forma_pago.nombre)),
                                vVendedor = a.a.f.Usuario.ApeyNom).OrderBy(Function(x) x.vFecha).ToList()
            Return query
        End If

        ' Reached only when no invoices survive the filters, so callers get an empty List(Of
        ' factura) instead of the projected anonymous type and must handle both through the Object
        ' return.
        Return lstFacturas
        Finally
            formEspera.Close()
        End Try

    End Function
End Class
