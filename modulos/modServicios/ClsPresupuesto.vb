Imports modEntities

''' <summary>Presupuestos de servicios: opciones de impresión.</summary>
Public Class ClsPresupuesto
    Inherits ClsMain

    ''' <summary>
    ''' Pregunta cómo mostrar el IVA en el presupuesto impreso ("IVA INCLUIDO" o "MAS IVA"); con un presupuesto también pide
    ''' el texto de otra información. Devuelve "" si se cancela.
    ''' </summary>
    Public Shared Function IngresarTipoReporte(presupuesto As presupuesto, ByRef otraInfo As String) As String
        Using frm As New Form With {.Text = "Tipo de presupuesto", .ClientSize = New Size(300, 90), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                    .StartPosition = FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False}
            Dim cbx As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(10, 10), .Width = 280}
            cbx.Items.AddRange({"IVA INCLUIDO", "MAS IVA"})
            cbx.SelectedIndex = 0
            Dim ok As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK, .Location = New Point(130, 50)}
            Dim cancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(210, 50)}
            frm.Controls.AddRange({cbx, ok, cancelar})
            frm.AcceptButton = ok
            frm.CancelButton = cancelar
            If frm.ShowDialog <> DialogResult.OK Then Return ""
            If presupuesto IsNot Nothing Then otraInfo = InputBox("Otra información para el presupuesto:", "Presupuesto", otraInfo)
            Return CStr(cbx.SelectedItem)
        End Using
    End Function
End Class
