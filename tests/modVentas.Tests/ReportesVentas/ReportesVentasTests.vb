Imports modEntities
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>Los informes de ventas: el ranking de vendedores, las comisiones por vendedor y categoría, y las retenciones.</summary>
Public Class ReportesVentasTests

    ''' <summary>Un vendedor nuevo (usuario con el rol VENDEDOR) con una factura de 242 de hoy.</summary>
    Friend Shared Function VendedorConFactura() As usuario
        ' The helper opens the session itself, so callers can use it as their first step.
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The VENDEDOR role is reused if it exists and created otherwise, so repeated calls never
        ' duplicate it.
        Dim rol = TablaDB.ClsEntidadAbstract.FillListBy(Of rol)(conn, "nombre", "VENDEDOR").FirstOrDefault
        If rol Is Nothing Then
            rol = New rol With {.nombre = "VENDEDOR"}
            rol.Insert(conn, Nothing)
        End If
        ' A random six-character suffix makes each seller unique, and ApeyNom is the same text.
        Dim usu As New usuario With {.usuario = "VENDEDOR " & Guid.NewGuid.ToString("N").Substring(0, 6), .activo = True}
        usu.ApeyNom = usu.usuario
        usu.Insert(conn, Nothing)
        ' Linking the user to the role is what makes the user a seller here.
        Call New usuario_rol With {.usuario_id = usu.id, .rol_id = rol.id}.Insert(conn, Nothing)
        Dim cli As New cliente With {.nombre = "CLIENTE RANKING", .ApeyNom = "CLIENTE RANKING", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The sale is a conciliated type B invoice dated today, with the new user as usuario_id.
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1,
                                     .usuario_id = usu.id, .entidad_id = cli.id, .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        ' One line of 2 units at 121 makes the 242 that the reports must show.
        Call New factura_linea With {.factura_id = fac.id, .descripcion = "VENTA", .cantidad = 2D, .precio = 121D, .iva = 21D, .deposito_id = 1}.Insert(conn, Nothing)
        ' Limpiar runs after the inserts, and the tests then expect the new seller and client
        ' among the screens' lists.
        ClsEnumerados.Instancia.Limpiar()
        Return usu
    End Function

    <Fact>
    Public Sub ElRankingSumaLasFacturasDelVendedorElegido()
        Dim usu = VendedorConFactura()
        Using frm As New FrmReporteRanking
            frm.Show()
            Dim vendedores = CType(frm.Controls.Find("cbxRadVendedores", True).First, RadCheckedDropDownList)
            ' Only the new seller is checked, so the grid holds just that seller's invoice.
            vendedores.Items.OfType(Of RadCheckedListDataItem).First(Function(i) CInt(i.Value) = usu.id).Checked = True
            CType(frm.Controls.Find("txtImporte", True).First, TextBox).Text = "100"
            ' Responder returns the messages shown during the click, and an empty result means the
            ' query ran without warnings.
            Dim msjs = Respuestas.Responder(Sub() CType(Ctl(frm, "btnConsultar"), Object).PerformClick())
            Assert.Empty(msjs)
            Dim fila = Assert.Single(CType(Ctl(frm, "dgvFacturas"), DataGridView).Rows.Cast(Of DataGridViewRow))
            Assert.Equal(242D, CDec(fila.Cells(Ctl(frm, "colImporte").Index).Value))
            Assert.Equal(1, CInt(fila.Cells(Ctl(frm, "colCantFact").Index).Value))
            Assert.Equal({"CLIENTE RANKING", usu.ApeyNom}, {fila.Cells(Ctl(frm, "colCliente").Index).Value, fila.Cells(Ctl(frm, "colVendedor").Index).Value})
            ' With 100 as the amount, the single 242 invoice counts as 1 in colMasDe and 0 in
            ' colMenosDe.
            Assert.Equal({1, 0}, {CInt(fila.Cells(Ctl(frm, "colMasDe").Index).Value), CInt(fila.Cells(Ctl(frm, "colMenosDe").Index).Value)})
            ' Un importe que no es número se informa como error.
            CType(frm.Controls.Find("txtImporte", True).First, TextBox).Text = "cien"
            msjs = Respuestas.Responder(Sub() CType(Ctl(frm, "btnConsultar"), Object).PerformClick())
            ' The non-numeric amount produces one message, which ends in " Error".
            Assert.EndsWith(" Error", Assert.Single(msjs))
        End Using
    End Sub

    <Fact>
    Public Sub SinImporteNoConsultaYElEncabezadoOrdenaLasFilas()
        ' Two sellers are created, and each has its own 242 invoice.
        Dim usuarios = {VendedorConFactura(), VendedorConFactura()}
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The second seller's only invoice gets another line of 1 unit at 100, taking it from 242
        ' to 342, so the two rows can be told apart when sorted.
        Dim fac = factura.FillListByParameters(conn, "", Date.MinValue, Date.MinValue, 0, True, vendedores:=New List(Of Integer) From {usuarios(1).id}).Single
        Call New factura_linea With {.factura_id = fac.id, .descripcion = "OTRA", .cantidad = 1D, .precio = 100D, .iva = 21D, .deposito_id = 1}.Insert(conn, Nothing)
        Using frm As New FrmReporteRanking
            frm.Show()
            Dim vendedores = CType(frm.Controls.Find("cbxRadVendedores", True).First, RadCheckedDropDownList)
            vendedores.Items.OfType(Of RadCheckedListDataItem).Where(Function(i) usuarios.Any(Function(u) u.id = CInt(i.Value))).ToList.ForEach(Sub(i) i.Checked = True)
            Dim grilla = CType(Ctl(frm, "dgvFacturas"), DataGridView)
            ' Without an amount, the click leaves an error on txtImporte and no rows in the grid.
            Ctl(frm, "btnConsultar").PerformClick()
            Assert.NotEqual("", CType(Ctl(frm, "ErrorProvider1"), ErrorProvider).GetError(Ctl(frm, "txtImporte")))
            Assert.Equal(0, grilla.Rows.Count)

            CType(Ctl(frm, "txtImporte"), TextBox).Text = "100"
            Respuestas.Responder(Sub() Ctl(frm, "btnConsultar").PerformClick())
            ' A valid amount clears the error left by the earlier click.
            Assert.Equal("", CType(Ctl(frm, "ErrorProvider1"), ErrorProvider).GetError(Ctl(frm, "txtImporte")))
            Dim importes = Function() grilla.Rows.Cast(Of DataGridViewRow).Select(Function(r) CDec(r.Cells(Ctl(frm, "colImporte").Index).Value)).ToList
            ' clicEn calls the private handler dgv_ColumnHeaderMouseClick by reflection. Row index
            ' −1 marks a header click on the named column.
            Dim clicEn = Sub(col As String) frm.GetType.GetMethod("dgv_ColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                           Invoke(frm, {grilla, New DataGridViewCellMouseEventArgs(Ctl(frm, col).Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
            Dim clic = Sub() clicEn("colImporte")
            ' The other column is clicked first, and the grid still holds both rows. Two clicks on
            ' colImporte then give 242, 342 and then 342, 242.
            clicEn("colMenosDe")
            Assert.Equal(2, grilla.Rows.Count)
            clic()
            Assert.Equal({242D, 342D}, importes())
            clic()
            Assert.Equal({342D, 242D}, importes())
        End Using
    End Sub
End Class

Public Class ReporteComisionesTests

    Private Shared Sub Marcar(frm As Form, combo As String, valor As Integer)
        Dim cbx = CType(frm.Controls.Find(combo, True).First, RadCheckedDropDownList)
        ' First throws when no item has that value, so a missing seller or category stops the test
        ' here.
        cbx.Items.OfType(Of RadCheckedListDataItem).First(Function(i) CInt(i.Value) = valor).Checked = True
    End Sub

    <Fact>
    Public Sub LasVentasDelVendedorSeFiltranPorCategoriaDelCliente()
        Dim usu = ReportesVentasTests.VendedorConFactura()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The category name carries the seller's id to keep it unique.
        Dim cat As New cliente_categoria With {.categoria = "CAT " & usu.id}
        cat.Insert(conn, Nothing)
        ' The search is filtered by the new seller, so Single returns that seller's one invoice,
        ' whose entidad_id is the client.
        Dim fac = factura.FillListByParameters(conn, "", Date.MinValue, Date.MinValue, 0, True, "CLIENTE", 0, "AMBOS", True, 0, vendedores:=New List(Of Integer) From {usu.id}).Single
        ' Only this client is put in the first category. The second category is left with no
        ' clients.
        Call New cliente_cliente_cat With {.cliente_id = fac.entidad_id, .entidad_id = fac.entidad_id, .cliente_categoria_id = cat.id}.Insert(conn, Nothing)
        Dim otra As New cliente_categoria With {.categoria = "OTRA " & usu.id}
        otra.Insert(conn, Nothing)
        ' The enumerations are cleared after the categories are inserted, so they are expected in
        ' the screen's category list.
        ClsEnumerados.Instancia.Limpiar()

        Using frm As New FrmReporteProductoRefinanciacion
            frm.Show()
            Marcar(frm, "cbxRadVendedores", usu.id)
            ' Se consulta con una categoría y luego, en la misma pantalla, sólo con la otra y sólo con SIN CATEGORIA (id 0).
            For Each c In {cat, otra, New cliente_categoria}
                ' Each pass checks only the item whose value equals the category's id and unchecks
                ' every other item.
                CType(frm.Controls.Find("cbxRadCategoria", True).First, RadCheckedDropDownList).Items.OfType(Of RadCheckedListDataItem).ToList.ForEach(Sub(i) i.Checked = (CInt(i.Value) = c.id))
                Dim msjs = Respuestas.Responder(Sub() CType(Ctl(frm, "btnConsultar"), Object).PerformClick())
                Dim grilla = CType(Ctl(frm, "dgvFacturas"), DataGridView)
                ' Only the client's own category returns the 242 sale. The other two passes show
                ' one message and leave the grid without data rows.
                If c Is cat Then
                    Assert.Empty(msjs)
                    Assert.Equal(1, grilla.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
                    Assert.Contains("242", CType(Ctl(frm, "lblTotalFacturado"), Label).Text)
                Else
                    Assert.Single(msjs)
                    Assert.Equal(0, grilla.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
                End If
            Next
        End Using
    End Sub
End Class

Public Class ComisionesExportarTests

    ''' <summary>La pantalla de comisiones con la venta de un vendedor nuevo ya consultada.</summary>
    Private Shared Function Consultada() As FrmReporteProductoRefinanciacion
        Dim usu = ReportesVentasTests.VendedorConFactura()
        Dim frm As New FrmReporteProductoRefinanciacion
        frm.Show()
        Dim cbx = CType(frm.Controls.Find("cbxRadVendedores", True).First, RadCheckedDropDownList)
        cbx.Items.OfType(Of RadCheckedListDataItem).First(Function(i) CInt(i.Value) = usu.id).Checked = True
        cbx = CType(frm.Controls.Find("cbxRadCategoria", True).First, RadCheckedDropDownList)
        ' The category item with value 0 is checked. The caller owns the returned form and
        ' disposes it with Using.
        cbx.Items.OfType(Of RadCheckedListDataItem).First(Function(i) CInt(i.Value) = 0).Checked = True
        Respuestas.Responder(Sub() CType(Ctl(frm, "btnConsultar"), Object).PerformClick())
        Return frm
    End Function

    <Fact>
    Public Sub LaComisionCambiadaSeVeEnElPdf()
        BaseDatos.AbrirSesion()
        ' A weekly commission of 5 percent is created with a unique name, so the search in the
        ' list finds only this one.
        Dim com As New comision With {.nombre = "SEMANAL " & Guid.NewGuid.ToString("N").Substring(0, 6), .periodo = "SEMANAL", .porcentaje = 5D}
        com.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.Limpiar()
        Using frm = Consultada()
            Dim grilla = CType(Ctl(frm, "dgvFacturas"), DataGridView)
            ' Setting CurrentCell on the first row selects the sale whose commission is changed.
            grilla.CurrentCell = grilla.Rows(0).Cells(Ctl(frm, "vComprobante").Index)
            ' En la lista de comisiones se busca la nueva por su nombre y se acepta.
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       For Each f In Application.OpenForms.OfType(Of modFunciones.FrmGrillaConBuscador).Where(Function(x) x.Visible).ToList
                                           Controles(f).OfType(Of TextBox).First.Text = com.nombre
                                           CType(f.AcceptButton, Button).PerformClick()
                                       Next
                                   End Sub
                t.Start()
                Clic(frm, "btnModificarComision")
            End Using
            ' 242 × 5 / 100 = 12.1, formatted as currency with two decimals in the current
            ' culture.
            Assert.Equal((242D * 5 / 100).ToString("C2"), grilla.Rows(0).Cells(Ctl(frm, "vValorComision").Index).Value)
            CType(Ctl(frm, "btnExportarPDF"), Object).PerformClick()
            Using rep = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
                ' The report is rendered to PDF bytes, and PdfPig joins the text of all pages so
                ' the amount can be searched in it.
                Dim texto = String.Join(vbLf, UglyToad.PdfPig.PdfDocument.Open(modReportes.ClsReportes.DocumentoToPDFBytes(rep.ReportViewer1.Report, "", False)).GetPages().Select(Function(p) p.Text))
                Assert.Contains((242D * 5 / 100).ToString("C2"), texto)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LaGrillaSeExportaAExcel()
        ' A unique temporary file name keeps test runs from overwriting each other's exports.
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, "comisiones_" & Guid.NewGuid.ToString("N") & ".xlsx")
        Using frm = Consultada()
            ' El diálogo de guardar de Mono: nombre del archivo y Save.
            Using t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList
                                           ' The file name goes into the last combo whose text
                                           ' ends in .xlsx and has no "*" in it, which leaves the
                                           ' filter combo alone.
                                           Controles(f).OfType(Of ComboBox).Last(Function(c) c.Text.EndsWith(".xlsx") AndAlso Not c.Text.Contains("*")).Text = archivo
                                           Controles(f).OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                       Next
                                   End Sub
                t.Start()
                CType(Ctl(frm, "btnExportar"), Object).PerformClick()
            End Using
        End Using
        ' The exported workbook is opened, and some cell in row 2 of its first sheet must hold the
        ' client's name.
        Using paquete As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(archivo))
            Dim hoja = paquete.Workbook.Worksheets(1)
            Assert.Equal("CLIENTE RANKING", Enumerable.Range(1, hoja.Dimension.Columns).Select(Function(col) hoja.Cells(2, col).Text).First(Function(x) x = "CLIENTE RANKING"))
        End Using
        ' The temporary file is deleted once the workbook is closed.
        IO.File.Delete(archivo)
    End Sub

    Private Shared Function Controles(c As Control) As IEnumerable(Of Control)
        ' The controls are flattened recursively, each control followed by all of its descendants,
        ' so nested text boxes and buttons are found.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controles(x)))
    End Function
