Imports Xunit
Imports modEntities

''' <summary>Lo que la lista de presupuestos hace con el elegido a través de la pantalla de venta: facturarlo, prefacturarlo, modificarlo, duplicarlo, eliminarlo.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmPresupuestosTests
    Private Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    ''' <summary>Un presupuesto guardado de un producto con cuenta contable, para un cliente nuevo.</summary>
    Private Shared Function PresupuestoGuardado() As ClsPresupuesto
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS PRESUPUESTO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO PRESUPUESTO", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO PRESUPUESTADO", .precio_vta = 121D, .rubro_id = r.id, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)
        Dim cli As New cliente With {.nombre = "PRESUPUESTO", .ApeyNom = "CLIENTE DEL PRESUPUESTO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim cls As New ClsPresupuesto
        With cls.Presupuesto
            .Cliente = cli
            .nro_presupuesto = "0002-" & New Random().Next(10000000, 99999999)
            .fechahora = ClsMain.FechaHora
            .sucursal_id = 1
            .usuario_id = 1
            .lstPresupuestoLinea.Add(New presupuesto_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 2D, .precio = 121D})
        End With
        cls.IniciarTrn()
        cls.PersistirPresupuesto()
        cls.gettrn.Commit()
        Return cls
    End Function

    ''' <summary>Abre la lista del cliente del presupuesto y llama al manejador con el emisor dado; devuelve los avisos.</summary>
    Private Shared Function Ejecutar(pre As ClsPresupuesto, metodo As String, Optional boton As String = Nothing, Optional preparar As Action(Of FrmFacturaExistencia) = Nothing) As List(Of String)
        Using frm As New FrmAdmPresupuestos(pre.Presupuesto.Cliente)
            frm.Show()
            GetType(FrmAdmPresupuestos).GetMethod("btnBuscarPresup_Click", Flags).Invoke(frm, {Nothing, EventArgs.Empty, Nothing})
            Dim emisor = If(boton Is Nothing, Nothing, GetType(FrmAdmPresupuestos).GetField("_" & boton, Flags)?.GetValue(frm))
            ' Del depósito se toman las unidades presupuestadas.
            Dim linea = pre.Presupuesto.lstPresupuestoLinea.First
            Dim stock As New List(Of npProductoExistencia) From {New npProductoExistencia(New producto_cantidad With {.producto_id = linea.producto_id, .Producto = linea.Producto, .deposito_id = 1, .cantidad = linea.cantidad})}
            Return FrmAdmPrefacturasTests.GuardandoLaVenta(Sub() GetType(FrmAdmPresupuestos).GetMethod(metodo, Flags).Invoke(frm, {emisor, EventArgs.Empty}), Nothing, preparar, stock)
        End Using
    End Function

    Private Shared Sub Cobrar(f As FrmFacturaExistencia)
        Dim cls As ClsFacturaVta = f.GetType.GetField("Cls", Flags).GetValue(f)
        Dim falta = cls.Factura.v_TotalFactura - cls.Factura.lst_Pago.Sum(Function(x) x.importe)
        If falta > 0 Then cls.Factura.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                                .forma_pago_id = 1, .importe = falta})
    End Sub

    Private Shared Function Releido(pre As ClsPresupuesto) As presupuesto
        Dim p As New presupuesto
        p.Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn)
        Return p
    End Function

    <Fact>
    Public Sub FacturarElPresupuestoGuardaLaFacturaDeSuCliente()
        Dim pre = PresupuestoGuardado()
        Dim avisos = Ejecutar(pre, "btnCargarFactura_Click", "CargarFacturaPruebaToolStripMenuItem", AddressOf Cobrar)
        Dim fac = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(fac.Count = 1, String.Join(" | ", avisos))
        Assert.Equal(242D, fac(0).v_TotalFactura)
    End Sub

    <Fact>
    Public Sub PrefacturarElPresupuestoGuardaLaPrefacturaYLoMarca()
        Dim pre = PresupuestoGuardado()
        Dim avisos = Ejecutar(pre, "btnCargarPrefactura_Click", Nothing, AddressOf Cobrar)
        Dim pf = TablaDB.ClsEntidadAbstract.FillListBy(Of prefactura)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(pf.Count = 1, String.Join(" | ", avisos))
        Assert.Equal(pf(0).id, Releido(pre).prefactura_id)
    End Sub

    <Fact>
    Public Sub ModificarYDuplicarElPresupuesto()
        Dim pre = PresupuestoGuardado()
        Dim avisos = Ejecutar(pre, "btnPresupModificar_Click", Nothing, Sub(f) f.Controls.Find("txtObservacion", True).First.Text = "MODIFICADO")
        Dim lista = TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(lista.Count = 1, String.Join(" | ", avisos))
        Assert.Equal("MODIFICADO", lista(0).observaciones)
        Assert.Equal(pre.Presupuesto.nro_presupuesto, lista(0).nro_presupuesto)

        avisos = Ejecutar(pre, "btnPresupDuplicar_Click")
        lista = TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", pre.Presupuesto.entidad_id)
        Assert.True(lista.Count = 2, String.Join(" | ", avisos))
        Assert.NotEqual(lista(0).nro_presupuesto, lista(1).nro_presupuesto)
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
        Using frm As New FrmAdmPresupuestos(pre.Presupuesto.Cliente)
            frm.Show()
            GetType(FrmAdmPresupuestos).GetMethod("btnBuscarPresup_Click", Flags).Invoke(frm, {Nothing, EventArgs.Empty, Nothing})
            Pantalla.ConDialogos(Sub() Pantalla.Clic(frm, "btnCargarPedido_Click"),
                                 Sub(d)
                                     If TypeOf d Is FrmPedido AndAlso d.Tag Is Nothing Then
                                         d.Tag = "visto"
                                         d.BeginInvoke(Sub() d.GetType.GetMethod("FrmPedido_KeyDown", Flags).Invoke(d, {d, New KeyEventArgs(Keys.F10)}))
                                     End If
                                 End Sub)
        End Using
        Dim ped = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido)(Nothing, "cliente_sucursal_id", cs.id))
        Dim linea = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", ped.id))
        Assert.Equal(pre.Presupuesto.lstPresupuestoLinea.First.producto_id, linea.producto_id)
        Assert.Equal(2D, linea.cantidad)
        Assert.Equal(pl.id, linea.promocion_linea_id)
        Assert.Equal(24.2D, linea.bonificacion)
    End Sub

    <Fact>
    Public Sub ReimprimirElPresupuestoMuestraSuComprobante()
        Dim pre = PresupuestoGuardado()
        Using frm As New FrmAdmPresupuestos(pre.Presupuesto.Cliente)
            frm.Show()
            GetType(FrmAdmPresupuestos).GetMethod("btnBuscarPresup_Click", Flags).Invoke(frm, {Nothing, EventArgs.Empty, Nothing})
            Pantalla.Clic(frm, "btnReimprimirPresupuesto_Click")
        End Using
        Using visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Dim rpt = Assert.IsType(Of modReportes.rptPresupuesto)(visor.ReportViewer1.Report)
            Assert.Equal("PRESUPUESTO " & pre.Presupuesto.nro_presupuesto, rpt.DocumentName)
        End Using
    End Sub

    <Fact>
    Public Sub EliminarElPresupuestoDesdeLaListaLoBorra()
        Dim pre = PresupuestoGuardado()
        Dim avisos = Ejecutar(pre, "btnEliminarPresupuesto_Click")
        Assert.Contains("El presupuesto se ha eliminado con éxito.", avisos)
        Assert.False(New presupuesto().Fill(pre.Presupuesto.id, ClsVariablesSesion.Instancia.getConn))
    End Sub

    <Fact>
    Public Sub ElegirUnPresupuestoDeHoyDelClienteLoDevuelve()
        Dim pre = PresupuestoGuardado()
        Using dlg As New DlgPresupuesto(pre.Presupuesto.Cliente)
            dlg.Show()
            GetType(DlgPresupuesto).GetMethod("btnAceptar_Click", Flags).Invoke(dlg, {Nothing, EventArgs.Empty})
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.Equal(pre.Presupuesto.id, CType(dlg.Tag, presupuesto).id)
        End Using
        ' Sin presupuestos en las fechas no hay qué elegir.
        Using dlg As New DlgPresupuesto(New cliente)
            dlg.Show()
            GetType(DlgPresupuesto).GetMethod("btnAceptar_Click", Flags).Invoke(dlg, {Nothing, EventArgs.Empty})
            Assert.Equal(DialogResult.Cancel, dlg.DialogResult)
        End Using
    End Sub
End Class
