Imports modEntities
Imports Xunit

''' <summary>Los trabajos de ClsFacturaVta como los llaman las pantallas: factura, nota de crédito, anulación y prefactura.</summary>
Public Class ClsFacturaVtaTests

    ''' <summary>
    ''' Stock of a product in depot 1; when no producto_cantidad row exists yet the stock counts as
    ''' 0.
    ''' </summary>
    Friend Shared Function Existencia(productoId As Integer) As Decimal
        Dim pc = TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(Nothing, "producto_id", productoId, "deposito_id", 1).FirstOrDefault
        Return If(pc Is Nothing, 0D, pc.cantidad)
    End Function

    ''' <summary>Un producto con 10 unidades en el depósito 1 y un cliente, como los que elige la pantalla de venta.</summary>
    Friend Shared Function NuevaVenta(ByRef prod As producto) As factura
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Twelve characters of a new GUID give each run its own barcode, so products from earlier
        ' runs do not collide.
        prod = New producto With {.descripcion = "PRUEBA VENTA", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' Ten units in depot 1 are the base the stock asserts compare with: 8 after selling 2,
        ' back to 10 after a credit note or an annulment.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)
        Dim cli As New cliente With {.nombre = "CLIENTE PRUEBA", .ApeyNom = "CLIENTE PRUEBA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)

        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1,
                                     .usuario_id = 1, .entidad_id = cli.id, .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy, .vRealAdic = True}
        ' Two units at 121 make 242, exactly the single payment on the next line.
        fac.lst_FacturaLinea = New List(Of factura_linea) From {
            New factura_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 2D, .precio = 121D, .iva = 21D, .deposito_id = 1}}
        fac.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 1, .importe = 242D}}
        Return fac
    End Function

    ''' <summary>
    ''' Saves a sale in one transaction in the screen's order: IniciarTrn,
    ''' PersistirFacturaVenta(False), Commit. The returned object still holds the invoice with the
    ''' ids it got when saved.
    ''' </summary>
    Friend Shared Function Facturar(fac As factura) As ClsFacturaVta
        Dim cls As New ClsFacturaVta With {.Factura = fac}
        cls.IniciarTrn()
        cls.PersistirFacturaVenta(False)
        cls.gettrn.Commit()
        Return cls
    End Function

    ''' <summary>La nota de crédito de toda la factura (o de cantidad unidades de cada línea), guardada como la pantalla de venta (la mercadería vuelve al depósito 1).</summary>
    Friend Shared Function NotaDeCredito(fac As factura, Optional cantidad As Decimal = 0) As ClsFacturaVta
        ' NotaFromFactura builds the credit note from fac; each line is then sent to depot 1 so
        ' the goods return where NuevaVenta took them from.
        Dim cls As New ClsFacturaVta
        cls.NotaFromFactura("CREDITO", fac, True)
        cls.Factura.lst_FacturaLinea.ForEach(Sub(l) l.deposito_id = 1)
        ' A positive cantidad gives every line that same quantity, not a share of the invoice; 0
        ' keeps the invoice's quantities.
        If cantidad > 0 Then cls.Factura.lst_FacturaLinea.ForEach(Sub(l) l.cantidad = cantidad)
        cls.IniciarTrn()
        cls.PersistirNotaCredito()
        cls.gettrn.Commit()
        Return cls
    End Function

    <Fact>
    Public Sub LaFacturaGuardaLineasPagoStockYAsiento()
        Dim prod As producto = Nothing
        Dim fac = Facturar(NuevaVenta(prod)).Factura

        Dim guardada As New factura
        guardada.FillByfactura(fac.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Single(guardada.lst_FacturaLinea)
        Assert.Equal(242D, guardada.lst_Pago.Sum(Function(p) p.importe))
        ' Ten units less the two sold leaves 8.
        Assert.Equal(8D, Existencia(prod.id))
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", fac.proceso_id)
        Assert.NotEmpty(asiento)
        ' The ledger rows of the invoice's proceso must balance: total debe equals total haber.
        Assert.Equal(asiento.Sum(Function(l) l.debe), asiento.Sum(Function(l) l.haber))
    End Sub

    <Fact>
    Public Sub LaNotaDeCreditoDevuelveLaMercaderiaDeLaFactura()
        Dim prod As producto = Nothing
        Dim fac = Facturar(NuevaVenta(prod)).Factura

        Dim cls = NotaDeCredito(fac)

        ' Notes are looked up by the client created for this test, so only this test's note can
        ' match.
        Dim notas = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", fac.entidad_id, "tipo_factura", "NOTA DE CREDITO")
        Assert.Single(notas)
        ' The note's line points back to the invoice line it credits through
        ' CredDeb.factura_linea_id.
        Assert.Equal(fac.lst_FacturaLinea.First.id, notas(0).lst_FacturaLinea.First.CredDeb.factura_linea_id)
        ' The two credited units go back to depot 1, so stock returns from 8 to 10.
        Assert.Equal(10D, Existencia(prod.id))
    End Sub

    <Fact>
    Public Sub LaAnulacionMarcaLaFacturaYReponeElStock()
        Dim prod As producto = Nothing
        Dim cls = Facturar(NuevaVenta(prod))

        cls.IniciarTrn()
        ' The annulment runs in its own transaction on the same ClsFacturaVta that saved the
        ' invoice; depot 1 receives the goods back.
        cls.AnularFactura(DepositoProdSinOTId:=1, strMotivo:="PRUEBA")
        cls.gettrn.Commit()

        Dim anulada As New factura
        anulada.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        ' A value of anulado above 0 marks the invoice as annulled.
        Assert.True(anulada.anulado > 0)
        Assert.Equal(10D, Existencia(prod.id))
    End Sub

    ''' <summary>La línea de la factura se entrega en dos órdenes de entrega, de una unidad cada una.</summary>
    Friend Shared Function DosOrdenesDeEntrega(fac As factura) As factura_linea
        ' Two pending orders of one unit each cover the line's two units.
        Dim fl = fac.lst_FacturaLinea.First
        For i = 1 To 2
            Dim oe As New orden_entrega With {.entidad_id = fac.entidad_id, .sucursal_id = 1, .usuario_id = 1, .fechahora = ClsMain.FechaHora, .estado = "PENDIENTE"}
            oe.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
            Dim oel As New orden_entrega_linea With {.Orden_entrega_id = oe.id, .factura_linea_id = fl.id, .producto_id = fl.producto_id, .cantidad = 1D, .deposito_id = 1}
            oel.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Next
        ' Clearing the line's cached order lines makes the next read include the two just
        ' inserted.
        fl.lst_OrdenEntregaLinea = Nothing
        Return fl
    End Function

    <Fact>
    Public Sub LaAnulacionAnulaLasDosOrdenesDeEntregaDeUnaLinea()
        Dim prod As producto = Nothing
        Dim cls = Facturar(NuevaVenta(prod))
        Dim fl = DosOrdenesDeEntrega(cls.Factura)

        cls.IniciarTrn()
        ' With tieneOrdenesEntrega set, both order lines of the invoice line must come back
        ' annulled.
        cls.AnularFactura(DepositoProdSinOTId:=1, tieneOrdenesEntrega:=True, strMotivo:="PRUEBA")
        cls.gettrn.Commit()

        Dim lineas = TablaDB.ClsEntidadAbstract.FillListBy(Of orden_entrega_linea)(Nothing, "factura_linea_id", fl.id)
        Assert.Equal(2, lineas.Count)
        Assert.All(lineas, Sub(l) Assert.True(l.vEstaAnulada))
    End Sub

    <Fact>
    Public Sub LaPrefacturaSeConvierteEnFactura()
        Dim prod As producto = Nothing
        Dim venta = NuevaVenta(prod)
        ' Pagada con un vale del cliente: su comprobante pasa a la factura.
        venta.lst_Pago.Single.PagoVale.entidad_id = venta.entidad_id
        venta.lst_Pago.Single.PagoVale.lstPagoValeLinea.Add(New pago_vale_linea With {.cuota = 1, .importe = 242D, .nro_comprobante = 77})
        Dim cls = PrefacturaGuardada(venta)
        ' The conversion reads from the prefactura loaded from the database; the vale's
        ' comprobante 77 must reach the new invoice's payment.
        Assert.True(cls.CargarFacturaFromPrefactura(True))
        Assert.Equal(77, cls.Factura.lst_Pago.Single.PagoVale.lstPagoValeLinea.Single.nro_comprobante)
        cls.Factura.pto_vta_id = 1
        cls.IniciarTrn()
        cls.PersistirFacturaVenta(False)
        ' UpdatePrefacturaFacturada runs in the same transaction after the invoice is saved, so
        ' the prefactura can store the new invoice id.
        cls.UpdatePrefacturaFacturada()
        cls.gettrn.Commit()

        Dim prefacturada As New prefactura
        prefacturada.FillByprefactura(cls.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(cls.Factura.id, prefacturada.factura_id)
        Assert.Single(cls.Factura.lst_FacturaLinea)
    End Sub

    <Fact>
    Public Sub LaPrefacturaConGarantiaSeparadaPagaUnaVezLaFacturaDeProductos()
        Dim prod As producto = Nothing
        Dim venta = NuevaVenta(prod)
        ' Una garantía de 100 además de los productos (242): 200 en efectivo y el resto (142) en cuenta corriente.
        venta.lst_FacturaLinea.Add(New factura_linea With {.servicio_id = 15000, .descripcion = "GARANTIA", .cantidad = 1D, .precio = 100D, .iva = 21D})
        venta.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 1, .importe = 200D}, New pago With {.forma_pago_id = 2, .importe = 142D}}
        Dim cls = PrefacturaGuardada(venta)
        Dim pv = ClsEnumerados.Instancia.lstPtoVtaSucursal.First(Function(p) p.id = 1)
        ' Both separate invoices use point of sale 1; the call returns True when both could be
        ' built.
        Assert.True(cls.CargarFacturasSeparadasFromPrefactura(pv, "1", pv, "2"))
        ' La garantía la paga la cuenta corriente; la de productos, el efectivo y lo que queda de la cuenta corriente.
        Assert.Equal(100D, cls.FacturaDeGarantias.lst_Pago.Sum(Function(p) p.importe))
        ' Cash 200 plus the 42 left of the 142 on account pays the products' 242, after 100 of the
        ' account went to the warranty.
        Assert.Equal({200D, 42D}, cls.FacturaDeProductos.lst_Pago.OrderByDescending(Function(p) p.importe).Select(Function(p) p.importe))
    End Sub

    ''' <summary>Guarda la venta como prefactura y devuelve una ClsFacturaVta con esa prefactura leída de la base.</summary>
    Private Shared Function PrefacturaGuardada(venta As factura) As ClsFacturaVta
        ' Saving goes through pre, which holds the sale as its Factura; the returned object starts
        ' empty and gets only the stored prefactura, so later conversions work from saved data
        ' alone.
        Dim pre As New ClsFacturaVta With {.Factura = venta}
        With pre.Prefactura
            .entidad_id = venta.entidad_id
            .sucursal_id = 1
            .usuario_id = 1
            .fecha = ClsMain.FechaHoy
            .tipo_factura = "VENTA"
        End With
        pre.IniciarTrn()
        pre.PersistirPrefactura()
        pre.gettrn.Commit()

        Dim cls As New ClsFacturaVta
        cls.Prefactura.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Return cls
    End Function
End Class
