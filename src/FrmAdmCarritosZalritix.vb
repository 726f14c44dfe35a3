' Overrides the invoicing button of the web-services cart administration form: after confirmation
' it invoices the current order through ClsZalritix, shows any returned error text, then reruns
' the base search.
Imports System.Windows.Forms
Imports modEntidad
Imports modEntities
Imports Newtonsoft.Json
Imports modFunciones.FuncUtiles

Partial Public Class FrmAdmCarritosZalritix
    Inherits modWebServices.FrmAdmCarritosZalritix
    Protected Overrides Sub btnFacturar_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("¿Está seguro de que desea facturar la Orden?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Dim mensajeError = ""
            ' True only when the click comes from btnFacturar itself; any other sender passes
            ' False.
            Dim afip As Boolean = sender Is btnFacturar
            Dim mostrarError As Boolean = False
            ClsZalritix.FacturarCarrito(Cls.Order, True, mensajeError, afip, mostrarError)
            If Not String.IsNullOrWhiteSpace(mensajeError) Then MessageBox.Show("Errores: " & mensajeError)
            ' Reloads the listing whether or not invoicing reported errors.
            MyBase.btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub
End Class
