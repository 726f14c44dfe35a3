Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>El devengamiento de intereses punitorios como lo hace FrmDevengamientoIntPunitorios: buscar deudores y emitir las notas de débito.</summary>
<Collection("BaseDatos")>
Public Class DevengamientosTests

    ''' <summary>
    ''' Un cliente que devenga punitorios (característica de datos_contratos.sql), con una factura vencida hace 40 días
    ''' pagada en cuenta corriente, guardada como la guarda la pantalla de venta.
    ''' </summary>
    Private Shared Function DeudorVencido(deuda As Decimal, devengaPunitorios As Boolean) As cliente
        ' The debt is dated 40 days back on both the invoice date and its due date, so the search
        ' run against today finds it already overdue.
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim venc = ClsMain.FechaHoy.AddDays(-40)
        venta.fecha = venc
        venta.vencimiento = venc
        venta.lst_FacturaLinea(0).precio = deuda / 2
        venta.lst_Pago(0).forma_pago_id = 2 ' CUENTA CORRIENTE
        venta.lst_Pago(0).importe = deuda
        venta.lst_Pago(0).PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = venc}
        ' The client is the entity the saved sale was billed to, read back from the database and
        ' not built here.
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente
        cli.Fill(ClsFacturaVtaTests.Facturar(venta).Factura.entidad_id, conn)
        cli.ApeyNom = "CLIENTE DEUDOR"
        cli.Update(conn, Nothing)
        If devengaPunitorios Then
            Call New entidad_caracteristica With {.caracteristica_id = 4000, .cliente_id = cli.id, .valor = "SI"}.Insert(conn, Nothing)
        End If
        Return cli
    End Function

    ''' <summary>La nota de débito del cliente.</summary>
    Private Shared Function NotaDeDebito(cli As cliente) As factura
        ' Assert.Single fails on zero or on more than one debit note, so every caller also checks
        ' that exactly one note was issued to the client.
        Return Assert.Single(factura.FillListWhere(Of factura)(Nothing, "entidad_id = @p0 AND tipo_factura = @p1", cli.id, "NOTA DE DEBITO"))
    End Function

    <Fact>
    Public Sub LasNotasDeDebitoCobranElInteresYElClienteYaDevengadoNoSeVuelveABuscar()
        Dim deudor = DeudorVencido(10000D, True)
        Dim sinCaracteristica = DeudorVencido(5000D, False)
        Dim hoy = ClsMain.FechaHoy
        Dim cls As New ClsDevengamientosPunitorios
        ' The last argument is the list of client ids already charged today, which the search
        ' skips. Other tests share the database through the BaseDatos collection, so the result
        ' can include debtors from earlier runs.
        Dim encontrados = cls.BuscarDevengamientosPunitorios(hoy.AddDays(-1), 0D, hoy, True, cls.getClientesDevengados(hoy).Select(Function(x) x.id).ToList)
        Assert.DoesNotContain(encontrados, Function(x) x.entidad_id = sinCaracteristica.id)
        ' Narrowing lstLibroDiario to this debtor keeps GenerarNDebitoDevengamiento from issuing
        ' notes to the other debtors the shared database may hold.
        cls.lstLibroDiario = encontrados.FindAll(Function(x) x.entidad_id = deudor.id)
        ' There is one entry for the debtor, and its amount is the whole 10000 owed on the current
        ' account.
        Assert.Equal(10000D, Assert.Single(cls.lstLibroDiario).v_ImportePeso)

        Dim concepto = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = 4001)
        Dim ptoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.id = 4000)
        cls.GenerarNDebitoDevengamiento(hoy, concepto, ptoVta, True)

        Dim nd = NotaDeDebito(deudor)
        ' The single note line carries the concept's interest: 3 % of 10000 = 300, the same rate
        ' as the 60 on 2000 in the screen test.
        Assert.Equal(300D, Assert.Single(nd.lst_FacturaLinea).precio)
        Dim yaDevengados = cls.getClientesDevengados(hoy).Select(Function(x) x.id).ToList
        Assert.Contains(deudor.id, yaDevengados)
        Assert.DoesNotContain(cls.BuscarDevengamientosPunitorios(hoy.AddDays(-1), 0D, hoy, True, yaDevengados), Function(x) x.entidad_id = deudor.id)
    End Sub

    ''' <summary>La corrida programada, que controla las notas recientes: al cliente que ya tiene la suya no se le emite otra
    ''' y su transacción no queda abierta en la sesión.</summary>
    <Fact>
    Public Sub ElClienteConNotaRecienteNoDejaLaTransaccionAbierta()
        Dim deudor = DeudorVencido(2000D, True)
        Dim hoy = ClsMain.FechaHoy
        Dim cls As New ClsDevengamientosPunitorios
        ' This overload gets no exclusion list, so the filter on the debtor's id alone keeps the
        ' batch to this client.
        cls.lstLibroDiario = cls.BuscarDevengamientosPunitorios(hoy.AddDays(-1), 0D, hoy).FindAll(Function(x) x.entidad_id = deudor.id)
        Dim concepto = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = 4001)
        Dim ptoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.id = 4000)
        ' This first run issues the debtor's note, which makes it "recent" for the second run
        ' below.
        cls.GenerarNDebitoDevengamiento(hoy, concepto, ptoVta, True)
        ' Una nota de hace menos de 25 días no deja emitir otra.
        Dim limite = cfg_Configuracion.Param_DIAS_LIMITE_DEVENGAMIENTO_PUNITORIOS
        ' Single fails unless the general row (sucursal 0) of this parameter exists exactly once.
        Dim param = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(Nothing, "nombre", "DIAS LIMITE DEVENGAMIENTO PUNITORIOS", "sucursal_id", 0).Single
        param.valor = "25"
        param.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        Try
            ' This second run with the extra flags must find the note just issued, within the
            ' 25-day limit, and skip the client. It must also leave no transaction active in the
            ' session, which the next line checks.
            cls.GenerarNDebitoDevengamiento(hoy, concepto, ptoVta, True, False, True)
            Assert.Null(ClsVariablesSesion.Instancia.getTrnActiva())
        Finally
            ' The old limit is restored in Finally, so later tests on the shared database see it
            ' even when the assertion fails.
            param.valor = CStr(limite)
            param.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        End Try
        ' Called only for its Assert.Single: the debtor still has one debit note, so the second
        ' run issued none.
        NotaDeDebito(deudor)
    End Sub

    ''' <summary>Desde el menú: la grilla muestra al deudor con su teléfono y su cuenta, y Confirmar le emite la nota de débito
    ''' por el interés del concepto (3 % de 2.000); la del deudor siguiente lleva el número siguiente de notas de débito del punto de venta.</summary>
    <Fact>
    Public Sub ConfirmarDesdeLaPantallaEmiteLaNotaDeDebitoDelDeudor()
        Dim deudor = DeudorVencido(2000D, True)
        ' A second debtor lets the test compare the numbers of two notes issued by the same
        ' confirmation.
        Dim otro = DeudorVencido(1000D, True)
        ' The phone is inserted before the search so the grid's phone column has a value to show
        ' for the debtor.
        Call New telefono With {.cliente_id = deudor.id, .entidad_id = deudor.id, .numero = "362-4111111"}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmDevengamientoIntPunitorios, False)
        frm.Show()
        ContratosTests.Aceptando(Sub() ContratosTests.Control(Of Button)(frm, "btnBuscar").PerformClick())
        ' Single also fails if the debtor's row appears twice. Each row is bound to a libro_diario
        ' entry, matched here by entity id.
        Dim fila = ContratosTests.Control(Of DataGridView)(frm, "dgvClientes").Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, libro_diario).entidad_id = deudor.id)
        ' The three columns are read as formatted values, which is the text the user sees in the
        ' grid.
        Assert.Equal({"CLIENTE DEUDOR", "362-4111111", "DEUDORES POR VENTAS"}, {"clmCliente", "clmTelefono", "clmCuenta"}.Select(Function(c) CStr(fila.Cells(c).FormattedValue)))
        ' The confirmation dialog is answered Yes; any other answer would issue no notes.
        Pantalla.ConDialogos(Sub() ContratosTests.Control(Of Button)(frm, "btnConfirmar").PerformClick(), Sub(d) d.DialogResult = DialogResult.Yes)
        frm.Close()
        Dim nd = NotaDeDebito(deudor)
        ' The interest is 3 % of 2000 = 60.
        Assert.Equal(60D, Assert.Single(nd.lst_FacturaLinea).precio)
        ' Numbers have the form point-of-sale, dash, sequence. The second debtor's sequence must
        ' be exactly one more than the first's, so the two notes are issued one after the other
        ' from the same counter.
        Assert.Equal(CInt(nd.nro_factura.Split("-"c)(1)) + 1, CInt(NotaDeDebito(otro).nro_factura.Split("-"c)(1)))
    End Sub

    <Fact>
    Public Sub ElDevengamientoGuardaSusProcesos()
        ' The session is opened here because this test builds nothing else that would open it.
        BaseDatos.AbrirSesion()
        Dim cls As New ClsDevengamientos
        ' The process ids are arbitrary integers. The test only checks that both are stored
        ' against the new devengamiento.
        cls.PersistirDevengamiento("FACTURAR PEDIDOS", New List(Of Integer) From {910001, 910002})
        Assert.True(cls.Devengamiento.id > 0)
        Dim procesos = devengamiento_proceso.FillListByDevengamientoIds(New List(Of Integer) From {cls.Devengamiento.id}, ClsVariablesSesion.Instancia.getConn)
        ' The ids are sorted before comparing, so the order the rows come back in does not matter.
        Assert.Equal({910001, 910002}, procesos.Select(Function(x) x.proceso_id).OrderBy(Function(x) x).ToArray)
    End Sub

    <Fact>
    Public Sub LaPantallaListaALosDeudoresYQuitarSacaAlSeleccionado()
        Dim deudor = DeudorVencido(2000D, True)
        Using frm As New FrmDevengamientoIntPunitorios
            frm.Show()
            ContratosTests.Aceptando(Sub() ContratosTests.Control(Of Button)(frm, "btnBuscar").PerformClick())
            Dim grilla = ContratosTests.Control(Of DataGridView)(frm, "dgvClientes")
            Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, libro_diario).entidad_id = deudor.id)
            ' Clearing the selection first means btnQuitar acts only on the debtor's row and not
            ' on one the grid selected by default.
            grilla.ClearSelection()
            fila.Selected = True
            Clic(frm, "btnQuitar")
            ' Removal is checked through the bound items. The row object itself is gone from the
            ' grid, so it cannot be used for the check.
            Assert.DoesNotContain(grilla.Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, libro_diario).entidad_id = deudor.id)

            ' The info picture box opens a form titled Ayuda. Single fails if none or several are
            ' open, and closing it keeps it out of the open forms later tests scan.
            Clic(frm, "pbxInfoDevengamiento")
            Dim ayuda = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Ayuda")
            ayuda.Close()
        End Using
    End Sub

    ''' <summary>Un pedido facturado por FacturarPedidos, con su devengamiento registrado como lo hace la lista de pedidos.</summary>
    Private Shared Function DevengamientoDePedido() As factura
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        Dim fact As New ClsFacturarPedidos
        ' The transaction has to be started before FacturarPedidos, and the test commits it itself
        ' so the invoice is visible to the devengamiento screen.
        fact.IniciarTrn()
        fact.FacturarPedidos(New List(Of pedido) From {pedido}, ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(p) p.id = 1), ClsMain.FechaHoy, ClsEnumerados.Instancia.Formas_Pago.First(Function(f) f.nombre = "CTA CTE"), "ENTREGA", 1, False, New List(Of Integer), "")
        fact.gettrn.Commit()
        ' One order yields one invoice, and its proceso_id ties it to the devengamiento recorded
        ' next.
        Dim fac = fact.lstFactura.Single
        ' Recording the devengamiento under FACTURAR PEDIDOS is what makes it appear in the screen
        ' PantallaDevengamientos opens, which is filtered by that process name.
        Call New ClsDevengamientos().PersistirDevengamiento("FACTURAR PEDIDOS", New List(Of Integer) From {fac.proceso_id})
        Return fac
    End Function

    ''' <summary>La pantalla de devengamientos con el último devengamiento de pedidos elegido.</summary>
    Private Shared Function PantallaDevengamientos() As FrmAdmDevengamientos
        Dim frm As New FrmAdmDevengamientos(New List(Of String) From {"FACTURAR PEDIDOS"})
        frm.Show()
        Pantalla.Campo(Of Button)(frm, "btnBuscar").PerformClick()
        Dim devs = Pantalla.Campo(Of DataGridView)(frm, "dgvDevengamientos")
        ' The last row is taken as the devengamiento just recorded. Earlier tests on the shared
        ' database leave older ones above it.
        Pantalla.Elegir(devs, devs.Rows(devs.RowCount - 1))
        Return frm
    End Function

    <Fact>
    Public Sub ImprimirTodasLasFacturasDelDevengamiento()
        Dim fac = DevengamientoDePedido()
        ' The viewers already open are counted first, because earlier tests may have left some.
        ' The assertion after printing expects exactly one more.
        Dim abiertos = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count
        Using frm = PantallaDevengamientos()
            ' El comprobante con su letra: una A y una B del mismo número no se confunden.
            Assert.Equal("FACTURA " & fac.tipo & " " & fac.nro_factura, Pantalla.Campo(Of DataGridView)(frm, "dgvImpresion").Rows(0).Cells("Comprobante").Value)
            Pantalla.ConDialogos(Sub() Pantalla.Campo(Of Button)(frm, "btnImprimirRecOP").PerformClick(), Nothing)
        End Using
        Assert.Equal(abiertos + 1, Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count)
        ' Reprinting writes a log row keyed by the table name and the invoice id, with text
        ' starting "Reimpresion Factura".
        Assert.Contains(TablaDB.ClsEntidadAbstract.FillListBy(Of log)(Nothing, "tabla", "factura", "clave", CStr(fac.id)), Function(l) l.log.StartsWith("Reimpresion Factura"))
        Dim visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
        Assert.NotNull(visor.ReportViewer1.Report)
        visor.Close()
    End Sub

    <Fact>
    Public Sub MuchasFacturasElegidasSeGuardanComoPdf()
        Dim fac = DevengamientoDePedido()
        Dim param = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(Nothing, "nombre", "CANTIDAD COMPROBANTES MASIVOS A MOSTRAR", "sucursal_id", 0).Single
        Dim limite = param.valor
        ' With the limit at 0, even the single selected invoice is above it, so printing takes the
        ' save-to-PDF path instead of showing a viewer.
        param.valor = "0"
        param.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim carpeta = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
        Dim aviso = ""
        Try
            Using frm = PantallaDevengamientos()
                Pantalla.Campo(Of DataGridView)(frm, "dgvImpresion").Rows(0).Selected = True
                ' La carpeta se elige en el diálogo; el aviso final dice cuántos archivos se guardaron.
                Using t As New Timer With {.Interval = 300}
                    AddHandler t.Tick, Sub()
                                           For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                               ' The form hosting a FolderBrowserDialog holds it in
                                               ' a private field named owner. Reading that field by
                                               ' reflection tells the folder dialog apart from the
                                               ' message box.
                                               Dim carpetas = TryCast(d.GetType.GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(d), FolderBrowserDialog)
                                               If carpetas IsNot Nothing Then
                                                   carpetas.SelectedPath = carpeta
                                                   d.DialogResult = DialogResult.OK
                                               Else
                                                   aviso = Pantalla.Campo(Of String)(d, "msgbox_text")
                                                   d.Close()
                                               End If
                                           Next
                                       End Sub
                    t.Start()
                    Pantalla.Campo(Of Button)(frm, "btnImprimir").PerformClick()
                End Using
            End Using
        Finally
            ' The original value is put back in Finally, so other tests still see the real limit
            ' if the export fails.
            param.valor = limite
            param.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        End Try
        Dim pdf = Assert.Single(IO.Directory.GetFiles(carpeta))
        ' The PDF name ends with an underscore and the invoice's accounting voucher number.
        Assert.EndsWith("_" & fac.vNroComprobanteContable & ".pdf", pdf)
        Assert.Equal("Se guardaron 1 archivos en la ruta indicada: " & carpeta & ".", aviso)
        IO.Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ExportarLaListaDeDeudoresAExcel()
        Dim deudor = DeudorVencido(3000D, True)
        ' A random name in the temp folder means the file cannot clash with another run's file.
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".xlsx")
        Using frm As New FrmDevengamientoIntPunitorios
            frm.Show()
            ContratosTests.Aceptando(Sub() ContratosTests.Control(Of Button)(frm, "btnBuscar").PerformClick())
            Using t As New Timer With {.Interval = 300}
                ' En el diálogo de guardar se escribe el nombre del archivo y se aprieta Guardar.
                AddHandler t.Tick, Sub()
                                       For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                           Todos(d).OfType(Of ComboBox).Single(Function(c) c.Text.EndsWith(".xlsx") AndAlso Not c.Text.StartsWith("Libro")).Text = archivo
                                           ' The Save button is found by its caption.
                                           Todos(d).OfType(Of Button).Single(Function(b) b.Text = "Save").PerformClick()
                                       Next
                                   End Sub
                t.Start()
                ContratosTests.Control(Of Button)(frm, "btnExportar").PerformClick()
            End Using
        End Using
        Using libro As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(archivo))
            Dim hoja = libro.Workbook.Worksheets(1)
            ' Every cell in the sheet's used range is read as a string, and one of them must be
            ' the debtor's name.
            Assert.Contains(hoja.Cells(hoja.Dimension.Address).Select(Function(c) CStr(c.Value)), Function(v) v = deudor.ApeyNom)
        End Using
        IO.File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub SalirDeLosDevengamientosPideConfirmacion()
        BaseDatos.AbrirSesion()
        Dim frm As New FrmAdmDevengamientos(New List(Of String) From {"FACTURAR PEDIDOS"})
        frm.Show()
        ' The confirmation shown by Cancelar is answered by ConDialogos. Disposal after the click
        ' shows the form closed itself.
        Pantalla.ConDialogos(Sub() Pantalla.Campo(Of Button)(frm, "btnCancelar").PerformClick(), Nothing)
        Assert.True(frm.IsDisposed)
    End Sub

    Private Shared Function Todos(c As Control) As IEnumerable(Of Control)
        ' Each control is followed by all its descendants, depth first, so controls nested inside
        ' panels are reached too. A control with no children contributes only itself.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Todos(x)))
    End Function
End Class
