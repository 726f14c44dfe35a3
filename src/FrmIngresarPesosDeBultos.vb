' Shows one weight entry row (a label and a numeric text box) for each package inside Contenedor,
' builds them at load and then sizes the form to fit. Keystrokes pass through
' FuncUtiles.contDecimal, and leaving a box rejects non-numeric or zero text and refreshes the
' running total. Accept gathers the weights in control order into a List(Of Decimal) stored in Tag
' and returns OK, while cancel returns Cancel. X and Y carry the placement position between the
' load loop and the Crear helpers.
Imports modFunciones

Public Class FrmIngresarPesosDeBultos

    Private Bultos As Integer
    ''' <summary>
    ''' L and T hold the row being built; CrearTextBox reads L to place and size T, so each label
    ''' must be created first.
    ''' </summary>
    Private WithEvents L As Label
    Private WithEvents T As TextBox
    Private _x As Integer
    Private _y As Integer
    ''' <summary>
    ''' Overwritten at load with the lowest control bottom plus 100.
    ''' </summary>
    Private altoBultos As Integer = 100

    Private lstBultos As List(Of Decimal)

    Public Property X() As Integer
        Get
            Return Me._x
        End Get
        Set(ByVal value As Integer)
            Me._x = value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return Me._y
        End Get
        Set(ByVal value As Integer)
            Me._y = value
        End Set
    End Property

    Sub New(cantidadBultos As Integer)
        InitializeComponent()

        Me.Bultos = cantidadBultos
    End Sub

    Private Sub FrmIngresarPesosDeBultos_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim anchoCol = CInt(Contenedor.Width - 20)
        Dim indexTabT As Integer = 0
        Dim m As Integer = 33
        Dim separacion As Integer = 0

        ' Each row moves Y down 33 pixels; separacion is reset to 0 every pass, so rows sit 33
        ' apart, e.g. the third label's top is at 66 + 23 = 89.
        For i = 1 To Bultos
            indexTabT += 1

            L = New Label
            CrearLabel(L, "bulto" & CStr(i) & "Label", "Kgrs. Bulto N° " & CStr(i) & ":", anchoCol)
            Me.Contenedor.Controls.Add(L)

            T = New TextBox
            CrearTextBox(T, "bulto" & CStr(i) & "TextBox", anchoCol)
            T.TabIndex = indexTabT
            Me.Contenedor.Controls.Add(T)

            Me.X = 0
            Me.Y += m + separacion
            separacion = 0

        Next

        ' With no rows (zero or negative count) the height falls back to 100.
        Dim _margen As Integer = 0
        For Each c As Control In Me.Contenedor.Controls
            If c.Bottom > _margen Then
                _margen = c.Bottom
            End If
        Next
        If _margen = 0 Then
            _margen = 100
        Else
            _margen += 100
        End If

        altoBultos = _margen

        AdecuarTamanioPantalla()

        lblTotalKgs.Text = "Tot. Kgrs.:"

    End Sub

    ''' <summary>
    ''' Form height is the row area plus the group box margin, the accept button with its margin,
    ''' and the height of any StatusStrip found (the last one, if several).
    ''' </summary>
    Private Sub AdecuarTamanioPantalla()
        Dim _altoSatusStrip As Integer = 0
        For Each c In Controls
            If c.GetType Is GetType(StatusStrip) Then
                _altoSatusStrip = DirectCast(c, StatusStrip).Height
            End If
        Next
        Me.Height = altoBultos + gbxEspecificos.Margin.Bottom + btnAceptar.Height + btnAceptar.Margin.Bottom + _altoSatusStrip
    End Sub

    Private Sub CrearLabel(ByRef L As Label, nombreLbl As String, textoLbl As String, anchoCol As Integer)
        With L
            .Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            .Location = New System.Drawing.Point(Me.X + .Margin.Left, Me.Y + 23)
            .Name = nombreLbl
            .AutoSize = False
            .AutoEllipsis = True
            .TextAlign = ContentAlignment.TopRight
            ' The label takes two fifths of the column, e.g. a 270 pixel container gives anchoCol
            ' 250 and a 100 pixel label.
            .Size = New System.Drawing.Size(CInt((anchoCol / 5) * 2), 30)
            .Text = textoLbl
        End With
    End Sub

    Private Sub CrearTextBox(ByRef T As TextBox, nombreTxt As String, anchoCol As Integer)
        With T
            .Location = New System.Drawing.Point(Me.X + L.Width + L.Margin.Right, Me.Y + 20)

            .Name = nombreTxt
            Dim _anchoTXT As Integer = anchoCol - L.Width - L.Margin.Left
            ' A box whose bottom falls below the container loses 16 pixels, and every box is
            ' capped at 80, so with anchoCol 250, label 100 and left margin 3 the width goes 147,
            ' then 80.
            If L.Parent.Height < .Bottom Then _anchoTXT -= 16
            If _anchoTXT > 80 Then _anchoTXT = 80
            .Size = New System.Drawing.Size(_anchoTXT, 21)

            AddHandler .KeyPress, AddressOf ControlarNumero
            AddHandler .Validating, AddressOf Validar
        End With
    End Sub

    Private Sub ControlarNumero(sender As Object, e As KeyPressEventArgs)
        ' The returned character replaces the typed one, so contDecimal decides which keys reach
        ' the box.
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, False, 2)
    End Sub

    Private Function Validar(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) As Boolean
        Dim DialogResult As Boolean = True
        Dim Mensaje As String
        Mensaje = "¡Atencion esta dato es obligatorio de cargar!"

        If Not IsNumeric(CType(sender, TextBox).Text) Then
            Mensaje = Mensaje & vbCrLf & "Aqui debe ingresar solo numeros"
            DialogResult = False
        ElseIf CDec(CType(sender, TextBox).Text) = 0 Then
            Mensaje = Mensaje & vbCrLf & "Ingrese un numero mayor a 0"
            DialogResult = False
        End If

        ' An empty box shows no message and is not cancelled, so focus can leave it;
        ' btnAceptar_Click rejects it later.
        If Not DialogResult AndAlso CType(sender, TextBox).Text.Length <> 0 Then
            MessageBox.Show(Mensaje, "Peso invalido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
        End If

        ' The total is recomputed even when validation cancels.
        Sumar()

        Return DialogResult

    End Function

    Private Sub Sumar()
        Dim Suma As Decimal = 0
        For Each c In Me.Contenedor.Controls
            If c.GetType Is GetType(TextBox) Then
                ' Blank or non-numeric boxes count as zero in the total.
                If IsNumeric(DirectCast(c, TextBox).Text) Then
                    Suma += CDec(DirectCast(c, TextBox).Text)
                End If
            End If
        Next
        lblTotalKgs.Text = "Tot. Kgrs.: " & CStr(Suma)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

        lstBultos = New List(Of Decimal)

        For Each c In Me.Contenedor.Controls

            If c.GetType Is GetType(TextBox) Then
                ' One empty, non-numeric or zero box stops the accept and keeps the dialog open.
                If IsNumeric(DirectCast(c, TextBox).Text) AndAlso CDec(DirectCast(c, TextBox).Text) <> 0 Then

                    Dim bulto As Decimal = Nothing
                    ' The implicit conversion from Text is guarded by the IsNumeric check above.
                    bulto = DirectCast(c, TextBox).Text

                    lstBultos.Add(bulto)
                Else

                    MessageBox.Show("Debe indicar el peso en todos los bultos.", "No indico peso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub

                End If
            End If

        Next

        ' Tag carries the weights to the caller and is set only once every box has passed.
        Me.Tag = lstBultos
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
