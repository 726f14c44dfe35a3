Imports modEntities
Imports Xunit

''' <summary>Responde los diálogos modales que abre una pantalla como lo haría el usuario.</summary>
Public Module Respuestas
    ''' <summary>
    ''' Ejecuta la acción y, mientras dura, acepta cada mensaje con Sí (o Aceptar) y completa cada
    ''' FrmIngresar con el texto dado (o el elemento de la lista cuyo texto es ese). Devuelve los textos de los mensajes.
    ''' </summary>
    Public Function Responder(accion As Action, Optional dato As String = "") As List(Of String)
        ' Collects, in the order they appear, the text of each dialog that is answered with a
        ' button.
        Dim vistos As New List(Of String)
        ' The timer's Tick keeps firing while accion is blocked in a modal dialog's message loop,
        ' so it can answer dialogs that accion opens synchronously; every 200 ms it checks for new
        ' ones.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because closing a dialog changes
                                   ' Application.OpenForms while the loop is still going through
                                   ' it.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList
                                       If TypeOf f Is modFunciones.FrmIngresar Then
                                           For Each c As Control In f.Controls
                                               If TypeOf c Is TextBox Then c.Text = dato
                                               ' FindStringExact returns -1 when no item matches,
                                               ' and that leaves the combo with nothing selected.
                                               If TypeOf c Is ComboBox Then CType(c, ComboBox).SelectedIndex = CType(c, ComboBox).FindStringExact(dato)
                                           Next
                                           ' Requires FrmIngresar to have a Button as its
                                           ' AcceptButton; pressing it confirms the value that was
                                           ' just entered.
                                           CType(f.AcceptButton, Button).PerformClick()
                                       Else
                                           ' The recorded text joins every control's text with the
                                           ' caption, so a test can count messages or look for
                                           ' words in them.
                                           vistos.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & " " & f.Text)
                                           ' Control texts are compared without the "&" mnemonic;
                                           ' a dialog with a Yes/Sí button gets Yes and any other
                                           ' gets OK, and setting DialogResult closes the modal
                                           ' form.
                                           f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Replace("&", "") = "Yes" OrElse c.Text.Replace("&", "") = "Sí"), DialogResult.Yes, DialogResult.OK)
                                       End If
                                   Next
                               End Sub
            ' The timer must run before accion starts, since accion does not return until its
            ' dialogs are closed; disposing the timer at End Using stops it.
            t.Start()
            accion()
        End Using
        Return vistos
    End Function

    ''' <summary>El control (o columna, o elemento de menú) de la pantalla con ese nombre.</summary>
    Public Function Ctl(frm As Object, nombre As String) As Object
        ' Looks controls up as instance properties, public or not, because VB exposes WithEvents
        ' controls as properties; an unknown name makes GetProperty return Nothing and the
        ' GetValue call fails.
        Return frm.GetType.GetProperty(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(frm)
    End Function
End Module

''' <summary>Los trabajos de FrmGestionVentasOnline sobre los carritos de la tienda web.</summary>
Public Class VentasOnlineTests

    ''' <summary>
    ''' Creates a fresh customer and a cart for it with one line and one state row whose type has
    ''' the given effect, and returns the saved cart.
    ''' </summary>
    Private Shared Function CarritoEn(efecto As String, nombre As String) As carrito
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim ent As New entidad With {.nombre = nombre, .apellido = "WEB", .ApeyNom = "WEB " & nombre}
        ent.Insert(conn, Nothing)
        Dim c As New carrito With {.fechahora = ClsMain.FechaHora, .nro_comprobante = "W-" & nombre, .entidad_id = ent.id}
        c.Insert(conn, Nothing)
        ' A single line of 3 × 50 gives the cart a total of 150, which the search test expects.
        Call New carrito_linea With {.carrito_id = c.id, .precio = 50D, .cantidad = 3D}.Insert(conn, Nothing)
        Call New carrito_estado With {.carrito_id = c.id, .fechahora = ClsMain.FechaHora, .estado_datos = "web",
                                      .carrito_estado_tipo_id = carrito_estado_tipo.getIdEfecto(efecto)}.Insert(conn, Nothing)
        Return c
    End Function

    ''' <summary>
    ''' One shared instance, so calls made in quick succession do not repeat the same sequence.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    ''' <summary>Un nombre de cliente nuevo, sólo de letras como los que acepta la búsqueda.</summary>
    Private Shared Function Nombre() As String
        ' Twelve random letters from A to Z (65 is "A"), which makes a clash with an existing
        ' customer name very unlikely.
        Return New String(Enumerable.Range(0, 12).Select(Function(i) ChrW(65 + _azar.Next(26))).ToArray)
    End Function

    ''' <summary>
    ''' Shows the screen, lets its load events run, filters by customer and by state text, runs the
    ''' search, and then lets the grids refresh.
    ''' </summary>
    Private Shared Function Abrir(nombre As String, estado As String) As FrmGestionVentasOnline
        Dim frm As New FrmGestionVentasOnline
        frm.Show()
        Application.DoEvents()
        Ctl(frm, "txtCliente").Text = nombre
        Ctl(frm, "cbxMostrar").SelectedItem = estado
        Ctl(frm, "tsbBuscar").PerformClick()
        Application.DoEvents()
        Return frm
    End Function

    Private Shared Function EfectoActual(c As carrito) As String
        ' The last state row returned for the cart is taken as its current effect.
        Return carrito_estado.FillListByCarrito(c.id, ClsVariablesSesion.Instancia.getConn).Last.Carrito_Estado_Tipo.efecto
    End Function

    <Fact>
    Public Sub BuscaPorEstadoYClienteYMuestraLasLineas()
        Dim n = Nombre()
        Dim c = CarritoEn("PENDIENTE_PAGO", n)
        ' A second cart for the same customer in a different state checks that the state filter
        ' leaves it out.
        CarritoEn("PAGADO", n)
        Using frm = Abrir(n, "Pendiente Pago")
            Dim fila = Assert.Single(CType(Ctl(frm, "dgvCarritos"), DataGridView).Rows.Cast(Of DataGridViewRow))
            Assert.Equal(c.id, CInt(fila.Cells(Ctl(frm, "id").Index).Value))
            Assert.Equal(150D, CDec(fila.Cells(Ctl(frm, "Total").Index).Value))
            ' Selecting the only row fills the line grid with that cart's single line.
            Assert.Equal(1, Ctl(frm, "dgvCarritoLinea").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RechazarGuardaElMotivoYElEstadoRechazado()
        Dim n = Nombre()
        Dim c = CarritoEn("PENDIENTE_PAGO", n)
        Using frm = Abrir(n, "Todos")
            ' The reason prompt is answered with "SIN STOCK", which must end up stored as the
            ' cart's "Motivo".
            Respuestas.Responder(Sub() Ctl(frm, "btnRechazar").PerformClick(), "SIN STOCK")
        End Using
        ' The cart is read again from the database so the test checks what was saved, not the
        ' object in memory.
        Dim leido As New carrito
        leido.Fill(c.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal("SIN STOCK", leido.getAdicional("Motivo"))
        Assert.Equal("RECHAZADO", EfectoActual(c))
    End Sub

    <Fact>
    Public Sub UnCarritoFacturadoNoSeRechazaYPasaAFinalizado()
        Dim n = Nombre()
        Dim c = CarritoEn("FACTURADO", n)
        ' Giving the cart a factura_id makes it an invoiced cart, which cannot be rejected.
        c.factura_id = 1
        c.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm = Abrir(n, "Facturado")
            Dim msjs = Respuestas.Responder(Sub() Ctl(frm, "btnRechazar").PerformClick())
            ' The refused rejection shows exactly one message and leaves the state unchanged.
            Assert.Single(msjs)
            Assert.Equal("FACTURADO", EfectoActual(c))
            ' Choosing "Finalizado" in the state dialog is still allowed for an invoiced cart.
            Respuestas.Responder(Sub() Ctl(frm, "btnCambiarEstado").PerformClick(), "Finalizado")
        End Using
        Assert.Equal("FINALIZADO", EfectoActual(c))
    End Sub

    <Fact>
    Public Sub UnCarritoPendienteDePagoPasaAPagado()
        Dim n = Nombre()
        Dim c = CarritoEn("PENDIENTE_PAGO", n)
        Using frm = Abrir(n, "Pendiente Pago")
            Respuestas.Responder(Sub() Ctl(frm, "btnCambiarEstado").PerformClick(), "Pagado")
        End Using
        Assert.Equal("PAGADO", EfectoActual(c))
    End Sub
    <Fact>
    Public Sub LaFacturaDelCarritoSeImprimeYSinFacturaSeAvisa()
        Dim n = Nombre()
        Dim c = CarritoEn("FACTURADO", n)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The invoice number is built from the random name so its text can be found in the
        ' rendered report.
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 7000, .sucursal_id = 1, .usuario_id = 1,
                                     .entidad_id = c.entidad_id, .nro_factura = "0003-" & n.Substring(0, 8), .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        Call New factura_linea With {.factura_id = fac.id, .descripcion = "VENTA WEB", .cantidad = 1D, .precio = 150D, .iva = 21D, .deposito_id = 1}.Insert(conn, Nothing)
        c.factura_id = fac.id
        c.Update(conn, Nothing)
        Dim sinFactura = CarritoEn("FACTURADO", n)
        Using frm = Abrir(n, "Facturado")
            Dim grilla = CType(Ctl(frm, "dgvCarritos"), DataGridView)
            ' Selects the grid row for a cart id by making its id cell the current cell.
            Dim elegir = Sub(id As Integer) grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells(Ctl(frm, "id").Index).Value) = id).Cells(Ctl(frm, "id").Index)
            elegir(c.id)
            ' An invoiced cart prints with no message; the report opens as a new form.
            Assert.Empty(Respuestas.Responder(Sub() Clic(frm, "btnImprimirComprobante")))
            Using rep = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
                ' Renders the report to PDF bytes and reads the text of all pages with PdfPig.
                Dim texto = String.Join(vbLf, UglyToad.PdfPig.PdfDocument.Open(modReportes.ClsReportes.DocumentoToPDFBytes(rep.ReportViewer1.Report, "", False)).GetPages().Select(Function(p) p.Text))
                Assert.Contains(fac.nro_factura, texto)
            End Using
            elegir(sinFactura.id)
            ' A cart without an invoice shows one message and opens no new report form, so the
            ' report count stays the same.
            Dim reportes = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count
            Assert.Single(Respuestas.Responder(Sub() Clic(frm, "btnImprimirComprobante")))
            Assert.Equal(reportes, Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count)
        End Using
    End Sub

    <Fact>
    Public Sub LaFacturaDelCarritoSeEnviaPorMail()
        Dim n = Nombre()
        Dim c = CarritoEn("FACTURADO", n)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Gives the customer an e-mail address for the send step.
        Call New mail With {.entidad_id = c.entidad_id, .cliente_id = c.entidad_id, .mail = n.ToLower & "@prueba.com"}.Insert(conn, Nothing)
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                     .entidad_id = c.entidad_id, .nro_factura = "0001-00000001", .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        Call New factura_linea With {.factura_id = fac.id, .descripcion = "VENTA WEB", .cantidad = 1D, .precio = 150D, .iva = 21D, .deposito_id = 1}.Insert(conn, Nothing)
        c.factura_id = fac.id
        c.Update(conn, Nothing)
        Dim carpeta = parametro.GetValor("MAIL CARPETA RECOGIDA", "", "")
        ' Counts the pickup folder's files beforehand, or 0 if the folder does not exist yet.
        Dim antes = If(IO.Directory.Exists(carpeta), IO.Directory.GetFiles(carpeta).Length, 0)
        Using frm = Abrir(n, "Facturado")
            Respuestas.Responder(Sub() Clic(frm, "btnEnviarMail"), n.ToLower & "@prueba.com")
        End Using
        ' Sending must leave exactly one new message file in the pickup folder.
        Assert.Equal(antes + 1, IO.Directory.GetFiles(carpeta).Length)
    End Sub
End Class
