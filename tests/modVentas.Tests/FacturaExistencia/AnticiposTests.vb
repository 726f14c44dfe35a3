Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La venta que descuenta la seña que el cliente pagó antes, hasta su asiento contable.</summary>
Public Class AnticiposTests
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>Vende al cliente un producto de 363 y aplica la seña de 121 que pagó antes con una factura oficial o de prueba.</summary>
    Private Shared Function VentaConSenia(conciliado As Boolean, seniaConciliada As Boolean, ivaSenia As Decimal, ByRef frm As FrmFacturaExistencia) As ClsFacturaVta
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "SENIA", .ApeyNom = "CLIENTE CON SENIA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The seña is an earlier sale invoice to the same client, official or test according to
        ' seniaConciliada; putting the client id in nro_factura gives each new client its own
        ' number.
        Dim senia As New factura With {.tipo_factura = "VENTA", .conciliado = seniaConciliada, .entidad_id = cli.id, .sucursal_id = 1, .fecha = ClsMain.FechaHoy, .nro_factura = "0001-" & cli.id}
        senia.Insert(conn, Nothing)
        ' A single line of 121 carries the seña. Its IVA comes from the caller, so a taxed seña
        ' can be applied to a sale with no IVA.
        Call New factura_linea With {.factura_id = senia.id, .servicio_id = 11000, .descripcion = "SENIA", .cantidad = 1, .precio = 121D, .iva = ivaSenia}.Insert(conn, Nothing)

        ' The third constructor argument makes the sale official (True) or a test sale (False),
        ' the same as the conciliado parameter.
        frm = FacturaExistenciaTests.BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, conciliado, cli, True, Nothing, "", False))
        Dim f = frm
        ' Show runs inside Respondiendo so that messages raised while the screen loads get an
        ' answer and do not stop the test.
        FacturaExistenciaTests.Respondiendo(Sub() f.Show())
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' The account, rubro and product are created in a chain so that the sale line has a rubro
        ' with an account its entry can post to.
        Dim c As New cuenta With {.descripcion = "VENTAS SENIA", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO SENIA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim p As New producto With {.cod_bar = "SE" & cli.id, .descripcion = "PRODUCTO SENIA", .precio_vta = 363D, .rubro_id = r.id}
        p.Insert(conn, Nothing)
        ' The 363 line goes straight into the invoice's line list as a new row. It carries 21 IVA
        ' on an official sale and none on a test sale.
        cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = cls.Factura, .moneda_id = 1, .Producto = p, .producto_id = p.id,
                                         .descripcion = p.descripcion, .cod_bar = p.cod_bar, .deposito_id = 1, .cantidad = 1, .precio = 363D, .iva = If(conciliado, 21, 0)})
        ' The anticipos dialog is modal, so the click below does not return until it closes. Ticks
        ' from this timer still run during the modal loop, select the first seña and accept. Ticks
        ' that fire before the dialog is open do nothing.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   Dim dlg = Application.OpenForms.OfType(Of DlgAnticiposCliente).FirstOrDefault(Function(x) x.Modal)
                                   If dlg Is Nothing Then Return
                                   CType(Campo(dlg, "dgvAnticipos"), DataGridView).Rows(0).Selected = True
                                   FacturaExistenciaTests.Clic(dlg, "btnAceptar")
                               End Sub
            t.Start()
            ' This call blocks until the timer's handler accepts the dialog. The timer is then
            ' disposed when the Using block ends.
            FacturaExistenciaTests.Clic(frm, "btnAgregarAnticipo")
        End Using
        Return cls
    End Function

    ''' <summary>Cobra en efectivo lo que falta y guarda: la venta queda con su asiento balanceado.</summary>
    Private Shared Sub Guardar(frm As FrmFacturaExistencia, cls As ClsFacturaVta, importe As Decimal)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The rest is paid with payment form 1, for the amount the caller passes.
        cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = importe})
        ' The messages shown while saving become the failure text of the next assertion.
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm))
        ' Fill only succeeds if the invoice was actually written under its id.
        Assert.True(New factura().Fill(cls.Factura.id, conn), String.Join(" | ", avisos))
        ' The journal entries of the sale are the libro_diario rows that share its proceso_id.
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListWhere(Of libro_diario)(conn, "proceso_id = @p0", cls.Factura.proceso_id)
        Assert.NotEmpty(asiento)
        ' Balanced means total debe equals total haber across those rows.
        Assert.Equal(asiento.Sum(Function(x) x.debe), asiento.Sum(Function(x) x.haber))
    End Sub

    ''' <summary>Oficial, o en prueba (sin asiento de IVA) aunque la seña que se aplica lleve IVA.</summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub LaVentaQueAplicaUnaSeniaSeGuardaConSuAsientoBalanceado(conciliado As Boolean)
        Dim frm As FrmFacturaExistencia = Nothing
        ' The seña is official exactly when the sale is, and it carries 21 IVA even on the test
        ' sale.
        Dim cls = VentaConSenia(conciliado, conciliado, 21, frm)
        ' The seña is taken off the total: 363 − 121 = 242.
        Assert.Equal(242D, cls.Factura.v_TotalFactura)
        ' Cash covers the whole remaining total, so nothing is left to pay.
        Guardar(frm, cls, cls.Factura.v_TotalFactura)
        frm.Dispose()
    End Sub

    ''' <summary>La seña de una factura de prueba entra en la venta oficial como pago, con su nota de crédito de prueba.</summary>
    <Fact>
    Public Sub LaSeniaDePruebaEnUnaVentaOficialSePagaConSuNotaDeCredito()
        Dim frm As FrmFacturaExistencia = Nothing
        ' A test seña with no IVA, applied to an official sale.
        Dim cls = VentaConSenia(True, False, 0, frm)
        ' Here the total stays at 363, and the seña appears as a 121 payment instead (next line).
        Assert.Equal(363D, cls.Factura.v_TotalFactura)
        Assert.Equal(121D, cls.Factura.lst_Pago.Single.importe)
        ' Cash covers the rest: 363 − 121 = 242.
        Guardar(frm, cls, 242D)
        ' Single also checks that saving produced exactly one credit note for this client.
        Dim nc = TablaDB.ClsEntidadAbstract.FillListWhere(Of factura)(ClsVariablesSesion.Instancia.getConn, "tipo_factura = 'NOTA DE CREDITO' AND entidad_id = @p0", cls.Factura.entidad_id)
        Assert.False(nc.Single.conciliado)
        frm.Dispose()
    End Sub
End Class
