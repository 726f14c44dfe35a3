' Builds a customer coverage report by seller, zone and brand for the whole months spanned by a
' date range. Invoice lines for the period are loaded with their headers and grouped by seller,
' zone and brand. For each group, further queries count customers who bought in the previous month
' and across the seller's earlier history. Each group becomes a clsCobertura row, and the rows are
' then regrouped by the same key, summed, given derived totals and a percentage, and returned
' sorted by seller name. Every query uses the session connection from ClsVariablesSesion.
Imports System.Data.SqlClient
Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' One coverage row per seller, zone and brand group; the counts are Decimal so the final
    ''' projection can sum and divide them directly.
    ''' </summary>
    Class clsCobertura
        ''' <summary>
        ''' First invoice line of the group; the final regrouping reads its product brand, so it
        ''' must be set before the row is added to the list.
        ''' </summary>
        Public Property FacturaLinea As factura_linea
        Public Property Factura As factura
        Public Property vCodZona As String
        Public Property vApeyNomV As String
        Public Property vMarcaDesc As String
        'Zona propia, recorrido y visitados
        Public Property vCantClieZona As Decimal
        'Zona propia, recorrido y sin visitar
        Public Property vCantClieNoZona As Decimal
        'Zona propia, sin recorrido y visitados
        Public Property vCantClieNoZonaV As Decimal
        ''' <summary>
        ''' Only read when summed into vCantClieIns in the final projection.
        ''' </summary>
        Public Property vCantClieSCompra As Decimal
        'Cantidad de clientes con compra en el mes
        Public Property vCantClieAlta As Decimal
        'Cantidad de clientes con compra en el mes anterior
        Public Property vCantClieCCAnt As Decimal
        'Cantidad de clientes sin compra en el mes anterior
        Public Property vCantClieSCAnt As Decimal
        ''' <summary>
        ''' Filled with the number of entities from the seller's client branches whose Factura is
        ''' Nothing.
        ''' </summary>
        Public Property vCantNClieAlta As Decimal
        'Cantidad de nuevos con compra en el mes anterior
        Public Property vCantNClieCCAnt As Decimal
        'Cantidad de nuevos sin compra en el mes anterior
        Public Property vCantNClieSCAnt As Decimal
    End Class
    Public Function CargarFacturasReporteAnalisisCobertura(ByVal Fdesde As Date, ByVal Fhasta As Date, ByVal agruparPor As String)

        ' Widens the range to whole months: a range from the 15th of one month to the 10th of a
        ' later month becomes the 1st of the first month through the last day of the later month,
        ' found by stepping to the 1st of the following month and subtracting one day, so months
        ' of 28 to 31 days need no special case.
        Dim vDesdeD As New Date(Fdesde.Year, Fdesde.Month, 1)
        Dim vHastaD As Date = New Date(Fhasta.Year, Fhasta.Month, 1)
        vHastaD = vHastaD.AddMonths(1)
        vHastaD = vHastaD.AddDays(-1)
        Dim vListFact As New List(Of factura_linea)
        ' Lines for the widened range, limited to the ids in lstUsuario and lstMarca and with no
        ' entity filter; every group below comes from these lines.
        vListFact = factura_linea.FillListByAnalisisCobertura(ClsVariablesSesion.Instancia.getConn,
                                                              vDesdeD, vHastaD, lstUsuario.Select(Function(u) u.id).ToList, lstMarca.Select(Function(m) m.id).ToList,
                                                              Nothing,
                                                              True, True, True)

        Dim ListFact As New List(Of factura)
        ' Headers for the distinct invoice ids of those lines; CargarRelaciones runs before the
        ' grouping, which navigates from each line to Factura, ClienteSucursal, Producto and
        ' Producto_stk.
        ListFact = factura.FillListByIds(vListFact.Select(Function(l) l.factura_id).Distinct.Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        factura.CargarRelaciones(ListFact, vListFact, True)
        Dim vLista As New List(Of clsCobertura)
        ' The key is seller, client branch zone and brand, where brand is the product's marca_id
        ' when positive and the stock product's otherwise; a line whose Producto has marca_id 0
        ' and whose Producto_stk has 7 falls in brand 7.
        For Each ug In vListFact.GroupBy(Function(a) New With {Key a.Factura.usuario_id, Key a.Factura.ClienteSucursal.zona_id, Key .marca_id = If(a.Producto.marca_id > 0, a.Producto.marca_id, a.Producto_stk.marca_id)}, Function(a, b) New With {a.usuario_id, a.zona_id, a.marca_id, .Group = b}).ToList
            Dim vCobertura As New clsCobertura
            vCobertura.FacturaLinea = ug.Group.First
            ' The header is located by the group's seller and the invoice id of its first line,
            ' and supplies the zone code and seller name labels.
            vCobertura.Factura = ListFact.Find(Function(f) f.usuario_id = ug.usuario_id And f.id = ug.Group.First.factura_id)
            vCobertura.vCodZona = vCobertura.Factura.ClienteSucursal.Zona.codigo
            vCobertura.vApeyNomV = vCobertura.Factura.Usuario.ApeyNom
            ' Uses the same brand rule as the grouping key, so the label matches the grouped
            ' brand.
            vCobertura.vMarcaDesc = If(ug.Group.First.Producto.marca_id > 0, ug.Group.First.Producto.MarKa.descripcion, ug.Group.First.Producto_stk.MarKa.descripcion)

            ' Number of distinct entidad_id values among the group's lines that pass the Where
            ' filter.
            vCobertura.vCantClieAlta = ug.Group.Where(Function(fl) fl.Factura.ClienteSucursal.Cliente.id).ToList.GroupBy(Function(x) x.entidad_id).ToList.Count


            Dim vListU As New List(Of Integer) : vListU.Add(ug.usuario_id)
            Dim vListM As New List(Of Integer) : vListM.Add(ug.marca_id)
            ' Covers the calendar month before the start of the range, from its first day to the
            ' day before vDesdeD, for this seller and brand only, limited to the entities invoiced
            ' in the group.
            Dim vFlMC As List(Of factura_linea) =
                factura_linea.FillListByAnalisisCobertura(ClsVariablesSesion.Instancia.getConn,
                                                          vDesdeD.AddMonths(-1), vDesdeD.AddDays(-1),
                                                          vListU, vListM,
                                                          ug.Group.ToList.Select(Function(l) l.Factura.entidad_id).Distinct.Distinct.ToList,
                                                          True, True, True)

            Dim vListFActAnt As List(Of factura)
            vListFActAnt = factura.FillListByIds(vFlMC.Select(Function(l) l.factura_id).Distinct.Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
            Dim vListFacCC As List(Of IGrouping(Of Integer, factura))
            vListFacCC = vListFActAnt.GroupBy(Function(x) x.entidad_id).ToList
            ' Distinct entities with an invoice in that previous month.
            vCobertura.vCantClieCCAnt = vListFacCC.Count
            ' Counts lines rather than distinct customers whose client id is 0.
            vCobertura.vCantClieSCAnt = ug.Group.Where(Function(l) l.Factura.ClienteSucursal.Cliente.id = 0).ToList.Count


            'Nuevo
            Dim vListCliSuc = ug.Group.First.Factura.Usuario.vListaClientesSucursal
            ' Entities behind the seller's client branches, kept only where their id is among the
            ' branches' cliente_id values.
            Dim vListEnt = entidad.FillListByEntidadIds(vListCliSuc.Select(Function(cs) cs.cliente_id).Distinct.Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
            Dim vListEntidad As New List(Of entidad)
            vListEntidad = vListEnt.FindAll(Function(e) vListCliSuc.Select(Function(l) l.cliente_id).Distinct.Distinct.ToList.Contains(e.id)).ToList.Select(Function(x) x).Distinct.ToList
            ' With no start date and an end on the day before the range, this covers this seller's
            ' and brand's earlier history for those entities.
            Dim vFlM As List(Of factura_linea) =
               factura_linea.FillListByAnalisisCobertura(ClsVariablesSesion.Instancia.getConn,
                                                         Nothing, vDesdeD.AddDays(-1), vListU, vListM, vListEntidad.Select(Function(l) l.id).Distinct.Distinct.ToList, True, True, True)

            Dim vListFAct2 As List(Of factura)
            vListFAct2 = factura.FillListByIds(vFlM.Select(Function(l) l.factura_id).Distinct.Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
            factura.CargarRelaciones(vListFAct2, vFlM, True)

            Dim vListFacNCC As List(Of IGrouping(Of Integer, factura))
            vListFacNCC = vListFAct2.GroupBy(Function(x) x.entidad_id).ToList

            ' Counts entity groups where the invoice found for this row's seller has a positive
            ' id.
            vCobertura.vCantNClieCCAnt = vListFacNCC.Where(Function(x) x.ToList.Find(Function(y) y.Factura.usuario_id = vCobertura.Factura.usuario_id).Factura.id > 0).ToList.Count
            vCobertura.vCantNClieAlta = vListEntidad.Where(Function(x) x.Factura Is Nothing).ToList.Count()
            ' Branches of the seller with at least one vRecorridos.
            vCobertura.vCantClieZona = ug.Group.First.Factura.Usuario.vListaClientesSucursal.Where(Function(c) c.vRecorridos > 0).ToList.Count
            vLista.Add(vCobertura)
        Next

        Dim vList As List(Of clsCobertura) = vLista

        ' Rows are regrouped on the same seller, zone and brand key, now read from the stored
        ' Factura and FacturaLinea, and the labels come from each group's first row.
        Dim vAListGroupFinal = vList.GroupBy(Function(a) New With {Key a.Factura.usuario_id, Key a.Factura.ClienteSucursal.zona_id, Key .marca_id = If(a.FacturaLinea.Producto.marca_id > 0, a.FacturaLinea.Producto.marca_id, a.FacturaLinea.Producto_stk.marca_id)}, Function(a, b) New With {a.usuario_id, a.zona_id, a.marca_id, .Group = b})
        ' The percentage guards against a zero divisor: with vCantClieCCAnt 3, vCantClieSCAnt 2
        ' and vCantClieAlta 5 summing to 10, and vCantClieZona 40 plus vCantClieNoZona 0, it gives
        ' 10 * 100 / 40 = 25; with both divisor terms at 0 it gives 0.
        Dim vListFinal =
        From xg In vAListGroupFinal
        Select New With {
                                .vCodZona = xg.Group.First.vCodZona,
                                .vApeyNomV = xg.Group.First.vApeyNomV,
                                .vMarcaDesc = xg.Group.First.vMarcaDesc,
                                .vCantClieAlta = xg.Group.Sum(Function(x) x.vCantClieAlta),
                                .vCantClieCCAnt = xg.Group.Sum(Function(x) x.vCantClieCCAnt),
                                .vCantClieSCAnt = xg.Group.Sum(Function(x) x.vCantClieSCAnt),
                                .vCantNClieAlta = xg.Group.Sum(Function(x) x.vCantNClieAlta),
                                .vCantNClieCCAnt = xg.Group.Sum(Function(x) x.vCantNClieCCAnt),
                                .vCantNClieSCAnt = xg.Group.Sum(Function(x) x.vCantNClieSCAnt),
                            .vCantCliOrigAlta = xg.Group.Sum(Function(x) x.vCantClieCCAnt) + xg.Group.Sum(Function(x) x.vCantClieSCAnt) + xg.Group.Sum(Function(x) x.vCantClieAlta),
                            .vCantCliOrigAltaSC = xg.Group.Sum(Function(x) x.vCantNClieCCAnt) + xg.Group.Sum(Function(x) x.vCantNClieSCAnt),
                            .vCantClieRNZ = xg.Group.Sum(Function(x) x.vCantClieZona) + xg.Group.Sum(Function(x) x.vCantClieNoZona),
                            .vPorcClieRealizoVta = If(xg.Group.Sum(Function(x) x.vCantClieZona) > 0 Or xg.Group.Sum(Function(x) x.vCantClieNoZona) > 0,
                                       (xg.Group.Sum(Function(x) x.vCantClieCCAnt) + xg.Group.Sum(Function(x) x.vCantClieSCAnt) + xg.Group.Sum(Function(x) x.vCantClieAlta)) * 100 / (xg.Group.Sum(Function(x) x.vCantClieZona) + xg.Group.Sum(Function(x) x.vCantClieNoZona)),
                                       0),
                            .vCantClieFacR = xg.Group.Sum(Function(x) x.vCantClieZona),
                            .vCantClieFacNR = xg.Group.Sum(Function(x) x.vCantClieNoZona),
                            .vCantClieIns = xg.Group.Sum(Function(x) x.vCantClieSCompra)
        }
        ' The rows are sorted by seller name, and since the function declares no return type,
        ' callers receive the list as Object.
        Return vListFinal.OrderBy(Function(a) a.vApeyNomV).ToList

    End Function


End Class
