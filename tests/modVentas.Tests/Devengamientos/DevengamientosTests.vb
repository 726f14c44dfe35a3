Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>El devengamiento de intereses punitorios como lo hace FrmDevengamientoIntPunitorios: buscar deudores y emitir las notas de débito.</summary>
<Collection("BaseDatos")>
Public Class DevengamientosTests

    ''' <summary>Un cliente que devenga punitorios (característica de datos_contratos.sql), con una deuda vencida en cuenta corriente.</summary>
    Private Shared Function DeudorVencido(deuda As Decimal, devengaPunitorios As Boolean) As cliente
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "DEUDOR", .ApeyNom = "CLIENTE DEUDOR", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        If devengaPunitorios Then
            Call New entidad_caracteristica With {.caracteristica_id = 4000, .cliente_id = cli.id, .valor = "SI"}.Insert(conn, Nothing)
        End If
        Dim venc = ClsMain.FechaHoy.AddDays(-40)
        Call New libro_diario With {.cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id, .entidad_id = cli.id, .debe = deuda, .moneda_id = 1, .sucursal_id = 1, .fecha = venc, .vencimiento = venc, .proceso_id = 900000 + cli.id}.Insert(conn, Nothing)
        Return cli
    End Function

    <Fact>
    Public Sub LasNotasDeDebitoCobranElInteresYElClienteYaDevengadoNoSeVuelveABuscar()
        Dim deudor = DeudorVencido(10000D, True)
        Dim sinCaracteristica = DeudorVencido(5000D, False)
        Dim hoy = ClsMain.FechaHoy
        Dim cls As New ClsDevengamientosPunitorios
        Dim encontrados = cls.BuscarDevengamientosPunitorios(hoy.AddDays(-1), 0D, hoy, True, cls.getClientesDevengados(hoy).Select(Function(x) x.id).ToList)
        Assert.DoesNotContain(encontrados, Function(x) x.entidad_id = sinCaracteristica.id)
        cls.lstLibroDiario = encontrados.FindAll(Function(x) x.entidad_id = deudor.id)
        Assert.Equal(10000D, Assert.Single(cls.lstLibroDiario).v_ImportePeso)

        Dim concepto = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = 4001)
        Dim ptoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.id = 4000)
        cls.GenerarNDebitoDevengamiento(hoy, concepto, ptoVta, True)

        Dim nd = Assert.Single(factura.FillListWhere(Of factura)(Nothing, "entidad_id = @p0", deudor.id))
        Assert.Equal("NOTA DE DEBITO", nd.tipo_factura)
        Assert.Equal(300D, Assert.Single(nd.lst_FacturaLinea).precio)
        Dim yaDevengados = cls.getClientesDevengados(hoy).Select(Function(x) x.id).ToList
        Assert.Contains(deudor.id, yaDevengados)
        Assert.DoesNotContain(cls.BuscarDevengamientosPunitorios(hoy.AddDays(-1), 0D, hoy, True, yaDevengados), Function(x) x.entidad_id = deudor.id)
    End Sub

    <Fact>
    Public Sub ElDevengamientoGuardaSusProcesos()
        BaseDatos.AbrirSesion()
        Dim cls As New ClsDevengamientos
        cls.PersistirDevengamiento("FACTURAR PEDIDOS", New List(Of Integer) From {910001, 910002})
        Assert.True(cls.Devengamiento.id > 0)
        Dim procesos = devengamiento_proceso.FillListByDevengamientoIds(New List(Of Integer) From {cls.Devengamiento.id}, ClsVariablesSesion.Instancia.getConn)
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
            grilla.ClearSelection()
            fila.Selected = True
            ContratosTests.Control(Of ToolStripMenuItem)(frm, "btnQuitar").PerformClick()
            Assert.DoesNotContain(grilla.Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, libro_diario).entidad_id = deudor.id)

            GetType(FrmDevengamientoIntPunitorios).GetMethod("pbxInfoDevengamiento_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
            Dim ayuda = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Ayuda")
            ayuda.Close()
        End Using
    End Sub
End Class
