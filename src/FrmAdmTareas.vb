' Replaces the inherited client-button handler: it builds a cliente from the selected task's
' entity and opens its management form under the same MDI parent.
Imports modEntities

Public Class FrmAdmTareas
    Inherits modComunicacion.FrmAdmTareas
    Private Cls As New modComunicacion.ClsTarea
    Protected Overloads Overrides Sub btnGestionCliente_Click(sender As Object, e As EventArgs) Handles btnGestionCliente.Click
        ' Nothing happens when the grid has no current row.
        If dgvTareas.CurrentRow IsNot Nothing Then
            Cls.Tarea = dgvTareas.CurrentRow.DataBoundItem

            Dim c As New cliente
            c.FillByEntidad(Cls.Tarea.entidad_id, ClsVariablesSesion.Instancia.getConn)
            ' Sets the entity id and object from the task after loading.
            c.entidad_id = Cls.Tarea.entidad_id
            c.Entidad = Cls.Tarea.Entidad
            Dim f As New FrmGestionCliente(c, "", True, Nothing) With {.MdiParent = Me.MdiParent}
            f.Show()
        End If
    End Sub
End Class
