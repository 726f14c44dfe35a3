''' <summary>
''' Pide dos datos a la vez: un elemento de una lista y un valor (texto o número según el tipo).
''' Al aceptar deja el valor de la lista en SelectedValue y el texto en TextoIngresado.
''' </summary>
Public Class FrmIngresarDoble
    Inherits Form

    Private ReadOnly cbxLista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtDato As New TextBox
    ''' <summary>
    ''' Any letter other than S or V is validated as a number.
    ''' </summary>
    Private ReadOnly _tipoDato As Char
    Private ReadOnly _maximo As Decimal
    Private ReadOnly _permiteVacio As Boolean

    ''' <summary>
    ''' Both properties are set only on a valid Aceptar and stay Nothing after Cancel.
    ''' </summary>
    Public ReadOnly Property SelectedValue As Object
    Public ReadOnly Property TextoIngresado As String

    Public Sub New(mensaje As String, nombreLista As String, nombreDato As String, lista As IList, valueMember As String, displayMember As String,
                   tipoDato As Char, valorLista As String, valorDato As String, Optional maximo As Decimal = 0, Optional permiteVacio As Boolean = True)
        ' Upper-casing lets callers pass "d" or "s".
        _tipoDato = Char.ToUpper(tipoDato)
        _maximo = maximo
        _permiteVacio = permiteVacio
        Text = "Ingresar"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(420, 175)
        Dim btnAceptar As New Button With {.Text = "Aceptar"}
        Dim btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
        Dim lblMensaje As New Label With {.Text = mensaje, .AutoSize = False}
        lblMensaje.SetBounds(12, 10, 396, 40)
        Dim lblLista As New Label With {.Text = nombreLista, .AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
        lblLista.SetBounds(12, 56, 110, 22)
        cbxLista.SetBounds(128, 56, 280, 22)
        Dim lblDato As New Label With {.Text = nombreDato, .AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
        lblDato.SetBounds(12, 90, 110, 22)
        txtDato.SetBounds(128, 90, 280, 22)
        btnAceptar.SetBounds(240, 138, 80, 26)
        btnCancelar.SetBounds(328, 138, 80, 26)
        Controls.AddRange({lblMensaje, lblLista, cbxLista, lblDato, txtDato, btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        If Not String.IsNullOrEmpty(displayMember) Then cbxLista.DisplayMember = displayMember
        If Not String.IsNullOrEmpty(valueMember) Then cbxLista.ValueMember = valueMember
        cbxLista.DataSource = lista
        If Not String.IsNullOrEmpty(valorLista) Then
            ' Without a ValueMember, the item equal to valorLista is selected; with one, the item
            ' whose value member matches it is selected.
            If String.IsNullOrEmpty(valueMember) Then cbxLista.SelectedItem = valorLista Else cbxLista.SelectedValue = valorLista
        End If
        If _tipoDato <> "S"c AndAlso _tipoDato <> "V"c Then
            txtDato.TextAlign = HorizontalAlignment.Right
            ' Only "D" allows a decimal separator, with up to 4 digits after it; other numeric
            ' types accept integers only.
            AddHandler txtDato.KeyPress, Sub(s, e) e.KeyChar = contDecimal(s, e.KeyChar, _tipoDato <> "D"c, 4)
        End If
        ' A Nothing default becomes an empty box.
        txtDato.Text = If(valorDato, "")
        ActiveControl = txtDato
        AddHandler btnAceptar.Click, AddressOf btnAceptar_Click
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs)
        Dim texto = txtDato.Text.Trim
        Dim msg As String = ""
        ' Later checks overwrite this message, so when both fields are wrong only the number error
        ' is shown.
        If cbxLista.SelectedItem Is Nothing Then msg = "Debe elegir un elemento de la lista."
        If _tipoDato <> "S"c AndAlso _tipoDato <> "V"c Then
            ' An empty numeric field counts as 0, so with permiteVacio False it fails as zero.
            If texto = "" Then texto = "0"
            If Not IsNumeric(texto) Then
                msg = "Debe ingresar un número."
            ElseIf _maximo > 0 AndAlso CDec(texto) > _maximo Then
                msg = $"El valor no puede superar {_maximo}."
            ElseIf Not _permiteVacio AndAlso CDec(texto) = 0 Then
                msg = "Debe ingresar un valor distinto de cero."
            End If
        ElseIf Not _permiteVacio AndAlso texto = "" Then
            msg = "Debe ingresar un valor."
        End If
        If msg <> "" Then
            MessageBox.Show(msg, modRecursos.My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Without a ValueMember the chosen item itself is returned.
        _SelectedValue = If(String.IsNullOrEmpty(cbxLista.ValueMember), cbxLista.SelectedItem, cbxLista.SelectedValue)
        ' The text is trimmed but not converted, and it is "0" when a numeric field was left
        ' empty.
        _TextoIngresado = texto
        DialogResult = DialogResult.OK
    End Sub
End Class
