Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de prefacturas pendientes de un cliente, con las líneas de la elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmPrefacturasTests
    Private Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    Private Shared Function PrefacturaGuardada(ByRef prod As producto) As ClsFacturaVta
        Dim pre As New ClsFacturaVta With {.Factura = ClsFacturaVtaTests.NuevaVenta(prod)}
        ' El rubro del producto con la cuenta contable que pide la factura.
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS PREFACTURA", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO PREFACTURA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        prod.rubro_id = r.id
        prod.Update(conn, Nothing)
        With pre.Prefactura
            .entidad_id = pre.Factura.entidad_id
            .sucursal_id = 1
            .usuario_id = 1
            .usuario_registra_id = 1
            .nro_prefactura = "0001-" & pre.Prefactura.ReturnLastNro().ToString("00000000")
            .fecha = ClsMain.FechaHoy
            .tipo_factura = "VENTA"
        End With
        pre.IniciarTrn()
        pre.PersistirPrefactura()
        pre.gettrn.Commit()
        Return pre
    End Function

    Private Shared Function Cliente(pre As ClsFacturaVta) As cliente
        Dim cli As New cliente
        cli.Fill(pre.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Return cli
    End Function

    ''' <summary>
    ''' Contesta sólo el diálogo de arriba, desde la segunda vuelta en que lo ve (ya cargado): guarda la pantalla de venta
    ''' (una vez por vez, hasta que se cierra), autoriza como el administrador, elige el cliente o las existencias dados y
    ''' contesta Sí a lo demás; devuelve los avisos.
    ''' </summary>
    Friend Shared Function GuardandoLaVenta(accion As Action, Optional elegido As cliente = Nothing, Optional preparar As Action(Of FrmFacturaExistencia) = Nothing, Optional existencias As List(Of npProductoExistencia) = Nothing) As List(Of String)
        Dim avisos As New List(Of String), anterior As Form = Nothing, ocupado = False, vueltas = 0
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                   If f IsNot anterior Then anterior = f : Return
                                   If f Is Nothing OrElse (ocupado AndAlso TypeOf f Is FrmFacturaExistencia) Then Return
                                   vueltas += 1
                                   If vueltas > 20 Then
                                       f.DialogResult = DialogResult.Cancel
                                   ElseIf TypeOf f Is FrmFacturaExistencia Then
                                       ocupado = True
                                       preparar?.Invoke(f)
                                       f.BeginInvoke(Sub()
                                                         f.GetType.GetMethod("btnAceptar_ButtonClick", Flags).Invoke(f, {Nothing, EventArgs.Empty})
                                                         ocupado = False
                                                     End Sub)
                                   ElseIf f.GetType.Name = "FrmAutorizar" Then
                                       avisos.Add(f.Text)
                                       f.Controls.OfType(Of TextBox).First.Text = "admin"
                                       f.Controls.OfType(Of TextBox).Last.Text = "admin"
                                       f.Controls.OfType(Of Button).First(Function(b) b.Text = "Aceptar").PerformClick()
                                   ElseIf f.GetType.Name = "DlgProductoExistencias" AndAlso existencias IsNot Nothing Then
                                       f.Tag = existencias
                                       f.DialogResult = DialogResult.OK
                                   ElseIf f.GetType.Name = "DlgCliente" Then
                                       f.Tag = elegido
                                       f.DialogResult = DialogResult.OK
                                   Else
                                       avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text))
                                       f.DialogResult = DialogResult.Yes
                                   End If
                               End Sub
            t.Start()
            accion()
        End Using
        Return avisos
    End Function

    <Fact>
    Public Sub LaListaDelClienteMuestraSuPrefacturaPendiente()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Using frm As New FrmAdmPrefacturas(Cliente(pre))
            frm.Show()
            Dim lista = CType(frm.Controls.Find("dgvPreFacturas", True).First, DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvPreFacturaLineas", True).First, DataGridView)
            Assert.Equal(pre.Prefactura.id, CType(lista.Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, prefactura).id)
            Assert.Equal(242D, CDec(lineas.Rows(0).Cells("SubTotal").Value))
            Assert.Equal(pre.Prefactura.id, frm.PrefacturaSeleccionada.id)
            ' Anularla: el usuario confirma y elige el depósito de devolución; la mercadería vuelve.
            Using DialogosFacturas.ResponderTodo()
                GetType(FrmAdmPrefacturas).GetMethod("btnAnularPrefactura_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
            End Using
            Dim anulada As New prefactura
            anulada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.True(anulada.anulada > New Date(1900, 1, 2), CStr(anulada.anulada))
            Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
        End Using
    End Sub

    Private Shared Function Facturar(pre As ClsFacturaVta, metodo As String, boton As String, Optional elegido As cliente = Nothing) As List(Of String)
        Using frm As New FrmAdmPrefacturas(Cliente(pre))
            frm.Show()
            Dim btn = GetType(FrmAdmPrefacturas).GetProperty(boton, Flags).GetValue(frm)
            Return GuardandoLaVenta(Sub() GetType(FrmAdmPrefacturas).GetMethod(metodo, Flags).Invoke(frm, {btn, EventArgs.Empty}), elegido)
        End Using
    End Function

    <Fact>
    Public Sub FacturarLaPrefacturaAOtroClienteLaFacturaAEse()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim otro As New cliente With {.nombre = "OTRO", .ApeyNom = "OTRO CLIENTE", .iva = "CONSUMIDOR FINAL"}
        otro.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim avisos = Facturar(pre, "btnFacturarAOtroCliente_Click", "btnFacturarPruebaAOtroCliente", otro)
        Dim fac = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", otro.id))
        Assert.Equal(pre.Prefactura.id, fac.prefactura_id)
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaFiscalLaAutorizaEnArca()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim avisos = Facturar(pre, "btnCargarFactura_Click", "btnCargarFactura")
        Dim fac = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", pre.Factura.entidad_id))
        Assert.True(fac.conciliado, String.Join(" | ", avisos))
        Assert.Equal(1, fac.pto_vta_id)
        Assert.NotEmpty(fac.getAdicional("fe_cae"))
    End Sub

    <Fact>
    Public Sub FacturarConGarantiaSeparadaGuardaLaFacturaDeProductos()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim avisos = Facturar(pre, "btnFacturarConGarantiaSeparada_Click", "btnFacturarConGarantiaSeparadaPrueba")
        Dim facs = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", pre.Factura.entidad_id)
        Assert.True(facs.Count = 2, String.Join(" | ", avisos))
    End Sub

    <Fact>
    Public Sub ModificarLaPrefacturaDeOtroVendedorPideAutorizacionYLaGuarda()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        ' El vendedor de la sesión no es quien la registró ni tiene el permiso: la autoriza el administrador.
        ClsVariablesSesion.Instancia.Iniciar(BaseDatos.CadenaConexion(), 2, 1)
        Try
            Dim avisos As List(Of String)
            Using frm As New FrmAdmPrefacturas(Cliente(pre))
                frm.Show()
                avisos = GuardandoLaVenta(Sub() GetType(FrmAdmPrefacturas).GetMethod("btnModificar_Click", Flags).Invoke(frm, {Nothing, EventArgs.Empty}), Nothing, Sub(f) f.Controls.Find("txtObservacion", True).First.Text = "MODIFICADA")
            End Using
            Assert.Contains("Autorización", avisos)
            Dim guardada As New prefactura
            guardada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.True(guardada.observaciones = "MODIFICADA", String.Join(" | ", avisos))
        Finally
            BaseDatos.AbrirSesion()
        End Try
    End Sub

    <Fact>
    Public Sub ImprimirLaPrefacturaSuContratoYSusRemitosAbreCadaReporte()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Using frm As New FrmAdmPrefacturas(Cliente(pre))
            frm.Show()
            For Each metodo In {"btnImprimir_Click", "btnImprimirContrato_Click", "btnPfImprimirRemito_Click", "btnPfImprimirRemitoSinValor_Click"}
                Dim antes = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count
                Dim avisos = GuardandoLaVenta(Sub() GetType(FrmAdmPrefacturas).GetMethod(metodo, Flags).Invoke(frm, {Nothing, EventArgs.Empty}))
                Assert.True(Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count > antes, metodo & ": " & String.Join(" | ", avisos))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaDePruebaGuardaLaFacturaYLaSacaDeLaLista()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim cli = Cliente(pre)
        Using frm As New FrmAdmPrefacturas(cli)
            frm.Show()
            Dim avisos = GuardandoLaVenta(Sub() GetType(FrmAdmPrefacturas).GetMethod("btnCargarFactura_Click", Flags).Invoke(frm, {frm.Controls.Find("btnCargarFacturaPrueba", True).FirstOrDefault, EventArgs.Empty}))
            Dim fac = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", cli.id)
            Assert.True(fac.Count = 1, String.Join(" | ", avisos))
            Assert.Equal(242D, fac(0).v_TotalFactura)
            Dim facturada As New prefactura
            facturada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.Equal(fac(0).id, facturada.factura_id)
        End Using
    End Sub
End Class
