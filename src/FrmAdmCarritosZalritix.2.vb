' Replaces the base form's invoicing click: after confirmation it invoices the current order
' through ClsZalritix, shows any returned errors and reruns the base search.
Imports modWebServices

Public Class FrmAdmCarritosZalritix

    ' Sobrescribo el evento de facturar para aplicar lógica específica según al cliente
    Protected Overrides Sub btnFacturar_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("¿Está seguro de que desea facturar la Orden?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            Dim _ErroresFc As String = ""

            ' This is True only when the click comes from btnFacturar itself.
            Dim _improt_stat = sender Is btnFacturar
            Dim _import_sin_stock = False

            ClsZalritix.FacturarCarrito(Cls.Order, True, _ErroresFc, _improt_stat, _import_sin_stock)

            If Not String.IsNullOrWhiteSpace(_ErroresFc) Then
                MessageBox.Show("Errores: " & _ErroresFc)
            End If

            ' Reruns the base search so the list shows the order's new state.
            MyBase.btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

End Class