End Class

Public Class RetencionesTests

    ''' <summary>La venta guarda la retención con su pago, sin la factura: Ventas → Retenciones la lista con su comprobante y sus importes.</summary>
    <Fact>
    Public Sub DesdeElMenuListaLaRetencionDeUnaVentaPorSuPago()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The invoice number has the RET- prefix and a random suffix, which lets the grid's
        ' comprobante cell identify this sale.
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1, .entidad_id = 2000,
                                     .nro_factura = "RET-" & Guid.NewGuid.ToString("N").Substring(0, 6), .fecha = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        ' The retention points to the payment, and the payment points to the invoice.
        Dim pg As New pago With {.factura_id = fac.id, .forma_pago_id = 20000, .importe = 100D}
        pg.Insert(conn, Nothing)
        Dim pr As New pago_retencion With {.pago_id = pg.id, .retencion_id = 20000, .fecha = ClsMain.FechaHoy, .nro_retencion = fac.nro_factura,
                                           .importe_retenido = 100D, .importe_neto = 5000D}
        pr.Insert(conn, Nothing)

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Retenciones").PerformClick()
        Dim frm = mdi.MdiChildren.OfType(Of FrmRetencionesMostrar).Last
        CType(Ctl(frm, "btnBuscarRetenciones"), Button).PerformClick()
        ' The row is matched by the id of its bound pago_retencion, so other retentions in the
        ' list do not matter.
        Dim fila = CType(Ctl(frm, "dgvRetenciones"), DataGridView).Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, pago_retencion).id = pr.id)
        Assert.Equal(fac.nro_factura, fila.Cells("colComprobante").Value)
        Assert.Equal("CONSUMIDOR FINAL", fila.Cells("colCliente").Value)
        Assert.Equal("RETENCION INGRESOS BRUTOS", fila.Cells("colNombreRetencion").Value)
        Assert.Equal(100D, CDec(fila.Cells("colRetenido").Value))
        ' F12 muestra el asiento de la factura de la fila elegida, también buscando en todas las sucursales.
        CType(Ctl(frm, "cbxSucursales"), ComboBox).SelectedValue = 0
        CType(Ctl(frm, "btnBuscarRetenciones"), Button).PerformClick()
        Dim grilla = CType(Ctl(frm, "dgvRetenciones"), DataGridView)
        grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, pago_retencion).id = pr.id).Cells(0)
        ' OnKeyDown is protected, so it is called by reflection with F12 to act like a key press
        ' on the selected row.
        GetType(DataGridView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grilla, {New KeyEventArgs(Keys.F12)})
        ' The report window opened by F12 names its document after the invoice number.
        Assert.Contains(fac.nro_factura, mdi.MdiChildren.OfType(Of modReportes.FrmConsultaReports).Last.ReportViewer1.Report.DocumentName)
        frm.Close()
    End Sub

    <Fact>
    Public Sub LaRetencionSeBuscaSeMarcaYSeDesmarca()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                     .nro_factura = "RET-" & Guid.NewGuid.ToString("N").Substring(0, 6), .fecha = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        ' This retention points straight to the invoice, with no payment.
        Dim pr As New pago_retencion With {.factura_id = fac.id, .fecha = ClsMain.FechaHoy, .importe_neto = 30D, .nro_retencion = fac.nro_factura}
        pr.Insert(conn, Nothing)
        Using frm As New FrmRetencionesMostrar(ClsVariablesSesion.Instancia)
            frm.Show()
            ' UbicarPagoRetencion leaves the retention's row as the only selected row, which the
            ' Single below relies on.
            frm.UbicarPagoRetencion(pr)
            Dim grilla = CType(Ctl(frm, "dgvRetenciones"), DataGridView)
            Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Selected)
            grilla.CurrentCell = fila.Cells(Ctl(frm, "colMarcado").Index)
            fila.Selected = True
            ' marcado reads the stored "marcado" additional value from a fresh copy of the row
            ' each time it is called.
            Dim marcado = Function()
                              Dim leido As New pago_retencion
                              leido.Fill(pr.id, conn)
                              Return leido.getAdicional("marcado")
                          End Function
            ' El doble clic en la columna del número pregunta y marca.
            Dim msjs = Respuestas.Responder(Sub() frm.GetType.GetMethod("dgvRetenciones_CellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                              Invoke(frm, {grilla, New DataGridViewCellEventArgs(fila.Cells(Ctl(frm, "colMarcado").Index).ColumnIndex, fila.Index)}))
            ' The double click asks one question, which Responder answers.
            Assert.Single(msjs)
            Assert.NotEqual("", marcado())
            frm.UbicarPagoRetencion(pr)
            ' btnMarcar on the same row clears the mark, so the stored value goes back to empty.
            Clic(frm, "btnMarcar")
            Assert.Equal("", marcado())
            ' Un pago con fecha posterior al hasta de la búsqueda también se ubica.
            Dim posterior As New pago_retencion With {.factura_id = fac.id, .fecha = ClsMain.FechaHoy.AddDays(10), .importe_neto = 30D, .nro_retencion = fac.nro_factura}
            posterior.Insert(conn, Nothing)
            frm.UbicarPagoRetencion(posterior)
            Assert.Equal(posterior.id, CType(grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Selected).DataBoundItem, pago_retencion).id)
        End Using
    End Sub
End Class
