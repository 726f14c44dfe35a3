' Opens a client-management window, sharing this form's MDI parent, for the client behind the task
' row selected in the grid.
Imports modComunicacion
Imports modEntities
Public Class FrmAdmTareas
    Inherits modComunicacion.FrmAdmTareas


    Private Cls As New ClsTarea

    Protected Overrides Sub btnGestionCliente_Click(sender As Object, e As EventArgs) Handles btnGestionCliente.Click
        ' With no row selected, the click does nothing.
        If dgvTareas.CurrentRow IsNot Nothing Then
            Cls.Tarea = dgvTareas.CurrentRow.DataBoundItem
            Dim oCliente As New cliente

            ' Loads the client by the task's entity id, then copies that id and entity from the
            ' task.
            oCliente.FillByEntidad(Cls.Tarea.entidad_id, modEntities.ClsVariablesSesion.Instancia.getConn)
            oCliente.entidad_id = Cls.Tarea.entidad_id
            oCliente.Entidad = Cls.Tarea.Entidad

            Dim Frm As New FrmGestionCliente(oCliente, "", True, Nothing)
            Frm.MdiParent = Me.MdiParent
            Frm.Show()
        End If
    End Sub

End Class
