Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La pantalla de venta con notas de crédito, promociones y cheques.</summary>
<Collection("BaseDatos")>
Public Class FacturaExistenciaNotasTests
    ''' <summary>
    ''' Binding flags used to read the non-public Cls field of the note and sale screens.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>Una factura guardada de dos unidades de un producto con cuenta contable y una de otro del mismo rubro.</summary>
    Private Shared Function FacturaGuardada(ByRef prod As producto, ByRef otro As producto) As factura
        ' NuevaVenta fills prod through ByRef with the product of the new sale.
        Dim fac = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS NOTA", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO NOTA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        ' The product gets a rubro tied to an account, which the invoice's accounting entry needs.
        prod.rubro_id = r.id
        prod.Update(conn, Nothing)
        otro = New producto With {.descripcion = "PRUEBA OTRO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .rubro_id = r.id}
        otro.Insert(conn, Nothing)
        ' Ten units of the second product in warehouse 1, so the credit note can later be checked
        ' to return the stock to 10.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, otro.id, 10D, 1)
        ' One unit of the second product at 121 with VAT 21.
        fac.lst_FacturaLinea.Add(New factura_linea With {.producto_id = otro.id, .descripcion = otro.descripcion, .cantidad = 1D, .precio = 121D, .iva = 21D, .deposito_id = 1})
        ' The payment is raised to 363 to match the total including the added line.
        fac.lst_Pago(0).importe = 363D
        Return ClsFacturaVtaTests.Facturar(fac).Factura
    End Function

    <Fact>
    Public Sub LaPreNotaDeCreditoSeFacturaDesdeLaPantallaDeVenta()
        Dim prod As producto = Nothing, otro As producto = Nothing
        Dim fac = FacturaGuardada(prod, otro)
        ' La prenota de toda la factura (las dos líneas), guardada por FrmPreNotaCD.
        Using frm As New FrmPreNotaCD("CREDITO", fac)
            frm.Show()
            ' Cls is read through GetType(FrmNotaCD), because GetField does not find private
            ' fields declared on a base type when called on the derived type.
            Dim nota = CType(GetType(FrmNotaCD).GetField("Cls", Flags).GetValue(frm), ClsFacturaVta)
            Dim avisosNota = FacturaExistenciaTests.Respondiendo(Sub() Pantalla.Clic(frm, "btnGuardar"))
            ' A prefactura id above 0 shows the prenota was saved; on failure, the message lists
            ' the dialog texts.
            Assert.True(nota.Prefactura.id > 0, String.Join(" | ", avisosNota))
        End Using
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim avisos As List(Of String)
        Using frm As New FrmAdmPrefacturas(cli)
            frm.Show()
            ' The prenota is loaded from the client's prefacturas list and invoiced through
            ' FrmAdmPrefacturasTests.GuardandoLaVenta.
            avisos = FrmAdmPrefacturasTests.GuardandoLaVenta(Sub() Clic(frm, "btnCargarFactura"))
        End Using
        ' All invoices of the client are loaded, and only the credit notes are kept.
        Dim nc = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", cli.id).Where(Function(f) f.tipo_factura = "NOTA DE CREDITO").ToList
        ' Exactly one credit note must exist; on failure, the dialog texts explain why.
        Assert.True(nc.Count = 1, String.Join(" | ", avisos))
        ' The credit note reverses the whole invoice: −363.
        Assert.Equal(-363D, nc(0).v_TotalFactura)
        ' Each credit line must refer back to one original line. The credit side is sorted by id
        ' and compared with the original lines in list order.
        Assert.Equal(fac.lst_FacturaLinea.Select(Function(l) l.id), nc(0).lst_FacturaLinea.Select(Function(l) l.CredDeb.factura_linea_id).OrderBy(Function(i) i))
        ' Las unidades de los dos productos vuelven a la existencia.
        Assert.Equal({10D, 10D}, {ClsFacturaVtaTests.Existencia(prod.id), ClsFacturaVtaTests.Existencia(otro.id)})
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", nc(0).proceso_id)
        Assert.NotEmpty(asiento)
        ' The entry of the credit note must balance: total debits equal total credits.
        Assert.Equal(asiento.Sum(Function(l) l.debe), asiento.Sum(Function(l) l.haber))
    End Sub

    ''' <summary>La pantalla de venta de prueba para un cliente nuevo, con dos unidades de un producto con cuenta contable elegidas de la existencia.</summary>
    Private Shared Function VentaConProducto(ByRef cls As ClsFacturaVta) As FrmFacturaExistencia
        ' Builds a sale with its own account and rubro, and sets the product's sale price to 100.
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS PROMO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO PROMO", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        prod.rubro_id = r.id
        prod.precio_vta = 100D
        prod.Update(conn, Nothing)
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, conn)
        ' The screen is opened for the sale's client, filled in from the database.
        Dim frm = FacturaExistenciaTests.BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, False, cli))
        ' Showing runs under Respondiendo so any dialog raised while opening gets answered.
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        cls = CType(GetType(FrmFacturaExistencia).GetField("Cls", Flags).GetValue(frm), ClsFacturaVta)
        ' Instead of typing in the search, the existence dialog gets its selection through Tag and
        ' closes with OK.
        Pantalla.ConDialogos(Sub() FacturaExistenciaTests.Clic(frm, "btnBuscarProductoStk"),
                             Sub(d)
                                 ' The chosen row is the product in warehouse 1 with 2 units.
                                 d.Tag = New List(Of npProductoExistencia) From {New npProductoExistencia(New producto_cantidad With {.producto_id = prod.id, .Producto = prod, .deposito_id = 1, .cantidad = 2})}
                                 d.DialogResult = DialogResult.OK
                             End Sub)
        Return frm
    End Function

    ''' <summary>Una promoción vigente, con su cuenta contable, con una línea del tipo y valor dados; devuelve su descripción.</summary>
    Private Shared Function Promocion(tipo As String, valor As Decimal) As String
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PROMO VENTA " & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim c As New cuenta With {.descripcion = "DESCUENTOS Y RECARGOS", .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim p As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1), .cuenta_id = c.id, .cuenta_recargo_id = c.id}
        p.Insert(conn, Nothing)
        ' The value passed in, percentage or amount according to tipo, is stored in the line's
        ' descuento field.
        Call New promocion_linea With {.promocion_id = p.id, .descripcion = desc, .tipo = tipo, .descuento = valor}.Insert(conn, Nothing)
        Return desc
    End Function

    ''' <summary>Hace la acción eligiendo en DlgPromocion la promoción dada y contestando las cantidades con todas las unidades; devuelve los avisos.</summary>
    Private Shared Function EligiendoPromocion(accion As Action, desc As String) As List(Of String)
        Dim avisos As New List(Of String)
        Pantalla.ConDialogos(accion, Sub(d)
                                         If TypeOf d Is modStock.DlgPromocion Then
                                             Pantalla.Campo(Of TextBox)(d, "txtBuscar").Text = desc
                                             Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                         ElseIf TypeOf d Is modFunciones.FrmIngresar Then
                                             Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                         Else
                                             ' Closing without a result keeps an unexpected notice
                                             ' from blocking the action.
                                             avisos.Add(d.Text)
                                             d.Close()
                                         End If
                                     End Sub)
        Return avisos
    End Function

    ''' <summary>
    ''' Pays the whole current total in payment form 1 and saves. Reloading the invoice by id shows
    ''' it really reached the database.
    ''' </summary>
    Private Shared Sub CobrarYGuardar(frm As FrmFacturaExistencia, cls As ClsFacturaVta)
        cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = cls.Factura.v_TotalFactura})
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm))
        Assert.True(cls.Factura.id > 0 AndAlso New factura().Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
    End Sub

    <Fact>
    Public Sub LaPromocionGeneralDescuentaDelTotalUnaSolaVez()
        BaseDatos.AbrirSesion()
        Dim cls As ClsFacturaVta = Nothing
        Using frm = VentaConProducto(cls)
            Dim total = cls.Factura.v_TotalFactura
            Dim desc = Promocion("PORCENTAJE", 10D)
            EligiendoPromocion(Sub() FacturaExistenciaTests.Clic(frm, "btnPromocion"), desc)
            ' A 10 PORCENTAJE promotion leaves 90% of the total, so 200 becomes 180. Both sides
            ' are rounded to 2 decimals so cent fractions do not fail the comparison.
            Assert.Equal(Math.Round(total * 0.9D, 2), Math.Round(cls.Factura.v_TotalFactura, 2))
            ' Una segunda promoción general no se admite.
            EligiendoPromocion(Sub() FacturaExistenciaTests.Clic(frm, "btnPromocion"), desc)
            ' After the second attempt there is still exactly one promotion line.
            Assert.Single(cls.Factura.lst_FacturaLinea, Function(l) l.vEsLineaPromocion)

            CobrarYGuardar(frm, cls)
        End Using
        Dim guardada As New factura
        guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        ' The entry found by the invoice's proceso_id must exist and balance.
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", guardada.proceso_id)
        Assert.NotEmpty(asiento)
        Assert.Equal(asiento.Sum(Function(l) l.debe), asiento.Sum(Function(l) l.haber))
    End Sub

    <Fact>
    Public Sub ElDescuentoYElRecargoDeLineaCambianElTotal()
        BaseDatos.AbrirSesion()
        Dim cls As ClsFacturaVta = Nothing
        Using frm = VentaConProducto(cls)
            Dim total = cls.Factura.v_TotalFactura
            Dim grilla = Pantalla.Control(Of DataGridView)(frm, "dgvLineas")
            ' The row is both marked selected and chosen, because the discount and recharge
            ' buttons work on the chosen line.
            grilla.Rows(0).Selected = True
            Pantalla.Elegir(grilla, grilla.Rows(0))
            ' A 10% discount on that line brings the total to 90% of the original.
            EligiendoPromocion(Sub() FacturaExistenciaTests.Clic(frm, "btnDescuento"), Promocion("PORCENTAJE", 10D))
            Assert.Equal(Math.Round(total * 0.9D, 2), Math.Round(cls.Factura.v_TotalFactura, 2))
            ' Con la promoción puesta, el mismo botón la quita; después va el recargo.
            EligiendoPromocion(Sub() FacturaExistenciaTests.Clic(frm, "btnRecargo"), "")
            Assert.Equal(total, cls.Factura.v_TotalFactura)
            ' A recharge of 5 as an amount (IMPORTE) must raise the total above the original.
            EligiendoPromocion(Sub() FacturaExistenciaTests.Clic(frm, "btnRecargo"), Promocion("IMPORTE", 5D))
            Assert.True(cls.Factura.v_TotalFactura > total)

            CobrarYGuardar(frm, cls)
        End Using
    End Sub

    <Fact>
    Public Sub ElChequeDeTercerosPagaLaVentaYSeGuarda()
        BaseDatos.AbrirSesion()
        Dim cls As ClsFacturaVta = Nothing
        ' A random eight-digit cheque number, so the lookup by number at the end finds only this
        ' cheque.
        Dim nro = New Random().Next(10000000, 99999999).ToString
        Using frm = VentaConProducto(cls)
            ' Sin banco ni número el cheque no se acepta; con ellos, paga lo que falta.
            Dim motivo = ""
            ' The handler runs for the cheque dialog. motivo doubles as a flag: the first time,
            ' the dialog is accepted empty to capture the rejection message, then the bank and
            ' number are filled in and it is accepted again.
            Pantalla.ConDialogos(Sub() FacturaExistenciaTests.Clic(frm, "btnCheques"),
                                 Sub(d)
                                     If motivo = "" Then
                                         Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                         motivo = Pantalla.Campo(Of Label)(d, "lblMensaje").Text
                                     End If
                                     Pantalla.Campo(Of TextBox)(d, "txtBanco").Text = "BANCO NACION"
                                     Pantalla.Campo(Of TextBox)(d, "txtNroCheque").Text = nro
                                     Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                 End Sub)
            Assert.Equal("Ingrese el banco y el número del cheque.", motivo)
            ' The cheque is the only payment and covers the whole total.
            Dim pago = Assert.Single(cls.Factura.lst_Pago)
            Assert.Equal(cls.Factura.v_TotalFactura, pago.importe)

            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm))
            Assert.True(cls.Factura.id > 0 AndAlso New factura().Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        End Using
        ' The saved cheque is found by its number, and its amount equals the invoice total.
        Dim cheque = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of cheque)(Nothing, "nro_cheque", nro))
        Assert.Equal(cls.Factura.v_TotalFactura, cheque.importe)
    End Sub
End Class
