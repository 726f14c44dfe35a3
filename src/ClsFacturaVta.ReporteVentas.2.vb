' Builds a per-seller, per-brand sales report for a date range. It reads the class's lstUsuario
' and lstMarca, so both must be set before the call. The data goes from invoices to their lines,
' is filtered by brand, then joined and grouped.
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modReportes
Imports modStock
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "REPORTES"
    Public Function CargarFacturasReporteVentas(Fdesde As Date, Fhasta As Date, agruparPor As String)
        Dim facturas As New List(Of factura)
        Dim lineas As New List(Of factura_linea)
        ' Gets client invoices (proveedor_id = 0) in the range, without annulled ones, for the
        ' sellers' entidad_id values; an empty lstUsuario drops the seller filter entirely.
        facturas = factura.FillListByParameters(ClsVariablesSesion.Instancia.getConn, "", Fdesde, Fhasta, 0, True, "CLIENTE", 0, "AMBOS", False, 0, 0, Nothing, 0, 0, False, 0, 0, Nothing, 0, False, False, lstUsuario.Select(Function(v) v.entidad_id).ToList(), Nothing, Nothing, Nothing, Nothing, Nothing)
        lineas = factura_linea.FillListByFacturaIDS(facturas.Select(Function(f) f.id).Distinct().ToList(), ClsVariablesSesion.Instancia.getConn)
        ' Drops exchange lines and keeps a line only if its product's brand, or a
        ' promotion-product line's promotion brand, is in lstMarca; an empty lstMarca leaves no
        ' lines.
        lineas = lineas.Where(Function(l) Not l.vEsCambio AndAlso lstMarca.Exists(Function(m) (l.producto_id > 0 AndAlso m.marca_id = l.Producto.marca_id) OrElse (m.marca_id = l.vProductoPromocionAdic.marca_id AndAlso l.vEsLineaPromocionProducto))).ToList()
        ' Invoices without kept lines vanish in the join. SubtotalSinIva subtracts each distinct
        ' invoice's promotion-line subtotals, taken from its full line list.
        Dim res = From f In facturas Join fl In lineas On f.id Equals fl.factura_id
                  Group By usuario_id = f.usuario_id, marca_id = If(fl.producto_id > 0, fl.Producto.marca_id, If(fl.vEsLineaPromocionProducto, fl.vProductoPromocionAdic.marca_id, 0)) Into Group
                  Select New With
                            {
                              .Zona = Group.First.f.ClienteSucursal.Zona.codigo,
                              .ApeyNomV = CType(Group.First.f.Usuario, entidad).ApeyNom,
                              .Marca = If(Group.First.fl.producto_id > 0, Group.First.fl.Producto.MarKa.descripcion, Group.First.fl.vProductoPromocionAdic.MarKa.descripcion),
                              .cantidad = Group.Distinct.Where(Function(x) Not x.fl.vEsLineaPromocionProducto).Sum(Function(x) x.fl.cantidad),
                              .cantTickets = Group.GroupBy(Function(x) x.f.id).Count,
                              .SubtotalSinIvaSinPriceList = Group.Distinct.Sum(Function(x) x.fl.vSubtotalSinIva),
                              .SubtotalSinIva = Group.Distinct.Sum(Function(x) x.fl.v_Subtotal) - Group.Select(Function(x) x.f).Distinct.Sum(Function(fac) fac.lst_FacturaLinea.Where(Function(pl) pl.vEsLineaPromocion).Sum(Function(pl) pl.v_Subtotal))
                            }
        res = res.OrderBy(Function(a) a.ApeyNomV).ToList()
        Return res
    End Function

#End Region
End Class
