''' <summary>
''' Pide un dato: un texto ("S", o "V" en varias líneas), un número ("D" decimal, "I" entero,
''' "N" número largo), una fecha ("F") o un elemento de una lista. Al aceptar deja el dato en Tag
''' (String, Decimal, Integer, Long, Date o el elemento elegido de la lista).
''' </summary>
Public Class FrmIngresar
    Inherits Form

    ''' <summary>Qué muestra el formulario armado desde un objeto de parámetros (parQueMostrar).</summary>
    Public Enum QueMostrar
        nombre = 1
        lista = 2
    End Enum

    Private ReadOnly lblMensaje As New Label With {.AutoSize = False}
    Private ReadOnly lblNombre As New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly txtDato As New TextBox
    Private ReadOnly dtpDato As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
    Private ReadOnly cbxDato As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly btnAceptar As New Button With {.Text = "Aceptar"}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Private _tipoDato As Char = "S"c
    Private _maximo As Decimal
    Private _permiteVacio As Boolean = True
    Private _esLista As Boolean
    Private _parametros As Object

    ''' <summary>Pide un texto, número o fecha. Con <paramref name="maximo"/> mayor que cero, un número no puede superarlo; sin <paramref name="permiteVacio"/>, no se acepta vacío ni cero.</summary>
    Public Sub New(mensaje As String, nombreDato As String, datoDefecto As String, Optional tipoDato As Char = "S"c, Optional maximo As Decimal = 0,
                   Optional permiteCancelar As Boolean = True, Optional permiteVacio As Boolean = True)
        Armar(mensaje, nombreDato)
        ConfigurarDato(tipoDato, datoDefecto)
        _maximo = maximo
        _permiteVacio = permiteVacio
        btnCancelar.Visible = permiteCancelar
        ControlBox = permiteCancelar
    End Sub

    ''' <summary>Pide elegir un elemento de la lista; <paramref name="datoDefecto"/> es el valor (ValueMember) que aparece elegido.</summary>
    Public Sub New(mensaje As String, nombreDato As String, lista As IList, valueMember As String, displayMember As String,
                   Optional datoDefecto As String = "", Optional titulo As String = "")
        Armar(mensaje, nombreDato)
        ConfigurarLista(lista, valueMember, displayMember, datoDefecto)
        If Not String.IsNullOrEmpty(titulo) Then Text = titulo
    End Sub

    ''' <summary>
    ''' Se arma desde un objeto de parámetros (parMensaje, parQueMostrar, parNombreTxt, parTipoDato,
    ''' parDatoDefectoTxt, parNombreCbx, parLst, parValueM, parDisplayM, parIdDefecto). Al aceptar
    ''' completa salDatoTxt o salDatoCbx (el valor elegido) y deja el mismo objeto en Tag.
    ''' </summary>
    Public Sub New(parametros As Object)
        _parametros = parametros
        If CInt(parametros.parQueMostrar) = QueMostrar.lista Then
            Armar(parametros.parMensaje, parametros.parNombreCbx)
            ConfigurarLista(If(parametros.parLst, New List(Of Object)), parametros.parValueM, parametros.parDisplayM, CStr(parametros.parIdDefecto))
        Else
            Armar(parametros.parMensaje, parametros.parNombreTxt)
            Dim tipo As Char = parametros.parTipoDato
            ConfigurarDato(If(tipo = Chr(0), "S"c, tipo), parametros.parDatoDefectoTxt)
        End If
    End Sub

    Private Sub Armar(mensaje As String, nombreDato As String)
        Text = "Ingresar"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(420, 150)
        lblMensaje.Text = mensaje
        lblMensaje.SetBounds(12, 10, 396, 45)
        lblNombre.Text = nombreDato
        lblNombre.SetBounds(12, 62, 110, 22)
        btnAceptar.SetBounds(240, 115, 80, 26)
        btnCancelar.SetBounds(328, 115, 80, 26)
        Controls.AddRange({lblMensaje, lblNombre, btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        AddHandler btnAceptar.Click, AddressOf btnAceptar_Click
    End Sub

    Private Sub ConfigurarDato(tipoDato As Char, datoDefecto As String)
        _tipoDato = Char.ToUpper(tipoDato)
        Select Case _tipoDato
            Case "F"c
                dtpDato.SetBounds(128, 62, 140, 22)
                ' Sin fecha (Date.MinValue, antes de la primera que admite el control) propone hoy.
                dtpDato.Value = If(IsDate(datoDefecto) AndAlso CDate(datoDefecto) >= dtpDato.MinDate, CDate(datoDefecto), Date.Today)
                Controls.Add(dtpDato)
                ActiveControl = dtpDato
            Case Else
                txtDato.SetBounds(128, 62, 280, 22)
                If _tipoDato = "V"c Then
                    txtDato.Multiline = True
                    txtDato.ScrollBars = ScrollBars.Vertical
                    txtDato.Height = 44
                End If
                If _tipoDato = "D"c OrElse _tipoDato = "I"c OrElse _tipoDato = "N"c Then
                    txtDato.TextAlign = HorizontalAlignment.Right
                    AddHandler txtDato.KeyPress, Sub(s, e) e.KeyChar = contDecimal(s, e.KeyChar, _tipoDato <> "D"c, 4)
                End If
                txtDato.Text = If(datoDefecto, "")
                txtDato.SelectAll()
                Controls.Add(txtDato)
                ActiveControl = txtDato
        End Select
    End Sub

    Private Sub ConfigurarLista(lista As IList, valueMember As String, displayMember As String, datoDefecto As String)
        _esLista = True
        cbxDato.SetBounds(128, 62, 280, 22)
        If Not String.IsNullOrEmpty(displayMember) Then cbxDato.DisplayMember = displayMember
        If Not String.IsNullOrEmpty(valueMember) Then cbxDato.ValueMember = valueMember
        ' With the form's binding context the items exist at once, so the default below can be chosen.
        cbxDato.BindingContext = BindingContext
        cbxDato.DataSource = lista
        Controls.Add(cbxDato)
        ActiveControl = cbxDato
        If Not String.IsNullOrEmpty(datoDefecto) Then
            For i = 0 To cbxDato.Items.Count - 1
                Dim item = cbxDato.Items(i)
                Dim valor = If(String.IsNullOrEmpty(valueMember), item, ComponentModel.TypeDescriptor.GetProperties(item)(valueMember)?.GetValue(item))
                If CStr(valor) = datoDefecto Then cbxDato.SelectedIndex = i : Exit For
            Next
        End If
        If cbxDato.Items.Count > 0 Then FuncUtiles.cbxAjustaAncho(cbxDato)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs)
        Dim dato As Object = Nothing
        Dim msg As String = ""
        If _esLista Then
            If cbxDato.SelectedItem Is Nothing Then msg = "Debe elegir un elemento de la lista."
            dato = cbxDato.SelectedItem
        ElseIf _tipoDato = "F"c Then
            dato = dtpDato.Value.Date
        ElseIf _tipoDato = "D"c OrElse _tipoDato = "I"c OrElse _tipoDato = "N"c Then
            Dim texto = txtDato.Text.Trim
            If texto = "" Then texto = "0"
            If Not IsNumeric(texto) Then
                msg = "Debe ingresar un número."
            Else
                Dim numero As Decimal = CDec(texto)
                If _tipoDato = "I"c Then dato = CInt(numero) Else If _tipoDato = "N"c Then dato = CLng(numero) Else dato = numero
                If _maximo > 0 AndAlso numero > _maximo Then msg = $"El valor no puede superar {_maximo}."
                If Not _permiteVacio AndAlso numero = 0 Then msg = "Debe ingresar un valor distinto de cero."
            End If
        Else
            dato = txtDato.Text.Trim
            If Not _permiteVacio AndAlso CStr(dato) = "" Then msg = "Debe ingresar un valor."
        End If
        If msg <> "" Then
            MessageBox.Show(msg, modRecursos.My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If _parametros IsNot Nothing Then
            If _esLista Then _parametros.salDatoCbx = CStr(cbxDato.SelectedValue) Else _parametros.salDatoTxt = CStr(dato)
            Tag = _parametros
        Else
            Tag = dato
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
