Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Las líneas de la factura de cliente: precio, descuento y recargo, y las teclas de la factura por cantidades.</summary>
Public Class FacturaClienteLineasTests
    ''' <summary>
    ''' These flags reach the form's private and public instance members that the tests call by
    ''' reflection.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' Random suffixes keep promotion descriptions, bar codes and numbers from clashing with rows
    ''' left by earlier runs.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    ''' <summary>Corre la acción contestando los diálogos: la promoción buscada, el dato pedido (o el elemento propuesto) y Sí.</summary>
    Friend Shared Sub Contestando(accion As Action, Optional dato As String = Nothing, Optional promocion As String = Nothing)
        ' The action blocks while its dialogs are modal, so a timer checks every 200 ms and
        ' answers each modal form it finds.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       If TypeOf f Is modStock.DlgPromocion Then
                                           ' The promotion dialog is searched by the description
                                           ' that Promocion returned, then accepted.
                                           CType(Campo(f, "txtBuscar"), TextBox).Text = promocion
                                           CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                       ElseIf TypeOf f Is modFunciones.FrmIngresar Then
                                           ' The value is typed only when one was given and the
                                           ' text box is actually placed in the dialog. Otherwise
                                           ' the dialog is accepted with what it proposes.
                                           If dato IsNot Nothing AndAlso CType(Campo(f, "txtDato"), TextBox).Parent IsNot Nothing Then CType(Campo(f, "txtDato"), TextBox).Text = dato
                                           CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                       ElseIf TypeOf f Is DlgAnticiposCliente Then
                                           Llamar(f, "btnAceptar_Click")
                                       Else
                                           ' Any other modal dialog, such as a confirmation, is
                                           ' answered Yes.
                                           f.DialogResult = DialogResult.Yes
                                       End If
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
    End Sub

    Private Shared Sub Llamar(frm As Form, metodo As String)
        Clic(frm, metodo)
    End Sub

    Private Shared Function Promocion(tipo As String, valor As Decimal) As String
        ' The description is the only key DlgPromocion is searched by, so it carries a random
        ' number to be unique.
        Dim desc = "PROMO LINEA " & _azar.Next(1000000, 9999999)
        ' Starting yesterday puts the promotion in effect today.
        Dim prom As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1)}
        prom.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .descripcion = desc, .tipo = tipo, .descuento = valor}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Return desc
    End Function

    ''' <summary>La factura de cliente abierta con una línea de producto de 3 unidades, elegida en la grilla.</summary>
    Private Shared Function FacturaConLinea(ByRef linea As factura_linea) As FrmFacturaCliente
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "LINEAS", .ApeyNom = "CLIENTE LINEAS", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' Rubro 1001 is the one the price test names in the RUBROS PRODUCTOS MODIFICABLES
        ' parameter. Only products in listed rubros let their price be changed.
        Dim p As New producto With {.cod_bar = "FL" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO LINEA", .precio_vta = 100D, .rubro_id = 1001}
        p.Insert(conn, Nothing)
        Dim frm As New FrmFacturaCliente(cli, True)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        Dim fac = CType(Campo(frm, "Cls"), ClsFacturaVta).Factura
        ' The line is added straight to the invoice as new (EstadoFila N): 3 units at 100 with 21
        ' % VAT.
        linea = New factura_linea With {.EstadoFila = "N", .Factura = fac, .moneda_id = 1, .Producto = p, .producto_id = p.id, .descripcion = p.descripcion,
                                        .cod_bar = p.cod_bar, .deposito_id = 1, .cantidad = 3, .precio = 100D, .iva = 21}
        fac.lst_FacturaLinea.Add(linea)
        ' ActualizarLineas rebuilds the grid from the invoice lines, so the line added directly
        ' appears in it.
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        ' The current cell must be a visible one. The first visible cell of row 0 makes that line
        ' the one the buttons act on.
        dgv.CurrentCell = dgv.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        dgv.Rows(0).Selected = True
        Return frm
    End Function

    <Fact>
    Public Sub ElDescuentoYElRecargoDeLaLineaVanEnSuBonificacion()
        BaseDatos.AbrirSesion()
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Contestando(Sub() Llamar(frm, "btnDescuento_Click"), "1", Promocion("PORCENTAJE", 10D))
        ' A 10 % discount on 3 × 100 gives a bonificacion of 30.
        Assert.Equal(30D, fl.bonificacion)
        ' The discount and its promotion link are cleared, so the surcharge is applied to a line
        ' without one.
        fl.bonificacion = 0 : fl.promocion_linea_id = 0 : fl.Promocion_linea = Nothing
        Contestando(Sub() Llamar(frm, "btnRecargo_Click"), "1", Promocion("IMPORTE", 5D))
        ' An amount surcharge of 5 on each of the 3 units is 15, and it is stored as a negative
        ' bonificacion.
        Assert.Equal(-15D, fl.bonificacion)
    End Sub

    <Fact>
    Public Sub ElPrecioDeLaLineaSeCambiaYSuDescuentoSeQuita()
        BaseDatos.AbrirSesion()
        ' El precio se cambia en los productos de los rubros que nombra el parámetro.
        FacturaExistenciaGuardarTests.CambiarParametro("RUBROS PRODUCTOS MODIFICABLES", "1001")
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Contestando(Sub() Llamar(frm, "btnModificarImporte_Click"), "80")
        Assert.Equal(80D, fl.precio)
        Contestando(Sub() Llamar(frm, "btnDescuento_Click"), "1", Promocion("PORCENTAJE", 10D))
        ' After the price change, 10 % of 3 × 80 = 24.
        Assert.Equal(24D, fl.bonificacion)
        ' Pressing Descuento again with no value and no promotion removes the existing discount.
        ' Both the amount and the promotion link go back to zero.
        Contestando(Sub() Llamar(frm, "btnDescuento_Click"))
        Assert.Equal(0D, fl.bonificacion)
        Assert.Equal(0, fl.promocion_linea_id)
    End Sub

    <Fact>
    Public Sub EnLaFacturaPorCantidadesF2CambiaLaCantidadYF3ElPrecio()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "TECLAS", .ApeyNom = "CLIENTE TECLAS", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm As New FrmFacturaClienteCantidad(cli, "VENTA", True, ClsVariablesSesion.Instancia)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        Dim fac = CType(Campo(frm, "Cls"), ClsFacturaVta).Factura
        Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = fac, .moneda_id = 1, .producto_id = 1, .descripcion = "TECLA", .cantidad = 3, .precio = 40D, .iva = 21}
        fac.lst_FacturaLinea.Add(fl)
        ' Refrescar redraws this form after the line is added by hand.
        frm.GetType.GetMethod("Refrescar", Flags).Invoke(frm, Nothing)
        ' OnKeyDown is protected, so the key is sent by reflection the same way the form would
        ' receive it.
        Dim tecla = Sub(k As Keys) frm.GetType.GetMethod("OnKeyDown", Flags).Invoke(frm, {New KeyEventArgs(k)})
        Contestando(Sub() tecla(Keys.F2), "5")
        Contestando(Sub() tecla(Keys.F3), "35")
        Assert.Equal(5D, fl.cantidad)
        Assert.Equal(35D, fl.precio)
    End Sub

    <Fact>
    Public Sub ElAnticipoDelClienteSeUsaHastaSuSaldoYLaFacturaSeGuarda()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' La seña, cobrada antes en una factura guardada con su asiento.
        Dim senia As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1, .vRealAdic = True,
                                       .entidad_id = cls.Factura.entidad_id, .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy, .nro_factura = "0001-8" & _azar.Next(1000000, 9999999)}
        senia.lst_FacturaLinea = New List(Of factura_linea) From {New factura_linea With {.servicio_id = 11000, .descripcion = "SENIA", .cantidad = 1, .precio = 100, .iva = 21, .moneda_id = 1}}
        ' The deposit is paid in full: 100 + 21 % VAT = 121.
        senia.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 1, .importe = 121D}}
        ClsFacturaVtaTests.Facturar(senia)
        Contestando(Sub() Llamar(frm, "btnAgregarAnticipo_Click"))
        Dim anticipo = cls.Factura.lst_FacturaLinea.Single(Function(x) x.servicio_id = 11000)

        ' Más que la seña no se puede usar: se vuelve a pedir el importe.
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        ' The row is found by the cell whose value is the anticipo line object itself.
        Dim fila = dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) c.Value Is anticipo))
        dgv.CurrentCell = fila.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        ' The first amount, 500, is more than the deposit, so the amount dialog opens again and
        ' takes 40. Assert.Empty then proves both answers were used.
        Dim importes As New Queue(Of String)({"500", "40"})
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.OfType(Of modFunciones.FrmIngresar).Where(Function(x) x.Modal).ToList
                                       CType(Campo(f, "txtDato"), TextBox).Text = importes.Dequeue
                                       CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            Llamar(frm, "btnModificarImporte_Click")
        End Using
        Assert.Empty(importes)
        ' The advance is stored as a negative line, reducing the invoice by 40.
        Assert.Equal(-40D, anticipo.precio)

        ' The cash payment equals the total rounded to cents, so the invoice balances when saved.
        cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = Math.Round(cls.Factura.v_TotalFactura, 2)})
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim guardada As New factura
        ' Fill succeeds only if the invoice was saved. Otherwise the messages collected while
        ' saving become the failure text.
        Assert.True(guardada.Fill(cls.Factura.id, conn), String.Join(" | ", avisos))
        Assert.Equal(-40D, guardada.lst_FacturaLinea.Single(Function(x) x.servicio_id = 11000).precio)
    End Sub

    <Fact>
    Public Sub LaNotaDeCreditoDeLasLineasDevueltasSeGuardaVinculada()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        ' The lines are cloned, so the credit note edits copies and not the lines of the saved
        ' invoice.
        Dim lineas = fac.lst_FacturaLinea.Select(Function(l) CType(l.Clone, factura_linea)).ToList
        Dim frm As New FrmFacturaCliente(cli, True, lineas, 1, 242D)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        cls.Factura.Cliente.cuil = "20-12345678-6"

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim nc As New factura
        Assert.True(nc.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        Assert.Equal("NOTA DE CREDITO", nc.tipo_factura)
        ' Each credit line keeps, in CredDeb, the id of the invoice line it returns.
        Assert.Equal(fac.lst_FacturaLinea.Single.id, nc.lst_FacturaLinea.Single.CredDeb.factura_linea_id)
    End Sub

    <Fact>
    Public Sub EnLaNotaDeCreditoElMenuDeLaLineaNoAgregaDescuento()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim frm As New FrmFacturaCliente(cli, True, fac.lst_FacturaLinea.Select(Function(l) CType(l.Clone, factura_linea)).ToList, 1, 242D)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        dgv.CurrentCell = dgv.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        dgv.Rows(0).Selected = True
        Contestando(Sub() Llamar(frm, "btnDescuento_Click"), "1", Promocion("PORCENTAJE", 10D))
        Assert.Equal(0D, CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.lst_FacturaLinea.Single.bonificacion)
    End Sub

    <Fact>
    Public Sub LaRetencionQueEntregaElClienteSeGuardaComoPago()
        BaseDatos.AbrirSesion()
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' A random retention number lets the single saved payment be identified by it.
        Dim nro = "R" & _azar.Next(1000000, 9999999)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each dlg In Application.OpenForms.OfType(Of modTesoreria.FrmPago).Where(Function(x) x.Modal).ToList
                                       Dim fp As ComboBox = Campo(dlg, "cbxFormaPago")
                                       ' The RETENCION payment form is chosen for the full total,
                                       ' rounded to cents.
                                       fp.SelectedItem = fp.Items.Cast(Of forma_pago).First(Function(x) x.tipo = "RETENCION")
                                       CType(Campo(dlg, "txtImporte"), TextBox).Text = Math.Round(cls.Factura.v_TotalFactura, 2).ToString
                                       CType(Campo(dlg, "cbxRetencion"), ComboBox).SelectedIndex = 0
                                       CType(Campo(dlg, "txtNroRetencion"), TextBox).Text = nro
                                       ' 300 is the line's net amount, 3 units at 100.
                                       CType(Campo(dlg, "txtImporteNeto"), TextBox).Text = "300"
                                       CType(Campo(dlg, "btnAceptar"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            Llamar(frm, "btnAgregarPago_Click")
        End Using

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        Assert.Equal(nro, Assert.Single(guardada.lst_Pago).PagoRetencion.nro_retencion)
    End Sub

    <Fact>
    Public Sub LaFacturaElectronicaGuardadaMuestraSuComprobante()
        BaseDatos.AbrirSesion()
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' Choosing this point of sale opens dialogs, so the selection is made inside Respondiendo.
        FacturaExistenciaTests.Respondiendo(Sub() CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 7000)
        cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = Math.Round(cls.Factura.v_TotalFactura, 2)})
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Assert.True(cls.Factura.id > 0, String.Join(" | ", avisos))
        ' The saved number carries the series of the electronic point of sale, checked here only
        ' by its prefix.
        Assert.StartsWith("0003-", cls.Factura.nro_factura)
        Dim visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
        Assert.NotNull(visor.ReportViewer1.Report)
        visor.Close()
    End Sub

    <Fact>
    Public Sub LaFacturaDelPuntoDeVentaFiscalSeImprimeEnLaImpresoraYVaAlLoteAbierto()
        ' Una memoria de la impresora por base de pruebas: su numeración nunca queda detrás de la de la base.
        Dim base = New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(BaseDatos.CadenaConexion).Database
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, "fiscal_" & base))
        BaseDatos.AbrirSesion()
        Dim fl As factura_linea = Nothing
        Dim frm = FacturaConLinea(fl)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' This point of sale is tied to a fiscal printer, and the next line checks the model shown
        ' for it.
        FacturaExistenciaTests.Respondiendo(Sub() CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 20000)
        Assert.Equal("HASAR P-330", CType(Campo(frm, "cbxFiscal"), ComboBox).Text)
        cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = Math.Round(cls.Factura.v_TotalFactura, 2)})
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        ' The expected number is the printer's last number, padded with zeros to 8 digits behind
        ' the 0020 prefix.
        Assert.Equal("0020-" & modFunciones.FuncUtiles.CerosAIzq(New modFiscal.ClsFiscal().getUltimoNroFactura(guardada), 8, "0", True), guardada.nro_factura)
        ' The saved invoice is recorded in the open fiscal lot, whose id the test expects to be
        ' 20000.
        Assert.Equal(20000, guardada.FiscalLoteLinea.fiscal_lote_id)
    End Sub
End Class
