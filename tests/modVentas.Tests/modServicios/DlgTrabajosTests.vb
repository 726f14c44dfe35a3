Imports Xunit
Imports modEntities

''' <summary>El buscador de trabajos como lo abre el presupuesto: el trabajo elegido es una línea con su precio.</summary>
Public Class DlgTrabajosTests

    <Fact>
    Public Sub ElTrabajoElegidoSeAgregaAlPresupuestoYCancelarNoAgregaNada()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "TRABAJO", .ApeyNom = "CLIENTE TRABAJO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The GUID fragment makes the description unique, so searching by part of it finds only
        ' this job.
        Dim trabajo As New trabajo_precio With {.descripcion = "ALINEADO " & Guid.NewGuid.ToString("N").Substring(0, 10).ToUpper, .precio = 700D, .moneda_id = 1}
        trabajo.Insert(conn, Nothing)
        ' Los trabajos se presupuestan donde la instalación no los oculta.
        FacturaExistenciaGuardarTests.CambiarParametro("OCULTAR_PRESUPUESTO_TRABAJO", "0")
        Using frm As New FrmPresupuesto(cli)
            frm.Show()
            ' Dropping the first three characters makes the search match on a fragment, not the
            ' whole description.
            Control(Of TextBox)(frm, "txtTrabajo").Text = trabajo.descripcion.Substring(3)
            ' The line list is captured once. The assertions below read the same instance the form
            ' adds lines to.
            Dim lineas = Campo(Of ClsPresupuesto)(frm, "Cls").Presupuesto.lstPresupuestoLinea
            ' Cancelling the search must add nothing. In the second search ElegirEnBuscador picks
            ' the job by id and answers the quantity prompt with 2, giving quantity 2 at the job's
            ' price of 700.
            ConDialogos(Sub() Clic(frm, "btnBuscarTrabajos_Click"), Sub(d) d.DialogResult = DialogResult.Cancel)
            Assert.Empty(lineas)
            ConDialogos(Sub() Clic(frm, "btnBuscarTrabajos_Click"), Sub(d) DlgProductoTests.ElegirEnBuscador(d, trabajo.id))
            Dim linea = Assert.Single(lineas)
            Assert.Equal(trabajo.id, linea.trabajo_precio_id)
            Assert.Equal(2D, linea.cantidad)
            Assert.Equal(700D, linea.precio)
        End Using
        ' Reached only if every assertion above passed.
        FacturaExistenciaGuardarTests.CambiarParametro("OCULTAR_PRESUPUESTO_TRABAJO", "1")
    End Sub
End Class
