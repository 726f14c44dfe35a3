' Builds a coverage report of customers per seller, zone and brand from sales invoice lines over
' whole calendar months. Lines for the chosen sellers and brands are loaded with their invoices
' and then grouped by seller, zone and brand. Each group becomes one clsCobertura with customer
' counts: current buyers, whether they also bought in the month before, and the seller's customers
' outside the group. Each count comes from more queries on the session connection. The objects are
' then summed per key into totals and a coverage percentage, sorted by seller name.
Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain
#Region "Procedimientos Compartidos"
    ''' <summary>
    ''' Reads the class's lstUsuario and lstMarca lists as the seller and brand filters, so they
    ''' must be filled before the call. With no declared return type, it hands back the list of
    ''' anonymous rows built at the end.
    ''' </summary>
    Public Function CargarFacturasReporteAnalisisCobertura(Fdesde As Date, Fhasta As Date, agruparPor As String)
        ' Widens the range to whole months, e.g. Fdesde 15 March and Fhasta 10 May become 1 March
        ' to 31 May, because the end moves to 1 May, then 1 June, then back one day.
        Dim dtdesde As Date = New Date(Fdesde.Year, Fdesde.Month, 1)
        Dim dthasta As Date = New Date(Fhasta.Year, Fhasta.Month, 1)
        dthasta = dthasta.AddMonths(1)
        dthasta = dthasta.AddDays(-1)

        Dim lista As List(Of factura_linea) = New List(Of factura_linea)
        With ClsVariablesSesion.Instancia
            lista = factura_linea.FillListByAnalisisCobertura(.getConn, dtdesde, dthasta, lstUsuario.Select(Function(u) u.id).ToList, lstMarca.Select(Function(m) m.id).ToList(), Nothing, True, True, True)
        End With

        Dim listaFacturas As List(Of factura) = New List(Of factura)
        With ClsVariablesSesion.Instancia
            ' Duplicate invoice ids are dropped before loading. CargarRelaciones runs before the
            ' grouping, which reads each line's Factura, ClienteSucursal and product properties.
            listaFacturas = factura.FillListByIds(lista.Select(Function(l) l.factura_id).Distinct.Distinct.ToList(), .getConn)
            factura.CargarRelaciones(listaFacturas, lista, True)
        End With

        Dim resultado As List(Of clsCobertura) = New List(Of clsCobertura)

        ' The brand key is the Producto brand when it is above zero and otherwise the Producto_stk
        ' brand, so stock items fall under their own brand.
        For Each factGroup In (From l In lista Group By usuario_id = l.Factura.usuario_id, zona_id = l.Factura.ClienteSucursal.zona_id, marca_id = If(l.Producto.marca_id > 0, l.Producto.marca_id, l.Producto_stk.marca_id) Into Group).ToList
            Dim oC As New clsCobertura


            oC.FacturaLinea = factGroup.Group.First()
            ' The invoice comes from listaFacturas, matched by the first line's invoice id. Zone
            ' code, seller name and brand text are all read from that first line and its invoice.
            oC.Factura = listaFacturas.Find(Function(f) f.id = factGroup.Group.First.Factura.id)
            oC.vCodZona = oC.Factura.ClienteSucursal.Zona.codigo
            oC.vApeyNomV = oC.Factura.Usuario.ApeyNom
            oC.vMarcaDesc = If(factGroup.Group.First.Producto.marca_id > 0, factGroup.Group.First.Producto.MarKa.descripcion, factGroup.Group.First.Producto_stk.MarKa.descripcion)



            '#CLIENTES DE ALTA#'
            Dim listaFactLinea As List(Of factura_linea)
            listaFactLinea = factGroup.Group.Where(Function(w) If(w.Producto.marca_id > 0, w.Producto.marca_id, w.Producto_stk.marca_id) = factGroup.marca_id AndAlso w.Factura.usuario_id = factGroup.usuario_id AndAlso w.Factura.ClienteSucursal.zona_id = factGroup.zona_id).ToList

            Dim listaEntidadesId As List(Of Integer) = listaFactLinea.Select(Function(x) x.entidad_id).ToList()
            ' Counts distinct entidad_id values among the group's lines, so a customer with many
            ' lines in the period counts once.
            oC.vCantClieAlta = listaFactLinea.GroupBy(Function(x) x.entidad_id).ToList.Count

            '#Cantidad de Clientes con Compra a fecha anterior al inicio del mes de Análisis#'
            Dim lstMarcaIds As List(Of Integer) = New List(Of Integer)
            lstMarcaIds.Add(factGroup.marca_id)
            Dim lstUsuarioIds As List(Of Integer) = New List(Of Integer)
            lstUsuarioIds.Add(factGroup.usuario_id)
            Dim entidadIds = factGroup.Group.ToList.Select(Function(s) s.Factura.entidad_id).Distinct.Distinct.ToList
            Dim listaFactLineaAnt As List(Of factura_linea)
            With ClsVariablesSesion.Instancia
                ' Checks only the month before the period, e.g. dtdesde 1 March gives 1 February
                ' to the last day of February. The query is limited to this seller, this brand and
                ' this group's invoice customers.
                listaFactLineaAnt = factura_linea.FillListByAnalisisCobertura(.getConn, dtdesde.AddMonths(-1), dtdesde.AddDays(-1), lstUsuarioIds, lstMarcaIds, entidadIds, True, True, True)
            End With
            Dim lFacturaIdsAntes As List(Of Integer) = listaFactLineaAnt.Select(Function(l) l.factura_id).Distinct.Distinct.ToList()

            Dim lFacturasAnt As List(Of factura)
            With ClsVariablesSesion.Instancia
                lFacturasAnt = factura.FillListByIds(lFacturaIdsAntes, .getConn)
            End With
            Dim lstCantClieCCAnt = lFacturasAnt.GroupBy(Function(x) x.entidad_id).ToList
            ' Grouping the earlier invoices by entidad_id gives the number of distinct group
            ' customers who also bought in that earlier month.
            oC.vCantClieCCAnt = lstCantClieCCAnt.Count
            ' Distinct entidad_id values, so a customer with several lines counts once.
            oC.vCantClieSCAnt = factGroup.Group.Where(Function(w) Not lstCantClieCCAnt.Exists(Function(f) f.Key = w.entidad_id)).GroupBy(Function(x) x.entidad_id).ToList.Count

            ' The seller's customer-branch list supplies the wider customer base. From it, only
            ' customers with no line in this group are kept as non-buyers.
            Dim entidadesOtraZona = factGroup.Group.First.Factura.Usuario.vListaClientesSucursal.Select(Function(s) s.cliente_id).Distinct.Distinct.ToList
            Dim listaClientesOtraZOna As List(Of entidad)
            With ClsVariablesSesion.Instancia
                listaClientesOtraZOna = entidad.FillListByEntidadIds(entidadesOtraZona, .getConn)
            End With

            Dim listaClientesOtraZonaAlta As New List(Of entidad)

            'primero buscamos las compras sucursales de los clientes de otras zonas
            listaClientesOtraZonaAlta = listaClientesOtraZOna.FindAll(Function(e) Not listaEntidadesId.Any(Function(a) a = e.id)).ToList.Select(Function(x) x).Distinct.ToList

            '#Clientes de Alta de otra zona Aquí#'
            Dim listaFactLineaClOtraZona As List(Of factura_linea)
            With ClsVariablesSesion.Instancia
                ' No start date is given, so this looks at any purchase up to the day before the
                ' period, for this seller and brand only.
                listaFactLineaClOtraZona = factura_linea.FillListByAnalisisCobertura(.getConn, Nothing, dtdesde.AddDays(-1), lstUsuarioIds, lstMarcaIds, listaClientesOtraZonaAlta.Select(Function(l) l.id).Distinct.Distinct.ToList, True, True, True)
            End With
            Dim lFactIdsOtraZonaAlta As List(Of Integer) = listaFactLineaClOtraZona.Select(Function(l) l.factura_id).Distinct.Distinct.ToList()

            Dim listaFacturasOtraZonaAlta As List(Of factura)
            With ClsVariablesSesion.Instancia
                listaFacturasOtraZonaAlta = factura.FillListByIds(lFactIdsOtraZonaAlta, .getConn)
            End With
            factura.CargarRelaciones(listaFacturasOtraZonaAlta, listaFactLineaClOtraZona, True)

            Dim lstCliOZona = listaFacturasOtraZonaAlta.GroupBy(Function(x) x.entidad_id).ToList

            ' Keeps earlier buyers among the seller's other customers who have no line in this
            ' group. Their count becomes vCantNClieCCAnt.
            Dim factSCViejaOtraZona = lstCliOZona.Where(Function(w) factGroup.Group.Where(Function(a) a.entidad_id = w.Key).ToList.Count = 0).ToList

            Dim factSCViejaOtraZonaCantEntidades = factSCViejaOtraZona.Count

            ' vCantNClieAlta counts all of the seller's customers without a line in this group,
            ' whether or not they bought before.
            Dim factSCViejaAltaOtraZona = listaClientesOtraZonaAlta.Where(Function(w) factGroup.Group.ToList.Where(Function(a) a.entidad_id = w.id).ToList.Count = 0).ToList
            Dim factSCViejaAltaOtraZonaCantEntidades = factSCViejaAltaOtraZona.Count

            oC.vCantNClieCCAnt = factSCViejaOtraZonaCantEntidades
            oC.vCantNClieAlta = factSCViejaAltaOtraZonaCantEntidades


            ' Counts branch entries rather than distinct customers, so a customer with two
            ' branches that bought in the previous month counts twice.
            oC.vCantClieZona = factGroup.Group.First.Factura.Usuario.vListaClientesSucursal.Where(Function(c) lstCantClieCCAnt.Exists(Function(f) f.Key = c.cliente_id)).ToList.Count

            resultado.Add(oC)
        Next

        ' Sums the counts of all objects that share seller, zone and brand. Compradores are CCAnt
        ' + SCAnt + Alta, and cartera is Zona + NoZona. Coverage is compradores*100/cartera, e.g.
        ' 12 buyers over 40 gives 30, and it falls back to 0 when cartera is zero so nothing is
        ' divided by zero.
        Dim qry = (From c In resultado Group By usuario_id = c.Factura.usuario_id, zona_id = c.Factura.ClienteSucursal.zona_id, marca_id = If(c.FacturaLinea.Producto.marca_id > 0, c.FacturaLinea.Producto.marca_id, c.FacturaLinea.Producto_stk.marca_id) Into Group).Select(Function(a) New With {.vCodZona = a.Group.First.vCodZona, .vApeyNomV = a.Group.First.vApeyNomV, .vMarcaDesc = a.Group.First.vMarcaDesc, .vCantClieAlta = a.Group.Sum(Function(x) x.vCantClieAlta), .vCantClieCCAnt = a.Group.Sum(Function(x) x.vCantClieCCAnt), .vCantClieSCAnt = a.Group.Sum(Function(x) x.vCantClieSCAnt), .vCantNClieAlta = a.Group.Sum(Function(x) x.vCantNClieAlta), .vCantNClieCCAnt = a.Group.Sum(Function(x) x.vCantNClieCCAnt), .vCantNClieSCAnt = a.Group.Sum(Function(x) x.vCantNClieSCAnt), .vTotalCompradores = a.Group.Sum(Function(x) x.vCantClieCCAnt) + a.Group.Sum(Function(x) x.vCantClieSCAnt) + a.Group.Sum(Function(x) x.vCantClieAlta), .vTotalNoCompradores = a.Group.Sum(Function(x) x.vCantNClieCCAnt) + a.Group.Sum(Function(x) x.vCantNClieSCAnt), .vTotalCartera = a.Group.Sum(Function(x) x.vCantClieZona) + a.Group.Sum(Function(x) x.vCantClieNoZona), .vPorcCobertura = If(a.Group.Sum(Function(x) x.vCantClieZona) > 0 Or a.Group.Sum(Function(x) x.vCantClieNoZona) > 0, (a.Group.Sum(Function(x) x.vCantClieCCAnt) + a.Group.Sum(Function(x) x.vCantClieSCAnt) + a.Group.Sum(Function(x) x.vCantClieAlta)) * 100 / (a.Group.Sum(Function(x) x.vCantClieZona) + a.Group.Sum(Function(x) x.vCantClieNoZona)), 0), .vCantClieZona = a.Group.Sum(Function(x) x.vCantClieZona), .vCantClieNoZona = a.Group.Sum(Function(x) x.vCantClieNoZona), .vCantClieSCompra = a.Group.Sum(Function(x) x.vCantClieSCompra)}).OrderBy(Function(o) o.vApeyNomV).ToList


        Return qry
    End Function
#End Region
End Class
