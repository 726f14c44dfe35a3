''' <summary>
''' Buscador para una grilla: busca el texto en las celdas de Grilla a partir de la fila actual y
''' selecciona la siguiente coincidencia (Enter o el botón). Salvo mostrarSiempre, se oculta con Escape.
''' </summary>
Public Class GridFinder
    Inherits UserControl

    Private ReadOnly txtBuscar As New TextBox
    Private ReadOnly btnBuscar As New Button With {.Text = "Buscar"}
    Private _siempre As Boolean

    Public Property Grilla As DataGridView

    Public Sub New()
        Size = New Size(210, 28)
        txtBuscar.SetBounds(2, 3, 130, 22)
        txtBuscar.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        btnBuscar.SetBounds(136, 2, 70, 24)
        btnBuscar.Anchor = AnchorStyles.Right Or AnchorStyles.Top
        Controls.AddRange({txtBuscar, btnBuscar})
        AddHandler btnBuscar.Click, Sub() BuscarSiguiente()
        AddHandler txtBuscar.KeyDown, AddressOf txtBuscar_KeyDown
        AddHandler VisibleChanged, Sub() If Visible Then txtBuscar.Focus()
    End Sub

    ''' <summary>Con True queda siempre visible; Escape ya no lo oculta.</summary>
    Public Sub mostrarSiempre(valor As Boolean)
        _siempre = valor
        If valor Then Visible = True
    End Sub

    Private Sub txtBuscar_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            BuscarSiguiente()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape AndAlso Not _siempre Then
            Visible = False
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>Selecciona la próxima celda visible (después de la actual, dando la vuelta) cuyo texto contiene lo buscado.</summary>
    Public Function BuscarSiguiente() As Boolean
        Dim texto = txtBuscar.Text.Trim
        If Grilla Is Nothing OrElse texto = "" OrElse Grilla.Rows.Count = 0 Then Return False
        Dim columnas = Grilla.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList
        Dim filas = Grilla.Rows.Count
        Dim filaIni = If(Grilla.CurrentCell Is Nothing, 0, Grilla.CurrentCell.RowIndex)
        Dim colIni = If(Grilla.CurrentCell Is Nothing, -1, columnas.IndexOf(Grilla.Columns(Grilla.CurrentCell.ColumnIndex)))
        For paso = 0 To filas * columnas.Count
            Dim pos = filaIni * columnas.Count + colIni + 1 + paso
            Dim f = (pos \ columnas.Count) Mod filas
            Dim c = columnas(pos Mod columnas.Count)
            Dim celda = Grilla.Rows(f).Cells(c.Index)
            If Grilla.Rows(f).Visible AndAlso Convert.ToString(celda.FormattedValue).IndexOf(texto, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                Grilla.ClearSelection()
                Grilla.CurrentCell = celda
                celda.Selected = True
                Return True
            End If
        Next
        Return False
    End Function
End Class

''' <summary>Caja de texto que sólo acepta un número (signo, dígitos y un separador decimal).</summary>
Public Class NumericTextBox
    Inherits TextBox

    Public Property Decimales As Integer = 2

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        e.KeyChar = FuncUtiles.contDecimal(Me, e.KeyChar, Decimales = 0, Decimales)
        If e.KeyChar = Chr(0) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub
End Class
