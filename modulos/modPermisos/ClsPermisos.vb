''' <summary>Apertura de formularios para el usuario de la sesión.</summary>
Public Class ClsPermisos
    ''' <summary>Abre el formulario: como diálogo si modal, si no como hijo de la ventana principal.</summary>
    Public Shared Function loadForm(frm As Form, modal As Boolean) As Form
        If modal Then
            frm.ShowDialog()
        Else
            Dim mdi = modEntities.ClsVariablesSesion.Instancia.GetMDI
            If mdi IsNot Nothing AndAlso mdi.IsMdiContainer Then frm.MdiParent = mdi
            frm.Show()
        End If
        Return frm
    End Function
End Class
