Imports modEntities
Imports Xunit

''' <summary>La gestión del cliente: se abre desde la lista de tareas con las pestañas de sus comprobantes.</summary>
Public Class GestionClienteTests

    <Fact>
    Public Sub DesdeUnaTareaSeAbreLaGestionDeSuCliente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim nombre = "GESTION " & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim cli As New cliente With {.nombre = nombre, .ApeyNom = nombre, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim t As New tarea With {.entidad_id = cli.entidad_id, .estado = "PENDIENTE", .descripcion = "LLAMAR"}
        t.Insert(conn, Nothing)

        Using tareas As New FrmAdmTareas
            tareas.Show()
            Dim grilla = CType(Ctl(tareas, "dgvTareas"), DataGridView)
            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, tarea).id = t.id).Cells(0)
            Dim msjs = Dialogos.Responder(Sub() CType(Ctl(tareas, "btnGestionCliente"), Button).PerformClick())
            Assert.Empty(msjs)
            Application.DoEvents()
            Using gestion = Application.OpenForms.OfType(Of FrmGestionCliente).Single
                Assert.Contains(nombre, gestion.Text)
                Dim pestanias = CType(Ctl(gestion, "tabGestion"), TabControl).TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToList
                Assert.True(pestanias.Count > 3, String.Join(",", pestanias))
            End Using
        End Using
    End Sub
End Class
