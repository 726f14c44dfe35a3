Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Las notas de FrmNotaCD abiertas como las abre el listado de facturas, hechas con sus botones y menús.</summary>
<Collection("BaseDatos")>
Public Class NotasPantallaTests

    ''' <summary>La nota como la abre el listado de facturas: preparada como diálogo y mostrada bajo la ventana principal.</summary>
    Friend Shared Function Abrir(nota As FrmNotaCD) As FrmNotaCD
        modFiscal.AFIP_Fe_Param.Url = Nothing ' la dirección del parámetro, la del servicio de esta máquina
        Dim frm As FrmNotaCD = modPermisos.ClsPermisos.loadForm(nota, True)
        frm.Show()
        Return frm
    End Function

    ''' <summary>Contesta el pago que se abre con la forma de pago dada y el importe (vacío: el que propone); los avisos con Sí.</summary>
    Friend Shared Function Pagando(forma As String, Optional importe As String = "") As Func(Of Form, DialogResult?)
        Return Function(f)
                   If TypeOf f IsNot modTesoreria.FrmPago Then Return DialogResult.Yes
                   Dim cbx As ComboBox = Campo(f, "cbxFormaPago")
                   If cbx.Enabled Then cbx.SelectedItem = cbx.Items.Cast(Of forma_pago).First(Function(x) x.nombre = forma)
                   If importe <> "" Then Campo(Of TextBox)(f, "txtImporte").Text = importe
                   Campo(Of Button)(f, "btnAceptar").PerformClick()
                   Return Nothing
               End Function
    End Function

    ''' <summary>Guarda la nota con su botón, contestando Sí; devuelve la nota guardada y los textos de los diálogos.</summary>
    Friend Shared Function Guardar(frm As FrmNotaCD, ByRef avisos As List(Of String)) As factura
        avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim nota As New factura
        nota.FillByfactura(CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.id, ClsVariablesSesion.Instancia.getConn)
        Return nota
    End Function

    <Fact>
    Public Sub LaNotaDeDebitoPorConceptoSeGuardaConSuCAE()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = Abrir(New FrmNotaCD(fac, CType(True, Boolean?)))
        Dim pedido As String = Nothing
        FacturaExistenciaTests.Respondiendo(Sub() Campo(Of Button)(frm, "btnServicioFactura").PerformClick(),
            Function(f)
                Dim cbx As ComboBox = Campo(f, "cbxDato")
                If cbx.Items.Count > 0 Then
                    cbx.SelectedItem = cbx.Items.Cast(Of servicio).Single(Function(s) s.descripcion = "SERVICIO TECNICO")
                Else
                    pedido = Campo(Of Label)(f, "lblMensaje").Text
                    Campo(Of TextBox)(f, "txtDato").Text = "150"
                End If
                Campo(Of Button)(f, "btnAceptar").PerformClick()
                Return Nothing
            End Function)
        Assert.Equal("Indique el importe para el concepto: SERVICIO TECNICO.", pedido)
        FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnAgregarPago"), Pagando("CUENTA CORRIENTE (CTA CTE)"))
        Dim avisos As List(Of String) = Nothing
        Dim nota = Guardar(frm, avisos)

        Assert.True(nota.tipo_factura = "NOTA DE DEBITO", String.Join(" | ", avisos))
        Dim linea = nota.lst_FacturaLinea.Single
        Assert.Equal("DEBITO", linea.Servicio.tipo_credeb)
        Assert.Equal(150D, linea.precio)
        Assert.Equal(150D, nota.lst_Pago.Single.importe)
        Assert.Equal(1, nota.lst_Pago.Single.PagoCtaCte.cuotas) ' el pago a cuenta guarda sus cuotas
        Assert.False(String.IsNullOrEmpty(nota.v_CAE))
        ' La nota de débito no devuelve la línea de la factura: la prenota por devolución la lleva.
        fac.FillByfactura(fac.id, ClsVariablesSesion.Instancia.getConn)
        Dim pre = Abrir(New FrmPreNotaCD("CREDITO", fac))
        Assert.Equal(-242D, CType(Campo(pre, "Cls"), ClsFacturaVta).Factura.v_TotalFactura)
        pre.Close()
    End Sub

    <Fact>
    Public Sub LosPagosDeLaNotaSeQuitanAgreganYModifican()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = Abrir(New FrmNotaCD("CREDITO", fac, fac.conciliado, ClsVariablesSesion.Instancia))
        Dim dgv As DataGridView = Campo(frm, "dgvPago")
        Dim menu = Function(nombre As String) Campo(Of ToolStripMenuItem)(frm, nombre)
        ' La devolución que propone la pantalla se quita, y se paga en efectivo primero una parte y luego todo.
        dgv.SelectAll()
        menu("btnEliminarPago").PerformClick()
        Assert.Equal(0, dgv.Rows.Count)
        FacturaExistenciaTests.Respondiendo(Sub() menu("btnAgregarPago").PerformClick(), Pagando("EFECTIVO", "100"))
        dgv.CurrentCell = dgv.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        FacturaExistenciaTests.Respondiendo(Sub() menu("btnModificarPago").PerformClick(), Pagando("EFECTIVO", "242"))
        Dim avisos As List(Of String) = Nothing
        Dim nota = Guardar(frm, avisos)

        Assert.True(nota.id > 0, String.Join(" | ", avisos))
        Dim pago = nota.lst_Pago.Single
        Assert.Equal(1, pago.forma_pago_id)
        Assert.Equal(-242D, pago.importe)
    End Sub

    <Fact>
    Public Sub LaNotaEnElPuntoDeVentaHasarSeImprimeEnLaFiscalConSuLote()
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")))
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = "FISCAL NOTA", .conciliado = True, .fiscal = True, .orden = 99}
        pv.setAdicional("COMPROBANTE", "FACTURA|NOTA DE CREDITO|NOTA DE DEBITO")
        pv.Insert(conn, Nothing)
        Dim fis As New fiscal With {.marca = "HASAR", .pto_vta_id = pv.id, .nombre = "HASAR NOTA " & pv.nro}
        fis.Insert(conn, Nothing)
        ClsEnumerados.Instancia.lstPtoVtaSucursal = Nothing
        ClsEnumerados.Instancia.lst_Fiscal = Nothing
        Dim frm = Abrir(New FrmNotaCD(fac, CType(True, Boolean?)))
        ' Se cambia al punto de venta de la fiscal y se le abre un lote.
        Dim cbx As ComboBox = Campo(frm, "cbxPtoVta")
        cbx.SelectedItem = cbx.Items.Cast(Of pto_vta).Single(Function(p) p.id = pv.id)
        Assert.Equal("00000001", Campo(Of TextBox)(frm, "txtNroFact").Text)
        FacturaExistenciaTests.Respondiendo(Sub() Campo(Of Button)(frm, "btnNuevoLoteFiscal").PerformClick(),
            Function(f)
                Dim fiscales As ComboBox = Campo(f, "cbxFiscal")
                fiscales.SelectedItem = fiscales.Items.Cast(Of fiscal).Single(Function(x) x.id = fis.id)
                Campo(Of Button)(f, "btnAceptar").PerformClick()
                Return Nothing
            End Function)
        FacturaExistenciaTests.Respondiendo(Sub() Campo(Of Button)(frm, "btnServicioFactura").PerformClick(),
            Function(f)
                Dim c As ComboBox = Campo(f, "cbxDato")
                If c.Items.Count > 0 Then c.SelectedIndex = 0 Else Campo(Of TextBox)(f, "txtDato").Text = "150"
                Campo(Of Button)(f, "btnAceptar").PerformClick()
                Return Nothing
            End Function)
        FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnAgregarPago"), Pagando("EFECTIVO"))
        Dim avisos As List(Of String) = Nothing
        Dim nota = Guardar(frm, avisos)

        Assert.True(nota.pto_vta_id = pv.id, String.Join(" | ", avisos))
        Assert.Equal(pv.vNro & "-00000001", nota.nro_factura)
        Assert.Equal(1, New modFiscal.ClsFiscal().getUltimoNroFactura(nota))
        Assert.Equal(TablaDB.ClsEntidadAbstract.FillListBy(Of fiscal_lote)(conn, "fiscal_id", fis.id).Single.id, nota.FiscalLoteLinea.fiscal_lote_id)
    End Sub
End Class
