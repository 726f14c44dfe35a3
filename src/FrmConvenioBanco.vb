''' <summary>
''' Builds one tabbed form from two convenio forms: it creates each child form, moves its tab pages
''' into tcPrincipal, runs the child's Load handler directly, then applies the session style.
''' </summary>
Public Class FrmConvenioBanco
    Dim FrmGenerarArchivo As FrmGenerarArchivoConvenio
    Dim FrmProcesarArchivo As FrmProcesarArchivoConvenio
    Private Sub FrmConvenioBanco_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call AgregarPestanias()
        Call modEstilos.ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)
    End Sub

    Private Sub AgregarPestanias()
        FrmGenerarArchivo = New FrmGenerarArchivoConvenio
        tcPrincipal.TabPages.Add(FrmGenerarArchivo.tpGenerarArchivo)
        ' The child form is never shown, so its Load event would not fire without this call.
        Call FrmGenerarArchivo.FrmGenerarArchivoConvenio_Load(FrmGenerarArchivo, Nothing)

        FrmProcesarArchivo = New FrmProcesarArchivoConvenio
        tcPrincipal.TabPages.Add(FrmProcesarArchivo.tpProcesarArchivo)
        Call FrmProcesarArchivo.FrmProcesarArchivoConvenio_Load(FrmProcesarArchivo, Nothing)
        ' The Load adds the "Procesados" page to its own form, which is never shown: it joins the visible tabs too.
        For Each page In FrmProcesarArchivo.tcProcesarArchivo.TabPages.Cast(Of TabPage).ToList
            tcPrincipal.TabPages.Add(page)
        Next
    End Sub
End Class
