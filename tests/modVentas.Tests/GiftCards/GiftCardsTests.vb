Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Las gift cards desde sus pantallas: la lista con sus movimientos y sus códigos a la vista, la reimpresión, la anulación y la configuración.</summary>
Public Class GiftCardsTests
    Private Shared Function Control(Of T As Windows.Forms.Control)(frm As Form, nombre As String) As T
        Return DirectCast(frm.Controls.Find(nombre, True).Single, T)
    End Function

    ''' <summary>Hace la acción cerrando cada diálogo que se abre, como el usuario, después de pasárselo a ver.</summary>
    Private Shared Sub ConDialogos(accion As Action, ver As Action(Of Form))
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       ver(f)
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
    End Sub

    Private Shared Function Buscar(frm As Form, codigo As String) As DataTable
        Control(Of TextBox)(frm, "txtCodigo").Text = codigo
        Control(Of Button)(frm, "btnBuscar").PerformClick()
        Return DirectCast(Control(Of DataGridView)(frm, "dgvGiftCards").DataSource, DataTable)
    End Function

    ''' <summary>Si el código de la primera fila se ve: la grilla dibujada tiene en esa celda más colores que su fondo.</summary>
    Private Shared Function CodigoDibujado(dgv As DataGridView) As Boolean
        Dim r = dgv.GetCellDisplayRectangle(0, 0, False)
        Using bmp As New Drawing.Bitmap(dgv.Width, dgv.Height)
            dgv.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, dgv.Width, dgv.Height))
            Dim colores As New HashSet(Of Integer)
            For x = r.Left + 2 To r.Right - 3
                For y = r.Top + 2 To r.Bottom - 3
                    colores.Add(bmp.GetPixel(x, y).ToArgb)
                Next
            Next
            Return colores.Count > 1
        End Using
    End Function

    ''' <summary>Imprime las tarjetas del diálogo aceptando el de impresión; devuelve el texto del PDF que la impresora (cups-pdf) deja en ~/PDF con ese código.</summary>
    Private Shared Function Imprimir(dlg As Form, codigo As String) As String
        Dim carpeta = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"), desde = Date.Now.AddSeconds(-1)
        FacturaExistenciaTests.Respondiendo(Sub() Control(Of Button)(dlg, "btnImprimir").PerformClick(),
                                            Function(f)
                                                If f IsNot dlg Then DirectCast(f.AcceptButton, Button).PerformClick()
                                                Return Nothing
                                            End Function)
        For i = 1 To 50
            Threading.Thread.Sleep(200)
            For Each pdf In IO.Directory.GetFiles(carpeta, "*.pdf").Where(Function(a) IO.File.GetLastWriteTime(a) >= desde)
                Try
                    Using doc = UglyToad.PdfPig.PdfDocument.Open(pdf)
                        Dim texto = String.Join(vbLf, doc.GetPages().Select(Function(p) p.Text))
                        If texto.Contains(codigo) Then Return texto
                    End Using
                Catch ex As Exception ' todavía se está escribiendo
                End Try
            Next
        Next
        Return ""
    End Function

    <Fact>
    Public Sub ListaLaGiftCardConSusMovimientosYLaReimprime()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .nro_factura = "0001-00000099", .pto_vta_id = 1, .sucursal_id = 1, .entidad_id = 2000, .fecha = ClsMain.FechaHoy}
        fac.Insert(conn, Nothing)
        Dim fl As New factura_linea With {.factura_id = fac.id, .descripcion = "GIFT CARD", .cantidad = 1D, .precio = 1000D}
        fl.Insert(conn, Nothing)
        Dim gc = gift_card.Emitir(1000D, fl.id, 0, ClsVariablesSesion.Instancia.FechaHora, conn, Nothing)
        Assert.True(gc.Consumir(600D, 0, 0, ClsVariablesSesion.Instancia.FechaHora, conn, Nothing))
        Assert.False(gc.Consumir(500D, 0, 0, ClsVariablesSesion.Instancia.FechaHora, conn, Nothing))

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Gift cards").PerformClick()
        Using frm = mdi.MdiChildren.OfType(Of modVentas.FrmAdmGiftCards).Last
            Assert.Equal(1, Buscar(frm, gc.codigo).Rows.Count)
            Assert.True(CodigoDibujado(Control(Of DataGridView)(frm, "dgvGiftCards")))
            ' El comprobante que la vendió, con su letra, como en el resto del programa.
            Assert.Equal("Fc B 0001-00000099", Control(Of DataGridView)(frm, "dgvGiftCards").Rows(0).Cells("colComprobante").Value)
            Assert.Contains("Pendiente de usar: " & 400D.ToString("C2"), Control(Of Label)(frm, "lblTotales").Text)
            Dim movs = DirectCast(Control(Of DataGridView)(frm, "dgvMovimientos").DataSource, DataTable)
            Assert.Equal({"EMISION", "CONSUMO"}, movs.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("tipo"))))
            Assert.Equal(400D, CDec(movs.Rows(1)("saldo")))

            Dim codigos As New List(Of Object)
            Dim dibujado As Boolean, impreso = ""
            ConDialogos(Sub() Control(Of Button)(frm, "btnImprimir").PerformClick(),
                        Sub(d)
                            Dim tarjetas = Control(Of DataGridView)(d, "dgvTarjetas")
                            codigos.AddRange(tarjetas.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value))
                            dibujado = CodigoDibujado(tarjetas)
                            impreso = Imprimir(d, gc.codigo)
                        End Sub)
            Assert.Equal({gc.codigo}, codigos)
            Assert.True(dibujado)
            For Each dato In {ClsVariablesSesion.Instancia.Empresa.razonsocial, "GIFT CARD", 1000D.ToString("C2"), "Emitida:"}
                Assert.Contains(dato.Replace(" ", ""), impreso.Replace(" ", ""))
            Next
        End Using
    End Sub

    ''' <summary>La anulación deja la tarjeta sin saldo y fuera de la lista de las que tienen saldo; una anulada no se vuelve a anular.</summary>
    <Fact>
    Public Sub LaGiftCardAnuladaPierdeSuSaldo()
        BaseDatos.AbrirSesion()
        Dim gc = gift_card.Emitir(500D, 0, 0, ClsVariablesSesion.Instancia.FechaHora, ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim cls As New modVentas.ClsFacturaVta
        cls.IniciarTrn()
        gc.Anular("EXTRAVIADA", ClsVariablesSesion.Instancia.FechaHora, cls.getConn, cls.gettrn)
        cls.gettrn.Commit()

        Using frm As New modVentas.FrmAdmGiftCards
            frm.Show()
            Assert.Equal(0, Buscar(frm, gc.codigo).Rows.Count)
            Control(Of CheckBox)(frm, "chkSoloConSaldo").Checked = False
            Control(Of ComboBox)(frm, "cbxEstado").SelectedItem = "ANULADA"
            Dim fila = Buscar(frm, gc.codigo).Rows.Cast(Of DataRow).Single
            Assert.Equal(0D, CDec(fila("saldo")))
            Dim movs = DirectCast(Control(Of DataGridView)(frm, "dgvMovimientos").DataSource, DataTable)
            Assert.Equal("ANULACION", movs.Rows(1)("tipo"))
            Assert.Equal(500D, CDec(movs.Rows(1)("importe")))
            Assert.Equal("EXTRAVIADA", movs.Rows(1)("observacion"))

            Dim titulos As New List(Of String)
            ConDialogos(Sub() Control(Of Button)(frm, "btnAnular").PerformClick(), Sub(d) titulos.Add(d.Text))
            Assert.Equal({"Gift Card"}, titulos)
        End Using
    End Sub

    ''' <summary>Configurar asigna la cuenta al servicio de emisión y activa las gift cards; sin cuenta, pide confirmación y no guarda si no se confirma.</summary>
    <Fact>
    Public Sub LaConfiguracionDejaOperativasLasGiftCards()
        BaseDatos.AbrirSesion()
        Dim cta As New cuenta With {.descripcion = "GIFT CARDS A CANJEAR"}
        cta.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.Cuentas = Nothing

        Using frm As New modVentas.FrmConfigurarGiftCard
            frm.Show()
            Dim diagnostico = ClsGiftCard.Diagnostico
            Control(Of Button)(frm, "btnQuitarCuenta").PerformClick()
            Dim titulos As New List(Of String)
            ConDialogos(Sub() Control(Of Button)(frm, "btnConfigurar").PerformClick(), Sub(d) titulos.Add(d.Text))
            Assert.Equal({"Configuración de Gift Cards"}, titulos)
            Assert.Equal(diagnostico, ClsGiftCard.Diagnostico)

            frm.GetType.GetField("cuentaElegida", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, cta)
            ConDialogos(Sub() Control(Of Button)(frm, "btnConfigurar").PerformClick(), Sub(d) titulos.Add(d.Text))
            Assert.Equal("Configuración aplicada", titulos.Last)
            Assert.Equal(cta.id, ClsGiftCard.ServicioEmision.cuenta_id)
            ' El servicio es para clientes y con el IVA de venta, que la factura oficial admite.
            Assert.Equal("CLIENTE", ClsGiftCard.ServicioEmision.aplicable)
            Assert.Equal(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO, ClsGiftCard.ServicioEmision.iva)
            Assert.True(ClsGiftCard.Operativo)
            ' La forma de pago GIFT CARD va después de las otras: no es la que el diálogo de pagos propone primero.
            Assert.NotEqual("GIFT CARD", ClsEnumerados.Instancia.Formas_Pago.OrderBy(Function(f) f.orden).First.tipo)
            ' La forma de pago GIFT CARD debita la cuenta del servicio; configurar de nuevo se la da a una que no la tiene.
            Dim fp = ClsEnumerados.Instancia.Formas_Pago.Single(Function(f) f.tipo = "GIFT CARD")
            Assert.Equal(cta.id, fp.cuenta_id)
            fp.cuenta_id = 0 : fp.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
            ConDialogos(Sub() Control(Of Button)(frm, "btnConfigurar").PerformClick(), Sub(d) titulos.Add(d.Text))
            Assert.Equal(cta.id, ClsEnumerados.Instancia.Formas_Pago.Single(Function(f) f.tipo = "GIFT CARD").cuenta_id)
            Assert.Equal(cta.v_IdDescripcion, Control(Of TextBox)(frm, "txtCuenta").Text)
            Assert.Contains("Estado: OPERATIVO", Control(Of ListBox)(frm, "lstEstado").Items.Cast(Of String))
        End Using
    End Sub
End Class
