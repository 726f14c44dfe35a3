Imports Xunit
Imports modEntities

''' <summary>La pestaña de presupuestos de vehículos de la gestión del cliente.</summary>
Public Class PresupuestosVehiculosTests

    <Fact>
    Public Sub LaGestionListaSoloLosPresupuestosDeVehiculosDelCliente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "VEHICULO", .ApeyNom = "CLIENTE VEHICULO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' Two budgets are created, with vehiculo_id 7 and 0. The tab must list only the first.
        For Each v In {7, 0}
            Call New presupuesto With {.entidad_id = cli.id, .vehiculo_id = v, .nro_presupuesto = "PV-" & v, .sucursal_id = 1, .usuario_id = 1,
                                       .fechahora = ClsMain.FechaHora}.Insert(conn, Nothing)
        Next
        Using gestion As New FrmGestionCliente(cli, "", False, Nothing)
            gestion.Show()
            Dim pestania = CType(Ctl(gestion, "tabGestion"), TabControl).TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Presupuestos Vehículos")
            ' Single on the rows proves that the budget with vehiculo_id 0 is left out.
            Dim fila = pestania.Controls.OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Single
            Assert.Equal("PV-7", fila.Cells("nro_presupuesto").Value)
            ' The cell is converted with CInt before being compared with 7.
            Assert.Equal(7, CInt(fila.Cells("vehiculo_id").Value))
        End Using
    End Sub
End Class
