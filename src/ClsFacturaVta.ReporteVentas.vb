' Builds per-seller, per-brand sales totals for invoices between two dates. Customer invoices
' limited to the users in lstUsuario are loaded first, then their lines, which are filtered to
' brands in lstMarca and joined back to their invoices, grouped by seller and brand. Each group
' reports zone, seller, brand, units excluding promotion-product lines, distinct invoice count,
' net amount, and final amount less the subtotal of each invoice's promotion lines.
Imports modEntities
Imports MySql.Data.MySqlClient
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    Public Function CargarFacturasReporteVentas(Fdesde As Date, Fhasta As Date, agruparPor As String)
        Dim lst As New List(Of factura)
        Dim lstLineas As New List(Of factura_linea)

        'Traigo las facturas
        lst = factura.FillListByParameters(ClsVariablesSesion.Instancia.getConn, "", Fdesde, Fhasta, 0, True, "CLIENTE", 0, "AMBOS", False, 0, 0, Nothing, 0, 0, False, 0, 0, Nothing, 0, False, False, lstUsuario.Select(Function(v) v.entidad_id).ToList, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Traigo las líneas
        lstLineas = factura_linea.FillListByFacturaIDS(lst.Select(Function(f) f.id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)

        ' Exchange lines are dropped; a line stays only if its own product's brand, or for a
        ' promotion product line its additional product's brand, is in lstMarca.
        lstLineas = lstLineas.Where(Function(l) Not l.vEsCambio AndAlso lstMarca.Exists(Function(m) (l.producto_id > 0 AndAlso l.Producto.marca_id = m.id) OrElse (l.vEsLineaPromocionProducto AndAlso l.vProductoPromocionAdic.marca_id = m.id))).ToList

        'Ahora comienzo a hacer los Joins
        Dim lstFinal = From f In lst Join fl In lstLineas
                       On f.id Equals fl.factura_id
                       Group By usuario_id = f.usuario_id,
                        marca_id = If(fl.producto_id > 0, fl.Producto.marca_id, If(fl.vEsLineaPromocionProducto, fl.vProductoPromocionAdic.marca_id, 0))
                       Into Group
                       Select New With {
                        .vCodZona = Group.First.f.ClienteSucursal.Zona.codigo,
                        .ApeyNomV = Group.First.f.Usuario.ApeyNom,
                        .vMarcaDesc = lstMarca.Find(Function(m) m.id = marca_id).descripcion,
                        .vCantProdMarca = Group.Distinct.Where(Function(g) Not g.fl.vEsLineaPromocionProducto).Sum(Function(x) x.fl.cantidad),
                        .vCantFacturas = Group.GroupBy(Function(g) g.f.id).Count,
                        .vImpNeto = Group.Distinct.Sum(Function(x) x.fl.vSubtotalSinIva),
                        .vImpFinales = Group.Distinct.Sum(Function(x) x.fl.v_Subtotal) - Group.GroupBy(Function(g) g.f.id).Sum(Function(gf) gf.First.f.lst_FacturaLinea.Where(Function(fl) fl.vEsLineaPromocion).Sum(Function(fl) fl.v_Subtotal))
                      }

        ' Rows are sorted by seller name; the function declares no return type, so callers receive
        ' the list as Object.
        Return lstFinal.OrderBy(Function(a) a.ApeyNomV).ToList
    End Function

End Class
