Imports Xunit
Imports modEntities

''' <summary>
''' Lo que la lista de presupuestos, abierta desde el menú de la ventana principal, hace con el elegido desde su menú
''' contextual: modificarlo, duplicarlo, facturarlo, prefacturarlo, pedirlo, reimprimirlo y eliminarlo.
''' </summary>
<Collection("BaseDatos")>
Public Class FrmAdmPresupuestosTests
    Private Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    ''' <summary>Un presupuesto guardado hoy de dos unidades a 121 de un producto con cuenta contable, IVA y existencias, con la forma de pago dada (efectivo), para un cliente nuevo.</summary>
    Friend Shared Function PresupuestoGuardado(Optional forma_pago_id As Integer = 1) As ClsPresupuesto
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS PRESUPUESTO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO PRESUPUESTO", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO PRESUPUESTADO", .precio_vta = 121D, .rubro_id = r.id, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)
        ' Con su IVA, que pide la factura fiscal.
        Dim iva As New tipo_producto_calculo With {.tipo = "IVA"}
        iva.Insert(conn, Nothing)
        Dim calc As New producto_calculo With {.producto_id = prod.id, .tipo_producto_calculo_id = iva.id, .importe = 21D, .empresa_id = ClsVariablesSesion.Instancia.Empresa.id}
        calc.Insert(conn, Nothing)
        Dim cli As New cliente With {.nombre = "PRESUPUESTO", .ApeyNom = "CLIENTE DEL PRESUPUESTO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim cls As New ClsPresupuesto
        With cls.Presupuesto
            .Cliente = cli
            ' Del último punto de venta de presupuestos, no del que la pantalla propone primero.
            .nro_presupuesto = ClsEnumerados.Instancia.lstPtoVtaSucursal.Last(Function(pv) Not pv.conciliado).vNro & "-" & New Random().Next(10000000, 99999999)
            .fechahora = ClsMain.FechaHora
            .sucursal_id = 1
            .usuario_id = 1
            .forma_pago_id = forma_pago_id
            .observaciones = "ENTREGA EN OBRA"
            .lstPresupuestoLinea.Add(New presupuesto_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 2D, .precio = 121D})
        End With
        cls.IniciarTrn()
        cls.PersistirPresupuesto()
        cls.gettrn.Commit()
        Return cls
    End Function

    ''' <summary>Abre la pantalla de ese título desde el menú Ventas de la ventana principal de la sesión abierta.</summary>
    Friend Shared Function DelMenu(titulo As String) As Form
        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = titulo).PerformClick()
        Return mdi.MdiChildren.Last
    End Function

    ''' <summary>
    ''' Elige en la grilla la fila del documento, abre su menú contextual y hace clic en el ítem, contestando los diálogos
    ''' como el usuario (ver Contestando); devuelve los avisos.
    ''' </summary>
    Friend Shared Function DelMenuContextual(grilla As DataGridView, id As Integer, item As String, Optional llenar As Action(Of Form) = Nothing) As List(Of String)
        Pantalla.Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(CallByName(r.DataBoundItem, "id", CallType.Get)) = id))
        Dim cms = grilla.ContextMenuStrip
        cms.Show(grilla, New Drawing.Point(20, 20))
        ' Un ítem de un submenú se nombra como "padre/ítem": se abre el submenú del padre.
        Dim it As ToolStripItem = Nothing
        For Each nombre In item.Split("/"c)
            Dim padre = TryCast(it, ToolStripDropDownItem)
            padre?.ShowDropDown()
            it = If(padre Is Nothing, cms.Items, padre.DropDownItems)(nombre)
        Next
        Try
            Assert.True(it.Available AndAlso it.Enabled, item)
            Return Contestando(Sub() it.PerformClick(), llenar)
        Finally
            cms.Close()
        End Try
    End Function

    ''' <summary>
    ''' Hace la acción contestando cada diálogo una vez cargado: llenar lo completa primero; la pantalla de venta se guarda;
    ''' las existencias, los depósitos y las autorizaciones (como el administrador) se aceptan; a los avisos se
    ''' contesta Sí u OK. Un diálogo que sigue abierto mucho tiempo se cancela. Devuelve los textos de todos.
    ''' </summary>
    Friend Shared Function Contestando(accion As Action, Optional llenar As Action(Of Form) = Nothing) As List(Of String)
        Dim avisos As New List(Of String), vueltas As New Dictionary(Of Form, Integer)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       Dim n = If(vueltas.ContainsKey(f), vueltas(f), 0) + 1
                                       vueltas(f) = n
                                       If n = 1 Then avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text)) : Continue For
                                       If n > 60 Then f.DialogResult = DialogResult.Cancel : Continue For
                                       If f.GetType.Assembly.GetName.Name = "System.Windows.Forms" Then
                                           Dim si = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes" OrElse b.Text = "OK")
                                           If si IsNot Nothing Then si.PerformClick() Else f.Close()
                                           Continue For
                                       End If
                                       If n > 2 Then Continue For
                                       Dim frm = f
                                       frm.BeginInvoke(Sub()
                                                           llenar?.Invoke(frm)
                                                           If frm.DialogResult <> DialogResult.None Then Exit Sub
                                                           Select Case frm.GetType.Name
                                                               Case "FrmFacturaExistencia"
                                                                   ' Con Guardar deshabilitado el usuario sólo puede cerrarla.
                                                                   Dim guardar = CType(Pantalla.Campo(frm, "btnAceptar"), ToolStripSplitButton)
                                                                   If guardar.Enabled Then guardar.PerformButtonClick() Else avisos.Add("Guardar deshabilitado") : frm.DialogResult = DialogResult.Cancel
                                                               Case "FrmAutorizar"
                                                                   Pantalla.Campo(Of TextBox)(frm, "txtUsuario").Text = "admin"
                                                                   Pantalla.Campo(Of TextBox)(frm, "txtClave").Text = "admin"
                                                                   Botones(frm).First(Function(b) b.Text = "Aceptar").PerformClick()
                                                               Case "FrmIngresar"
                                                                   Dim lista = Pantalla.Campo(Of ComboBox)(frm, "cbxDato")
                                                                   If lista.Visible AndAlso lista.SelectedIndex < 0 Then lista.SelectedIndex = 0
                                                                   Pantalla.Campo(Of Button)(frm, "btnAceptar").PerformClick()
                                                               Case "DlgProductoExistencias"
                                                                   Pantalla.Campo(Of Button)(frm, "btnAceptar").PerformClick()
                                                               Case "FrmConfirmar"
                                                                   Botones(frm).First(Function(b) b.DialogResult = DialogResult.Yes OrElse b.DialogResult = DialogResult.OK).PerformClick()
                                                           End Select
                                                       End Sub)
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
        Return avisos
    End Function

    Private Shared Function Botones(c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button).Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) Botones(x)))
    End Function

    ''' <summary>La lista de presupuestos del menú y, en ella, el ítem del menú contextual hecho sobre el presupuesto.</summary>
    Private Shared Function EnLaLista(pre As ClsPresupuesto, item As String, Optional llenar As Action(Of Form) = Nothing) As List(Of String)
        Using frm = DelMenu("Presupuestos")
            Return DelMenuContextual(Pantalla.Control(Of DataGridView)(frm, "dgvPresupuestos"), pre.Presupuesto.id, item, llenar)
        End Using
    End Function

    ''' <summary>El documento tiene el cliente, el producto, la cantidad y el precio del presupuesto.</summary>
    Friend Shared Sub ComoElPresupuesto(pre As ClsPresupuesto, entidad_id As Integer, producto_id As Integer, cantidad As Decimal, precio As Decimal)
        Dim pl = pre.Presupuesto.lstPresupuestoLinea.Single
        Assert.Equal({pre.Presupuesto.entidad_id, pl.producto_id}, {entidad_id, producto_id})
        Assert.Equal({2D, 121D}, {cantidad, precio})
    End Sub

    Private Shared Function Facturas(pre As ClsPresupuesto) As List(Of factura)
        Return TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
    End Function

    <Fact>
    Public Sub FacturarElPresupuestoDePruebaGuardaLaFacturaDeSuClienteYSusLineas()
        ' En la cuenta corriente de presupuestos, la forma de pago que ofrece su pantalla.
        Dim pre = PresupuestoGuardado(3000)
        Dim avisos = EnLaLista(pre, "CargarFacturaPruebaToolStripMenuItem")
        Dim fac = Facturas(pre)
        Assert.True(fac.Count = 1, String.Join(" | ", avisos))
        Dim l = fac(0).lst_FacturaLinea.Single
        ComoElPresupuesto(pre, fac(0).entidad_id, l.producto_id, l.cantidad, l.precio)
        Assert.False(fac(0).conciliado)
        ' Es del cliente del presupuesto, no del consumidor final, con su observación y su forma de pago.
        Assert.False(fac(0).vConsumidorFinal)
        Assert.Equal("ENTREGA EN OBRA", fac(0).observacion)
        Assert.Equal({3000, 1}, {fac(0).lst_Pago.Single.forma_pago_id, fac(0).lst_Pago.Single.PagoCtaCte.cuotas})
    End Sub

    <Fact>
    Public Sub FacturarElPresupuestoFiscalLaAutorizaEnArcaYDejaDeEstarPendiente()
        Dim pre = PresupuestoGuardado()
        Dim avisos = EnLaLista(pre, "btnCargarFactura")
        Dim fac = Facturas(pre)
        Assert.True(fac.Count = 1, String.Join(" | ", avisos))
        Dim l = fac(0).lst_FacturaLinea.Single
        ComoElPresupuesto(pre, fac(0).entidad_id, l.producto_id, l.cantidad, l.precio)
        Assert.True(fac(0).conciliado)
        Assert.NotEmpty(fac(0).getAdicional("fe_cae"))
        ' Facturado, deja de estar pendiente.
        Dim facturado As New presupuesto
        facturado.Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn)
        Assert.False(facturado.vPendiente)
        ' Ni se puede eliminar: su ítem queda deshabilitado, con el motivo.
        Using frm = DelMenu("Presupuestos")
            Dim grilla = Pantalla.Control(Of DataGridView)(frm, "dgvPresupuestos")
            Pantalla.Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, presupuesto).id = pre.Presupuesto.id))
            Dim eliminar = grilla.ContextMenuStrip.Items("btnEliminarPresupuesto")
            Contestando(Sub() Pantalla.Pulsar(eliminar))
            Assert.Equal("El presupuesto está marcado como facturado.", eliminar.ToolTipText)
            ' Ni se factura otra vez.
            For Each item In {"btnCargarFactura", "CargarFacturaPruebaToolStripMenuItem"}
                Contestando(Sub() Pantalla.Pulsar(grilla.ContextMenuStrip.Items(item)))
            Next
        End Using
        Assert.True(New presupuesto().Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn))
        Assert.Single(Facturas(pre))
    End Sub

    <Fact>
    Public Sub PrefacturarElPresupuestoGuardaLaPrefacturaListadaYLoMarca()
        Dim pre = PresupuestoGuardado()
        Dim avisos = EnLaLista(pre, "btnCargarPrefactura")
        Dim pf = TablaDB.ClsEntidadAbstract.FillListBy(Of prefactura)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(pf.Count = 1, String.Join(" | ", avisos))
        Dim l = pf(0).lst_PrefacturaLinea.Single
        ComoElPresupuesto(pre, pf(0).entidad_id, l.producto_id, l.cantidad, l.precio)
        Dim p As New presupuesto
        p.Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(pf(0).id, p.prefactura_id)
        ' Queda en la lista de prefacturas.
        Using lista = DelMenu("Prefacturas")
            Assert.Contains(Pantalla.Control(Of DataGridView)(lista, "dgvPreFacturas").Rows.Cast(Of DataGridViewRow), Function(r) CType(r.DataBoundItem, prefactura).id = pf(0).id)
        End Using
    End Sub

    <Fact>
    Public Sub ModificarElPresupuestoGuardaElCambioConSuNumero()
        Dim pre = PresupuestoGuardado()
        ' Al modificarlo se le agrega otro producto, elegido de la existencia.
        Dim otro = FacturaExistenciaTests.LineaDeProducto(New factura, 50D).Producto
        producto_cantidad.ActualizarStkCantidad(ClsVariablesSesion.Instancia.getConn, Nothing, otro.id, 10D, 1)
        Dim cliente = ""
        Dim avisos = EnLaLista(pre, "btnModificar", Sub(f)
                                                        If Not TypeOf f Is FrmFacturaExistencia Then Exit Sub
                                                        cliente = f.Controls.Find("lblDatosCliente", True).First.Text
                                                        f.Controls.Find("txtObservacion", True).First.Text = "MODIFICADO"
                                                        CType(f, FrmFacturaExistencia).txtCodigoProducto.Text = otro.cod_bar
                                                        CType(f, FrmFacturaExistencia).btnBuscarProductoStk.PerformClick()
                                                    End Sub)
        Assert.Equal("CLIENTE DEL PRESUPUESTO", cliente)
        Dim lista = TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(lista.Count = 1 AndAlso lista(0).observaciones = "MODIFICADO", String.Join(" | ", avisos))
        Assert.Equal(pre.Presupuesto.nro_presupuesto, lista(0).nro_presupuesto)
        Assert.Equal(1, lista(0).forma_pago_id)
        Assert.Equal(50D, lista(0).lstPresupuestoLinea.Single(Function(x) x.producto_id = otro.id).vTotalLinea)
        Dim l = lista(0).lstPresupuestoLinea.Single(Function(x) x.producto_id <> otro.id)
        ComoElPresupuesto(pre, lista(0).entidad_id, l.producto_id, l.cantidad, l.precio)
    End Sub

    <Fact>
    Public Sub DuplicarElPresupuestoGuardaOtroConSusLineas()
        Dim pre = PresupuestoGuardado()
        ' El original ya se cargó como prefactura: la copia no la lleva, y puede cargarse como la suya.
        pre.Presupuesto.prefactura_id = 99
        pre.Presupuesto.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim avisos = EnLaLista(pre, "btnDuplicar")
        Dim otro = TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", pre.Presupuesto.entidad_id).Where(Function(x) x.id <> pre.Presupuesto.id).ToList
        Assert.True(otro.Count = 1, String.Join(" | ", avisos))
        Assert.NotEqual(pre.Presupuesto.nro_presupuesto, otro(0).nro_presupuesto)
        Assert.Equal(0, otro(0).prefactura_id)
        Dim l = otro(0).lstPresupuestoLinea.Single
        ComoElPresupuesto(pre, otro(0).entidad_id, l.producto_id, l.cantidad, l.precio)
    End Sub

    <Fact>
    Public Sub CargarPedidoDelPresupuestoGuardaElPedidoConSusLineas()
        Dim pre = PresupuestoGuardado()
        Dim cs As New cliente_sucursal With {.cliente_id = pre.Presupuesto.entidad_id, .direccion = "CALLE 1"}
        cs.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' La línea lleva un 10% de descuento por promoción, que pasa al pedido como bonificación.
        Dim promo As New promocion With {.descripcion = "PROMO PEDIDO", .fecha_inicio = Today.AddDays(-1)}
        promo.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim pl As New promocion_linea With {.promocion_id = promo.id, .descripcion = "PROMO PEDIDO", .tipo = "PORCENTAJE", .descuento = 10D}
        pl.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        With pre.Presupuesto.lstPresupuestoLinea.First
            .promocion_linea_id = pl.id : .descuento = 24.2D
            .Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        End With
        Dim filas = 0
        EnLaLista(pre, "btnCargarPedido", Sub(d)
                                             If Not TypeOf d Is FrmPedido Then Exit Sub
                                             filas = Pantalla.Control(Of DataGridView)(d, "dgvLnPedidos").RowCount
                                             ' F10 guarda el pedido.
                                             GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(d, {New KeyEventArgs(Keys.F10)})
                                         End Sub)
        Assert.Equal(1, filas)
        Dim ped = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido)(Nothing, "cliente_sucursal_id", cs.id))
        Dim linea = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", ped.id))
        ComoElPresupuesto(pre, pre.Presupuesto.entidad_id, linea.producto_id, linea.cantidad, linea.precio)
        Assert.Equal(pl.id, linea.promocion_linea_id)
        Assert.Equal(24.2D, linea.bonificacion)
    End Sub

    <Fact>
    Public Sub ReimprimirElPresupuestoMuestraSuComprobante()
        Dim pre = PresupuestoGuardado()
        ' Con un descuento en la línea, su importe es el que suma al total.
        With pre.Presupuesto.lstPresupuestoLinea.Single
            .descuento = 24.2D : .Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        End With
        EnLaLista(pre, "btnReimprimirPresupuesto")
        Using visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Dim rpt = Assert.IsType(Of modReportes.rptPresupuesto)(visor.ReportViewer1.Report)
            Assert.Equal("PRESUPUESTO " & pre.Presupuesto.nro_presupuesto, rpt.DocumentName)
            Assert.Equal(217.8D, CDec(CType(rpt.DataSource, DataTable).Rows(0)("Importe")))
        End Using
    End Sub

    <Fact>
    Public Sub EliminarElPresupuestoDesdeLaListaLoBorra()
        Dim pre = PresupuestoGuardado()
        Dim avisos = EnLaLista(pre, "btnEliminarPresupuesto")
        Assert.Contains("El presupuesto se ha eliminado con éxito.", avisos)
        Assert.False(New presupuesto().Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn))
    End Sub
End Class
