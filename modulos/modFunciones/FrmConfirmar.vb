''' <summary>
''' Mensaje con los botones de MessageBoxButtons; ShowDialog devuelve el DialogResult del botón
''' pulsado. Con noVolverAPreguntar muestra la casilla "No volver a preguntar", cuyo valor queda en
''' Tag (Boolean). Con cierreAutomatico se cierra solo a los cinco segundos con el botón por defecto.
''' </summary>
Public Class FrmConfirmar
    Inherits Form

    ''' <summary>
    ''' The buttons are kept in on-screen order, left to right. Their indices drive the default
    ''' button and SetTextoBoton1/2/3.
    ''' </summary>
    Private ReadOnly _botones As New List(Of Button)
    Private ReadOnly chkNoPreguntar As New CheckBox With {.Text = "No volver a preguntar", .AutoSize = True}

    Public Sub New(mensaje As String, detalle As String, botones As MessageBoxButtons, botonDefecto As MessageBoxDefaultButton,
                   Optional cierreAutomatico As Boolean = False, Optional noVolverAPreguntar As Boolean = False)
        Text = modRecursos.My.Resources.ATENCION
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(460, 200)
        Dim lblMensaje As New Label With {.Text = mensaje, .AutoSize = False, .Font = New Font(Font, FontStyle.Bold)}
        lblMensaje.SetBounds(12, 10, 436, 40)
        ' Line breaks are normalized: CRLF first becomes LF, then every LF becomes CRLF, so both
        ' forms end as CRLF for the multiline TextBox. A detalle of Nothing shows empty.
        Dim txtDetalle As New TextBox With {.Text = If(detalle, "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), .Multiline = True, .ReadOnly = True,
            .BorderStyle = BorderStyle.None, .BackColor = BackColor, .ScrollBars = ScrollBars.Vertical, .TabStop = False}
        txtDetalle.SetBounds(12, 54, 436, 96)
        Controls.AddRange({lblMensaje, txtDetalle})

        Dim resultados As DialogResult()
        Select Case botones
            Case MessageBoxButtons.OKCancel : resultados = {DialogResult.OK, DialogResult.Cancel}
            Case MessageBoxButtons.YesNo : resultados = {DialogResult.Yes, DialogResult.No}
            Case MessageBoxButtons.YesNoCancel : resultados = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case MessageBoxButtons.RetryCancel : resultados = {DialogResult.Retry, DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : resultados = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
            ' MessageBoxButtons.OK, and any value not listed, gives a single Aceptar button.
            Case Else : resultados = {DialogResult.OK}
        End Select
        ' The buttons are right-aligned: each is 80 wide with an 8 gap and a 12 margin. For
        ' example, three buttons start at 460 − 12 − 264 = 184.
        Dim x As Integer = ClientSize.Width - 12 - resultados.Length * 88
        For Each r In resultados
            Dim btn As New Button With {.Text = TextoBoton(r), .DialogResult = r}
            ' Under ShowDialog, the button's DialogResult already closes the form. When the form
            ' is shown modeless, the click closes it explicitly.
            AddHandler btn.Click, Sub() If Not Modal Then Close()
            btn.SetBounds(x, 162, 80, 26)
            x += 88
            _botones.Add(btn)
            Controls.Add(btn)
        Next
        ' Button2 and Button3 map to indices 1 and 2, and any other value maps to 0. Math.Min
        ' keeps the index in range, so Button3 with two buttons picks the second.
        Dim defecto As Integer = If(botonDefecto = MessageBoxDefaultButton.Button3, 2, If(botonDefecto = MessageBoxDefaultButton.Button2, 1, 0))
        AcceptButton = _botones(Math.Min(defecto, _botones.Count - 1))
        ActiveControl = AcceptButton
        ' Find returns the first Cancel or No button. With YesNoCancel, No comes before Cancel, so
        ' Escape answers No.
        Dim cancelar = _botones.Find(Function(b) b.DialogResult = DialogResult.Cancel OrElse b.DialogResult = DialogResult.No)
        If cancelar IsNot Nothing Then CancelButton = cancelar
        ' The close box is shown only when Escape has a button to answer or there is a single
        ' button. It is therefore hidden for AbortRetryIgnore.
        ControlBox = cancelar IsNot Nothing OrElse _botones.Count = 1

        ' Tag always holds a Boolean, which stays False when the checkbox is not shown.
        Tag = False
        If noVolverAPreguntar Then
            chkNoPreguntar.Location = New Point(12, 166)
            Controls.Add(chkNoPreguntar)
            ' Tag follows the checkbox both ways, so unchecking it sets Tag back to False.
            AddHandler chkNoPreguntar.CheckedChanged, Sub() Tag = chkNoPreguntar.Checked
        End If
        If cierreAutomatico Then
            ' Tick fires on the form's thread. The timer exists only when cierreAutomatico is set.
            Dim tmr As New Timer With {.Interval = 5000}
            AddHandler tmr.Tick, Sub()
                                     tmr.Stop()
                                     ' The timer stops first so it fires once. It then clicks the
                                     ' default button, which returns that button's DialogResult as
                                     ' if the user had pressed it.
                                     DirectCast(AcceptButton, Button).PerformClick()
                                 End Sub
            ' The timer starts on Shown, so the five seconds count from when the dialog appears.
            AddHandler Shown, Sub() tmr.Start()
            ' The timer is disposed when the form closes, whether or not it fired.
            AddHandler FormClosed, Sub() tmr.Dispose()
        End If
    End Sub

    Private Shared Function TextoBoton(r As DialogResult) As String
        Select Case r
            Case DialogResult.Yes : Return "Sí"
            Case DialogResult.No : Return "No"
            Case DialogResult.Cancel : Return "Cancelar"
            Case DialogResult.Retry : Return "Reintentar"
            ' DialogResult.Abort is labeled "Anular".
            Case DialogResult.Abort : Return "Anular"
            Case DialogResult.Ignore : Return "Omitir"
            Case Else : Return "Aceptar"
        End Select
    End Function

    Public Sub SetTextoBoton1(texto As String)
        SetTextoBoton(0, texto)
    End Sub

    Public Sub SetTextoBoton2(texto As String)
        SetTextoBoton(1, texto)
    End Sub

    Public Sub SetTextoBoton3(texto As String)
        SetTextoBoton(2, texto)
    End Sub

    Private Sub SetTextoBoton(i As Integer, texto As String)
        ' An index beyond the existing buttons is ignored, so SetTextoBoton3 on a YesNo dialog
        ' changes nothing.
        If i < _botones.Count Then _botones(i).Text = texto
    End Sub
End Class

''' <summary>Aviso con título, explicación y pregunta; responde como FrmConfirmar.</summary>
Public Class FrmInfo
    Inherits FrmConfirmar

    Public Sub New(titulo As String, mensaje As String, pregunta As String, botones As MessageBoxButtons, botonDefecto As MessageBoxDefaultButton,
                   Optional cierreAutomatico As Boolean = False)
        ' The question becomes the bold message and mensaje becomes the detail. noVolverAPreguntar
        ' is not passed, so this form never shows the checkbox.
        MyBase.New(pregunta, mensaje, botones, botonDefecto, cierreAutomatico)
        ' This runs after the base constructor and replaces the ATENCION title it set.
        Text = titulo
    End Sub
End Class

''' <summary>Pide el motivo de la nota de crédito de una línea; el texto queda en Tag.</summary>
Public Class FrmMotivoNC
    Inherits FrmIngresar

    Public Sub New(descripcionLinea As String)
        MyBase.New($"Indique el motivo de la devolución de: {descripcionLinea}", "Motivo", "", "V"c, 0, True, True)
        Text = "Motivo de la Nota de Crédito"
    End Sub
End Class
