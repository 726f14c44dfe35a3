''' <summary>Piezas comunes de las pantallas del módulo: un campo con su rótulo y los botones Aceptar y Cancelar.</summary>
Friend Module Pantalla
    Friend Function Campo(texto As String, c As Control) As FlowLayoutPanel
        ' WrapContents False keeps label and control on one row. The fixed 130-pixel label width
        ' lines up the controls of stacked fields.
        Dim p As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        p.Controls.Add(New Label With {.Text = texto, .Width = 130, .TextAlign = ContentAlignment.MiddleLeft})
        p.Controls.Add(c)
        Return p
    End Function

    ''' <summary>Arma el formulario como diálogo con los controles dados uno debajo del otro.</summary>
    Friend Sub ArmarDialogo(frm As Form, titulo As String, aceptar As Button, cancelar As Button, ParamArray controles() As Control)
        frm.Text = titulo
        frm.StartPosition = FormStartPosition.CenterParent
        frm.AutoSize = True
        frm.AutoSizeMode = AutoSizeMode.GrowAndShrink
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.MaximizeBox = False
        frm.MinimizeBox = False
        Dim botones As New FlowLayoutPanel With {.AutoSize = True}
        aceptar.Text = "Aceptar"
        cancelar.Text = "Cancelar"
        ' Cancel closes the form by itself. Aceptar gets no DialogResult, so each form's Aceptar
        ' handler must set one to close.
        cancelar.DialogResult = DialogResult.Cancel
        botones.Controls.AddRange({aceptar, cancelar})
        ' The single control added to the form, holding the given controls in order with the
        ' buttons last. FrmCliente reaches it as Controls(0).
        Dim todo As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Padding = New Padding(8)}
        todo.Controls.AddRange(controles)
        todo.Controls.Add(botones)
        frm.Controls.Add(todo)
        ' Enter triggers Aceptar and Esc triggers Cancelar. DlgEntidad clears AcceptButton
        ' afterwards.
        frm.AcceptButton = aceptar
        frm.CancelButton = cancelar
    End Sub

    Friend Function Grilla(ancho As Integer, alto As Integer, ParamArray columnas() As String) As DataGridView
        ' AutoGenerateColumns False means only the listed columns appear. ReadOnly with single
        ' full-row selection makes CurrentRow the chosen item.
        Dim dgv As New DataGridView With {.Width = ancho, .Height = alto, .AutoGenerateColumns = False, .ReadOnly = True,
                                          .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                          .AllowUserToAddRows = False, .RowHeadersVisible = False}
        ' Arguments come in pairs of property name then header; ("cuit", "CUIT") gives one column
        ' bound to cuit. An odd count makes columnas(i + 1) go past the end.
        For i = 0 To columnas.Length - 1 Step 2
            dgv.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = columnas(i), .HeaderText = columnas(i + 1),
                                                               .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        Next
        Return dgv
    End Function
End Module
