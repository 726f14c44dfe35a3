' Gathers sales invoices for a date range, narrows them by client category, and returns one row
' per invoice with client data, lines and seller for reporting. Related records are loaded in
' batches by id lists and then linked in memory. A small progress window advances through five
' steps during loading. Option Compare Text makes string comparisons such as "NOTA DE CREDITO" and
' "CTA CTE" case-insensitive.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports modFunciones
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Returns an Object. When invoices survive the filters, it is a list of anonymous rows ordered
    ''' by vFecha. Otherwise it is the empty List(Of factura). A fiscal value of Nothing means both
    ''' fiscal and non-fiscal invoices.
    ''' </summary>
    Public Function CargarFacturasProductoRefinanciacion(ByVal desde As Date, ByVal hasta As Date, ByVal fiscal As Boolean?, Optional SucursalID As Integer = 0, Optional CatCliMayorista As Boolean = False, Optional cargarImportes As Boolean = True, Optional ByVal lstClienteCat As List(Of cliente_categoria) = Nothing, Optional lstVendedores As List(Of usuario) = Nothing, Optional ByVal tipoFactura As String = "CLIENTE", Optional lstVendedoresExcluidos As List(Of usuario) = Nothing)
        Dim retVal As Object
        Dim lstFac As New List(Of factura)
        Dim Clientes As List(Of cliente)
        Dim CliClieCat As List(Of cliente_cliente_cat)
        Dim lstEntidad As New List(Of entidad)
        Dim lstPago As New List(Of pago)
        Dim lstFacLin As New List(Of factura_linea)
        Dim lstProductosStk As New List(Of producto_stk)
        Dim listaPagosCtaCte As List(Of pago_ctacte)
        Dim listaMovimientos As List(Of movimiento)
        Dim lstProdStkIds As List(Of Integer)
        Dim lstFacIds As List(Of Integer)
        Dim lstClieIds As List(Of Integer)
        Dim lstPagosIds As List(Of Integer)
        Dim strFiscal As String

        ' The three-state fiscal flag becomes the text code that FillListByParameters expects.
        If fiscal Is Nothing Then
            strFiscal = "AMBOS"
        ElseIf fiscal = True Then
            strFiscal = "SI"
        Else
            strFiscal = "NO"
        End If

        Dim frmProgreso As New Form
        Dim barra As New ProgressBar
        Dim lblMsg As New Label

        frmProgreso = FuncUtiles.FormularioProgreso(barra, lblMsg)
        barra.Value = 0
        ' Five matches the five barra.Value increments below, so the bar ends full.
        barra.Maximum = 5
        lblMsg.Text = "Buscando información . . ."

        ' The Finally block disposes the progress form even when a load throws. Close is only
        ' reached on the normal paths.
        Try
        frmProgreso.Show()

        'Cargo datos
        If IsNothing(lstVendedores) Then
            ' Empty lists let the Select calls below run and pass empty id lists instead of
            ' failing on Nothing.
            lstVendedores = New List(Of usuario)
        End If

        If IsNothing(lstVendedoresExcluidos) Then
            lstVendedoresExcluidos = New List(Of usuario)
        End If

        ' Included and excluded seller ids are passed deduplicated. Every other filter is left at
        ' its neutral value.
        lstFac = factura.FillListByParameters(ClsVariablesSesion.Instancia.getConn, "", desde, hasta, 0, False, tipoFactura, 0, strFiscal, False, SucursalID, 0, Nothing, 0, 0, False, 0, 0, Nothing, 0, False, False, lstVendedores.Select(Function(u) u.id).Distinct.Distinct.ToList, Nothing, Nothing, Nothing, lstVendedoresExcluidos.Select(Function(u) u.id).Distinct.Distinct.ToList, Nothing)

        barra.Value += 1
        frmProgreso.Refresh()

        ' These are entidad ids, not cliente ids. Clients are loaded by the entidad they belong
        ' to.
        lstClieIds = lstFac.Select(Function(f) f.entidad_id).Distinct.ToList
        lstEntidad = entidad.FillListByEntidadIds(lstClieIds, ClsVariablesSesion.Instancia.getConn)
        Clientes = cliente.FillListByClienteIds(lstClieIds, ClsVariablesSesion.Instancia.getConn)

        'CargoEntidades
        For Each ent In lstEntidad
            ' Cliente stays Nothing when an entidad has no client row. The category filters below
            ' drop such entities.
            ent.Cliente = Clientes.Find(Function(c) c.entidad_id = ent.id)
        Next

        If Not IsNothing(lstClienteCat) AndAlso lstClienteCat.Any Then
            Dim IdsclientesCat As New List(Of cliente_categoria)

            For Each c As cliente_categoria In lstClienteCat
                ' The entry from the global list is kept rather than the passed object. A nonzero
                ' id absent from that list is ignored.
                Dim cat As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.Find(Function(m) m.id = c.id)

                If Not IsNothing(cat) Then
                    IdsclientesCat.Add(cat)
                ElseIf c.id = 0 Then
                    IdsclientesCat.Add(c)
                End If
            Next

            ' Only categories also found in the global category list count, plus the SIN
            ' CATEGORIA entry (id 0), which matches clients with no category. If none of the
            ' requested ids is among them, every invoice is dropped.
            lstEntidad = (From e In lstEntidad
                          Where e.Cliente IsNot Nothing AndAlso IdsclientesCat.Exists(Function(m) m.id = e.Cliente.cliente_categoria_id)).ToList()

            ' Invoices are then limited to the entities that passed the category check.
            lstFac = (From f In lstFac
                      Where lstEntidad.Exists(Function(e) e.id = f.entidad_id)).ToList()
        End If
        barra.Value += 1
        frmProgreso.Refresh()

        If CatCliMayorista Then
            ' The parameter defaults to "8" when unset. This filter runs after the category
            ' filter, so when both are used, a client must pass both.
            Dim IdCatCliMayorista As String = parametro.GetValor("ID CATEGORIA MAYORISTA", "8", "", ClsEnumerados.Acceso.Sistema)
            Dim IdsclientesCat As List(Of cliente_categoria) = ClsEnumerados.Instancia.lstClienteCategoria.FindAll(Function(c) c.id = IdCatCliMayorista)

            lstEntidad = lstEntidad.Where(Function(e) e.Cliente IsNot Nothing AndAlso IdsclientesCat.Exists(Function(c) c.id = e.Cliente.cliente_categoria_id)).ToList
            lstFac = lstFac.Where(Function(f) lstEntidad.Exists(Function(e) e.id = f.entidad_id)).ToList
        End If

        lstFacIds = lstFac.Select(Function(f) f.id).Distinct.ToList
        ' Payments are fetched only for invoices that survived the filters.
        lstPago = pago.FillListByFacturaIds(lstFacIds, ClsVariablesSesion.Instancia.getConn)
        barra.Value += 1
        frmProgreso.Refresh()

        lstFacLin = factura_linea.FillListByFacturaIDS(lstFac.Select(Function(f) f.id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)

        For Each linea As factura_linea In lstFacLin
            linea.Factura = lstFac.Find(Function(f) f.id = linea.factura_id)
            ' Credit note lines are negated in place, so 3 units at 100 become -3 at -100 and
            ' subtract in quantity totals.
            If linea.Factura.tipo_factura = "NOTA DE CREDITO" Then
                linea.cantidad *= -1
                linea.precio *= -1
            End If
        Next

        For Each f In lstFac
            f.lst_FacturaLinea = lstFacLin.FindAll(Function(l) l.factura_id = f.id)
            ' Taxes, extras and line prices are not loaded here. Empty lists give consumers empty
            ' collections instead of Nothing.
            f.lst_FacturaImpuesto = New List(Of factura_impuesto)
            f.lst_FacturaExtra = New List(Of factura_extra)
            For Each linea In f.lst_FacturaLinea
                linea.lst_Factura_Linea_Precio = New List(Of factura_linea_precio)
            Next

        Next

        lstPagosIds = lstPago.Select(Function(x) x.id).ToList
        listaPagosCtaCte = pago_ctacte.FillListByPagoIds(lstPagosIds, ClsVariablesSesion.Instancia.getConn)

        For Each p In lstPago
            ' Only current-account payments get their matching pago_ctacte row. The first match by
            ' Pago_id is used.
            If p.Forma_pago.tipo = "CTA CTE" Then
                p.PagoCtaCte = listaPagosCtaCte.Find(Function(c) c.Pago_id = p.id)
            End If
        Next

        CliClieCat = cliente_cliente_cat.FillListByClienteIds(lstClieIds, ClsVariablesSesion.Instancia.getConn)

        ' The client-category links from cliente_cliente_cat are attached to each client for later
        ' use by callers.
        For Each c In Clientes
            c.lst_ClienteClienteCat = CliClieCat.FindAll(Function(l) l.cliente_id = c.id)
        Next

        barra.Value += 1
        frmProgreso.Refresh()

        ' These ids are not deduplicated, so a product on many lines appears many times in the
        ' list.
        lstProdStkIds = lstFacLin.Select(Function(l) l.producto_stk_id).ToList
        lstProductosStk = producto_stk.FillListByIds(lstProdStkIds, ClsVariablesSesion.Instancia.getConn)

        barra.Value += 1
        frmProgreso.Refresh()

        For Each f In lstFac
            ' This repeats the earlier line assignment and attaches each invoice's payments.
            f.lst_FacturaLinea = lstFacLin.FindAll(Function(l) l.factura_id = f.id)
            f.lst_Pago = lstPago.FindAll(Function(p) p.factura_id = f.id)
        Next

        ' Only the latest movements per stock product are loaded, then grouped onto each product
        ' below.
        listaMovimientos = movimiento.FillListUltimosByProductoStkIds(lstProdStkIds, ClsVariablesSesion.Instancia.getConn)

        For Each Fila As factura_linea In lstFacLin
            Fila.Producto_stk = lstProductosStk.Find(Function(p) p.id = Fila.producto_stk_id)
            ' This relies on Find having returned a product for every line's producto_stk_id.
            Fila.Producto_stk.lst_Movimiento = listaMovimientos.FindAll(Function(l) l.producto_stk_id = Fila.Producto_stk.id)
        Next

        ' The invoice list is ordered by fecha, which is the order returned when no rows are
        ' built.
        lstFac = lstFac.OrderBy(Function(x) x.fecha).ToList

        If lstFac.Any Then
            ' The inner joins drop any invoice whose entidad or client is missing. The group join
            ' keeps invoices that have no payments. When cargarImportes is False, importe, iva and
            ' total are 0, but lines and seller are still included.
            Dim FacCliEnt = From f In lstFac
                            Join e In lstEntidad
                                On f.entidad_id Equals e.id
                            Join c In Clientes
                                On f.entidad_id Equals c.entidad_id
                            Group Join p In lstPago
                                On f.id Equals p.factura_id Into pagos = Group
                            Select f.id_fantasia,
                                   f.id,
                                   IdCliente = c.id,
                                   c.legajo_interno,
                                   f.razon_social,
                                   f.cuit,
                                   f.domicilio_entidad,
                                   f.email_entidad,
                                   f.telefono_entidad,
                                   f.vFecha,
                                   f.fechaNro,
                                   importe = If(cargarImportes, f.importe, 0D),
                                   iva = If(cargarImportes, f.iva, 0D),
                                   total = If(cargarImportes, f.total, 0D),
                                   f.tipo_factura,
                                   c.cliente_estado,
                                   f.lst_FacturaLinea,
                                   f.Vendedor

            ' Rows are ordered by vFecha, and the window is closed before the result is returned.
            Dim x = FacCliEnt.OrderBy(Function(x1) x1.vFecha).ToList()
            frmProgreso.Close()
            retVal = x
        Else
            frmProgreso.Close()
            ' The empty invoice list is returned as is, so callers get a List(Of factura) here
            ' instead of anonymous rows.
            retVal = lstFac
        End If
        Finally
            ' The form is disposed whether or not loading succeeded.
            frmProgreso.Dispose()
        End Try

        Return retVal
    End Function

End Class
