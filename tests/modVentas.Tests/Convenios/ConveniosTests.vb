Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>El convenio de débito con el banco como lo llevan FrmGenerarArchivoConvenio y FrmProcesarArchivoConvenio.</summary>
<Collection("BaseDatos")>
Public Class ConveniosTests

    Private Shared ReadOnly _azar As New Random

    ''' <summary>
    ''' Un asociado dado de alta con el diálogo de cliente (documento y, si se pide, CUIL), con deuda vencida en cuenta corriente y,
    ''' si se da, su cuenta del banco (CBU que empieza con 311).
    ''' </summary>
    Private Shared Function Asociado(deuda As Decimal, cbu As String, Optional conCuil As Boolean = True) As cliente
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim dni = _azar.Next(10000000, 99999999)
        Dim cli As cliente
        Using alta As New modEntidad.FrmCliente
            alta.Show()
            For Each c In {"txtApellido=ASOCIADO CONVENIO", "txtDocumento=" & dni, "txtCuil=" & If(conCuil, "20" & dni & "9", "")}
                CType(Pantalla.Campo(alta, c.Split("="c)(0)), TextBox).Text = c.Split("="c)(1)
            Next
            CType(Pantalla.Campo(alta, "btnAceptar"), Button).PerformClick()
            cli = alta.Tag
        End Using
        If cbu <> "" Then Call New entidad_cuenta With {.entidad_id = cli.id, .cbu = cbu}.Insert(conn, Nothing)
        Dim venc = ClsMain.FechaHoy.AddDays(-5)
        Call New libro_diario With {.cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id, .entidad_id = cli.id, .debe = deuda, .moneda_id = 1, .sucursal_id = 1, .fecha = venc, .vencimiento = venc, .cuota = 1, .cuotas = 1, .conciliado = True, .reg_real = True}.Insert(conn, Nothing)
        Return cli
    End Function

    <Fact>
    Public Sub ElArchivoDeDebitoLlevaALosAsociadosConCuentaDelBancoYMarcaAlQueNoLaTiene()
        ' El de la cuenta del banco se dio de alta sólo con su DNI, que es el documento que lleva.
        Dim conCuenta = Asociado(800D, "3110001211000012345678", conCuil:=False)
        Dim sinCuenta = Asociado(500D, "")
        Dim cls As New ClConvenios
        Dim socios = cls.BuscarSociosConDeuda(ClsMain.FechaHoy, "NBCH")
        Dim ok = Assert.Single(socios, Function(s) s.Entidad.id = conCuenta.id)
        Assert.False(ok.hasError, ok.detalle)
        Assert.Equal(CStr(conCuenta.nro_documento), ok.documento)
        Assert.Equal(800D, ok.importe)
        Dim mal = Assert.Single(socios, Function(s) s.Entidad.id = sinCuenta.id)
        Assert.True(mal.hasError)
        Assert.Equal("El asociado no posee cuenta NBCH.", mal.detalle)

        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, "DD" & Now.Ticks & ".TXT")
        Dim lineas As Integer
        Using aceptar As New Timer With {.Interval = 300}
            AddHandler aceptar.Tick, Sub()
                                         For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                             ' El diálogo de guardar: el archivo en la carpeta temporal; el aviso final se acepta.
                                             Dim hijos = f.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control).Concat({c})).ToList
                                             Dim nombre = hijos.OfType(Of ComboBox).FirstOrDefault(Function(c) c.Text.EndsWith(".TXT"))
                                             If nombre Is Nothing Then f.DialogResult = DialogResult.OK : Continue For
                                             nombre.Text = archivo
                                             hijos.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                         Next
                                     End Sub
            aceptar.Start()
            lineas = cls.ArchNBCHDD(ClsMain.FechaHoy, New List(Of ClConvenios.ConvenioSocio) From {ok, mal})
        End Using
        Assert.Equal(1, lineas)
        Dim texto = IO.File.ReadAllLines(archivo)
        Assert.Equal(3, texto.Length)
        Assert.StartsWith("2000001", texto(1))
        Assert.Contains("3110001211000012345678", texto(1))
        Assert.StartsWith("3000001000000080000", texto(2))
        IO.File.Delete(archivo)
    End Sub

    <Fact>
    Public Sub LaRespuestaDelBancoCancelaLaDeudaYElExcedenteQuedaAFavor()
        Dim socio = Asociado(800D, "3110001211000012345678")
        ' También compró de contado: el cobro en caja de esa venta no es deuda de su cuenta corriente.
        Call New libro_diario With {.cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 1).cuenta_id, .entidad_id = socio.id, .debe = 150D, .moneda_id = 1, .sucursal_id = 1, .fecha = ClsMain.FechaHoy, .conciliado = True, .reg_real = True}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' Y una cuota anterior ya pagada con su recibo: el débito no vuelve a cancelarla.
        For Each m In {New libro_diario With {.debe = 300D, .vencimiento = ClsMain.FechaHoy.AddDays(-30)}, New libro_diario With {.haber = 300D}}
            m.cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id : m.entidad_id = socio.id : m.moneda_id = 1 : m.sucursal_id = 1
            m.fecha = ClsMain.FechaHoy.AddDays(-30) : m.comprobante = "FC B 0001-00000001" : m.cuota = 1 : m.cuotas = 1 : m.conciliado = True : m.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Next
        Dim cls As New ClConvenios
        ' Una línea de la respuesta del débito automático: CUIL en 80, resultado 001 en 95, importe en centavos en 98, fecha en 113, P (pagado) en 121.
        Dim linea = New String("0"c, 80) & ("20" & socio.nro_documento & "9").PadLeft(15, "0"c) & "001" & "100000".PadLeft(15, "0"c) &
                    ClsMain.FechaHoy.ToString("yyyyMMdd") & "P" & "DEBITO REALIZADO".PadRight(30)
        Dim importar = GetType(ClConvenios).GetMethod("ImportarArchivoNbch", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.True(CBool(importar.Invoke(cls, {linea, True, "RESPUESTA.TXT"})))
        Dim leida = Assert.Single(cls.lstArchivoRespBco)
        Assert.Equal(1000D, leida.Importe)
        Assert.Equal("SI", leida.Confirmado)
        ' La deuda se manda en varias líneas: una segunda línea no vuelve sobre la cuota que ya canceló la primera.
        importar.Invoke(cls, {linea.Substring(0, 98) & "10000".PadLeft(15, "0"c) & linea.Substring(113), True, "RESPUESTA.TXT"})

        cls.IniciarTrn()
        cls.ProcesarRptaBco(ClsMain.FechaHoy)
        cls.gettrn.Commit()
        Dim movimientos = libro_diario.FillListWhere(Of libro_diario)(Nothing, "entidad_id = @p0 AND haber > 0 AND proceso_id > 0", socio.id)
        Assert.Equal({800D, 200D, 100D}, movimientos.Select(Function(x) x.haber).OrderByDescending(Function(x) x).ToArray)
        Assert.Equal(800D, movimientos.Where(Function(x) x.cuota = 1).Sum(Function(x) x.haber))
        Assert.Equal(1100D, libro_diario.FillListWhere(Of libro_diario)(Nothing, "proceso_id = @p0 AND cuenta_id = 4004", movimientos.First.proceso_id).Single.debe)
    End Sub
    ''' <summary>Desde la pantalla del convenio: la respuesta del banco se imputa, queda en la pestaña "Procesados" y el mismo archivo no se imputa de nuevo.</summary>
    <Fact>
    Public Sub ElArchivoImputadoSeVeEnProcesadosYNoSeImputaDosVeces()
        Dim socio = Asociado(300D, "3110001211000012345678")
        ' Una cuota de una venta anterior, vencida antes: el débito la cancela primero.
        Call New libro_diario With {.cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id, .entidad_id = socio.id, .debe = 100D, .moneda_id = 1, .sucursal_id = 1, .fecha = ClsMain.FechaHoy.AddDays(-40), .vencimiento = ClsMain.FechaHoy.AddDays(-20), .comprobante = "FC B 0001-00000002", .cuota = 1, .cuotas = 1, .conciliado = True}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, "RTA" & Now.Ticks & ".TXT")
        IO.File.WriteAllText(archivo, New String("0"c, 80) & ("20" & socio.nro_documento & "9").PadLeft(15, "0"c) & "001" & "30000".PadLeft(15, "0"c) &
                                      ClsMain.FechaHoy.ToString("yyyyMMdd") & "P" & "DEBITO REALIZADO".PadRight(30) & vbCrLf)
        Dim avisos As New List(Of String)
        ' El diálogo de abrir recibe el archivo; los mensajes se anotan y se aceptan con Sí.
        Dim contestar = Sub(f As Form)
                            Dim hijos As New List(Of Control)
                            Dim juntar As Action(Of Control) = Sub(c)
                                                                  hijos.Add(c)
                                                                  For Each h As Control In c.Controls : juntar(h) : Next
                                                              End Sub
                            juntar(f)
                            Dim nombre = hijos.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                            If nombre IsNot Nothing Then
                                nombre.Text = archivo
                                hijos.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                            Else
                                avisos.Add(String.Join(" ", hijos.Select(Function(c) c.Text)))
                                f.DialogResult = If(hijos.Any(Function(c) c.Text = "Yes"), DialogResult.Yes, DialogResult.OK)
                            End If
                        End Sub
        Using host As New FrmConvenioBanco
            host.Show()
            Dim tabs = CType(host.Controls.Find("tcPrincipal", True).Single, TabControl)
            Dim frm = Campo(Of FrmProcesarArchivoConvenio)(host, "FrmProcesarArchivo")
            Dim aceptar = CType(Ctl(frm, "btnAceptar"), Button)
            tabs.SelectedTab = CType(Ctl(frm, "tpProcesarArchivo"), TabPage)
            Dim importar = Sub()
                               CType(Ctl(frm, "cmbFormato"), ComboBox).SelectedIndex = 1
                               Using t As New Timer With {.Interval = 300}
                                   AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList.ForEach(contestar)
                                   t.Start()
                                   CType(Ctl(frm, "btnSeleArchivo"), Button).PerformClick()
                                   If aceptar.Enabled Then aceptar.PerformClick()
                               End Using
                           End Sub
            importar()
            importar()
            Assert.Contains(avisos, Function(a) a.StartsWith("Archivo ya procesado"))
            Assert.False(aceptar.Enabled)
            tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Procesados")
            Application.DoEvents()
            Dim fila = tabs.SelectedTab.Controls(0).Controls.OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("Archivo").Value) = IO.Path.GetFileName(archivo))
            Assert.Equal(300D, CDec(fila.Cells("Cobrado").Value))
            Assert.Equal(100D, libro_diario.FillListWhere(Of libro_diario)(Nothing, "entidad_id = @p0 AND comprobante = @p1 AND haber > 0", socio.id, "FC B 0001-00000002").Sum(Function(x) x.haber))
        End Using
        IO.File.Delete(archivo)
    End Sub
    ''' <summary>La planilla del débito directo con el importe escrito como texto con punto decimal, leída en una máquina con coma decimal.</summary>
    <Fact>
    Public Sub ElImporteEnTextoDelDebitoDirectoSeLeeConSuPuntoDecimal()
        Dim socio = Asociado(800D, "3110001211000012345678")
        Dim hoja As New DataTable
        For Each c In {"NUM_DNI", "CUIT_DNI", "CBU", "MOTIVO_RE", "IMP_COMP", "IMP_RECH"} : hoja.Columns.Add(c) : Next
        hoja.Rows.Add(CStr(socio.nro_documento), "", "3110001211000012345678", "", "1234.56", "")
        Dim cls As New ClConvenios
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")
        Try
            GetType(ClConvenios).GetMethod("ImportarArchivoNBCH_DD", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cls, {hoja, "DD.XLSX"})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal(1234.56D, Assert.Single(cls.lstArchivoRespBco).Importe)
    End Sub
End Class
