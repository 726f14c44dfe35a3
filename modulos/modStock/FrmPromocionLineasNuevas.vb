Imports modEntities

''' <summary>
''' Alta o modificación de una línea de promoción: descripción, tipo, valor, a qué comprobantes se aplica, tope y si es
''' automática. Al aceptar devuelve en Tag la línea (una copia de la dada, marcada modificada, o una nueva).
''' </summary>
Public Class FrmPromocionLineasNuevas
    Inherits Form

    ''' <summary>
    ''' The line the form starts from. It is only read, because Aceptar edits a clone of it.
    ''' </summary>
    Private ReadOnly _linea As promocion_linea
    Private ReadOnly txtDescripcion As New TextBox With {.Left = 110, .Top = 12, .Width = 250}
    Private ReadOnly cbxTipo As New ComboBox With {.Left = 110, .Top = 42, .Width = 150}
    ''' <summary>
    ''' Two decimals, from 0 to 999999999. A value of 0 is rejected on Aceptar.
    ''' </summary>
    Private ReadOnly nudValor As New NumericUpDown With {.Left = 110, .Top = 72, .Width = 100, .DecimalPlaces = 2, .Maximum = 999999999}
    Private ReadOnly txtAplicable As New TextBox With {.Left = 110, .Top = 102, .Width = 250}
    Private ReadOnly txtTope As New TextBox With {.Left = 110, .Top = 132, .Width = 100}
    Private ReadOnly chkAutomatica As New CheckBox With {.Left = 110, .Top = 160, .Text = "Automática", .AutoSize = True}
    Private ReadOnly ep As New ErrorProvider
    Private WithEvents btnAceptar As New Button With {.Left = 200, .Top = 195, .Text = "Aceptar"}
    Private ReadOnly btnCancelar As New Button With {.Left = 285, .Top = 195, .Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ' A new line starts as a default promocion_linea of type PORCENTAJE. It goes through the
        ' edit constructor, whose title is replaced afterwards.
        Me.New(New promocion_linea With {.tipo = ClsPromocion.TIPO.PORCENTAJE.ToString})
        Text = "Nueva línea"
    End Sub

    Public Sub New(linea As promocion_linea)
        _linea = linea
        Text = "Modificar línea"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 230)
        Dim y = 15
        For Each t In {"Descripción", "Tipo", "Valor", "Aplicable a", "Tope"}
            Controls.Add(New Label With {.Left = 10, .Top = y, .Text = t, .AutoSize = True})
            y += 30
        Next
        Controls.AddRange({txtDescripcion, cbxTipo, nudValor, txtAplicable, txtTope, chkAutomatica, btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' The list holds the names of ClsPromocion.TIPO. The combo keeps its default style, which
        ' allows typing, so cbxTipo.Text can still be any text.
        cbxTipo.Items.AddRange([Enum].GetNames(GetType(ClsPromocion.TIPO)))
        txtDescripcion.Text = linea.descripcion
        ' Setting Text after the names are loaded selects the matching entry when the line's tipo
        ' is one of those names.
        cbxTipo.Text = linea.tipo
        nudValor.Value = linea.descuento
        txtAplicable.Text = linea.aplicable
        txtTope.Text = linea.tope
        chkAutomatica.Checked = linea.vAutomaticaAdic
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ep.SetError(txtDescripcion, If(txtDescripcion.Text.Trim = "", "Ingrese la descripción", Nothing))
        ep.SetError(cbxTipo, If(cbxTipo.Text.Trim = "", "Ingrese el tipo", Nothing))
        ep.SetError(nudValor, If(nudValor.Value = 0, "Ingrese el valor", Nothing))
        ' Description, type and a non-zero value are required. Each failing field keeps its error
        ' mark and the form stays open.
        If txtDescripcion.Text.Trim = "" OrElse cbxTipo.Text.Trim = "" OrElse nudValor.Value = 0 Then Return
        ' Changes go to a clone, so the line passed in is untouched if the user cancels. The
        ' caller reads the result from Tag.
        Dim pl As promocion_linea = _linea.Clone
        pl.descripcion = txtDescripcion.Text.Trim
        pl.tipo = cbxTipo.Text.Trim
        pl.descuento = nudValor.Value
        pl.aplicable = txtAplicable.Text.Trim
        pl.tope = txtTope.Text.Trim
        pl.vAutomaticaAdic = chkAutomatica.Checked
        ' Only a line that already has an id is marked for update. A new line (id 0) keeps its
        ' default EstadoFila.
        If pl.id > 0 Then pl.EstadoFila = "U"
        Tag = pl
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
