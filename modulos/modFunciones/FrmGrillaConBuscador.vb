Imports System.ComponentModel

''' <summary>
''' Muestra una lista en una grilla con un buscador y deja elegir una fila (o varias). Al aceptar,
''' Tag tiene el objeto de la fila elegida: su propiedad Objeto si la tiene, si no su primera
''' propiedad que no es un dato simple (la entidad que la fila lleva), si no la fila misma. Con
''' selección múltiple, Tag es una List(Of Object) con esos objetos.
''' </summary>
Public Class FrmGrillaConBuscador
    Inherits Form

    ''' <summary>
    ''' The grid is read-only with whole-row selection, so a click always selects complete rows,
    ''' which is what Aceptar reads from SelectedRows.
    ''' </summary>
    Private ReadOnly dgvDatos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Private ReadOnly txtBuscar As New TextBox With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Filtrar always filters this full copy rather than what the grid currently shows, so deleting
    ''' search text brings every row back.
    ''' </summary>
    Private ReadOnly _lista As List(Of Object)
    Private ReadOnly _permiteSinSeleccion As Boolean

    Public Sub New(lista As IList, titulo As String, Optional permiteSinSeleccion As Boolean = False, Optional multiSeleccion As Boolean = False)
        ' ToList makes a new list, so items added to or removed from the caller's list afterwards
        ' do not appear in the grid.
        _lista = lista.Cast(Of Object).ToList
        _permiteSinSeleccion = permiteSinSeleccion
        Text = titulo
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        ClientSize = New Size(720, 420)
        dgvDatos.MultiSelect = multiSeleccion
        Dim pnlBuscar As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 30, .ColumnCount = 2}
        pnlBuscar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60))
        pnlBuscar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        pnlBuscar.Controls.Add(New Label With {.Text = "Buscar:", .TextAlign = ContentAlignment.MiddleRight, .Dock = DockStyle.Fill}, 0, 0)
        pnlBuscar.Controls.Add(txtBuscar, 1, 0)
        Dim pnlBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 38, .FlowDirection = FlowDirection.RightToLeft}
        Dim btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Width = 80}
        Dim btnAceptar As New Button With {.Text = "Aceptar", .Width = 80}
        pnlBotones.Controls.AddRange({btnCancelar, btnAceptar})
        ' SendToBack moves both panels to the end of the z-order, so they dock first at the top
        ' and bottom and the Fill grid takes only the space left between them.
        Controls.AddRange({dgvDatos, pnlBuscar, pnlBotones})
        pnlBuscar.SendToBack()
        pnlBotones.SendToBack()
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ActiveControl = txtBuscar
        AddHandler txtBuscar.TextChanged, Sub() Filtrar()
        AddHandler btnAceptar.Click, AddressOf Aceptar
        ' RowIndex is -1 for the column header, so double-clicking a header does not accept.
        AddHandler dgvDatos.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then Aceptar(s, e)
        ' Each new DataSource regenerates the columns, so the columns are hidden again after every
        ' binding.
        AddHandler dgvDatos.DataBindingComplete, Sub() OcultarObjetos()
        ' With empty search text ContienePalabras has no words to check and returns True, so every
        ' row is shown at first.
        Filtrar()
    End Sub

    ''' <summary>Filas cuyo texto (todas sus columnas visibles) contiene cada palabra buscada.</summary>
    Private Sub Filtrar()
        ' Words match in any order and case: "perez juan" keeps a row whose simple properties
        ' contain both "PEREZ" and "JUAN".
        Dim filas = _lista.Where(Function(o) FuncUtiles.ContienePalabras(TextoFila(o), txtBuscar.Text)).ToList
        ' ListaTipada reads the type of the first row, so it is only called when there is one;
        ' with no matches the grid gets an empty untyped list.
        dgvDatos.DataSource = If(filas.Any, ListaTipada(filas), New BindingList(Of Object))
    End Sub

    Private Shared Function TextoFila(o As Object) As String
        If o Is Nothing Then Return ""
        ' Only primitive, enum, String, Decimal and Date properties are searched, so nested
        ' entities add nothing to the text.
        Dim props = TypeDescriptor.GetProperties(o).Cast(Of PropertyDescriptor).Where(Function(p) EsSimple(p.PropertyType)).ToList
        If Not props.Any Then Return o.ToString
        Return String.Join(" ", props.Select(Function(p) Convert.ToString(p.GetValue(o))))
    End Function

    ''' <summary>Una lista del tipo de los elementos, para que la grilla genere sus columnas.</summary>
    Private Shared Function ListaTipada(filas As List(Of Object)) As IList
        ' Every row must be of this first row's type, or a type derived from it, for the Add below
        ' to succeed.
        Dim tipo = filas(0).GetType
        ' A List of the real type lets the grid build its columns from that type's properties.
        Dim lst = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(tipo)), IList)
        For Each f In filas
            lst.Add(f)
        Next
        Return lst
    End Function

    Private Shared Function EsSimple(t As Type) As Boolean
        ' Nullable types are unwrapped first, so Integer? and Date? count as simple.
        Dim u = If(Nullable.GetUnderlyingType(t), t)
        Return u.IsPrimitive OrElse u.IsEnum OrElse u Is GetType(String) OrElse u Is GetType(Decimal) OrElse u Is GetType(Date)
    End Function

    Private Sub OcultarObjetos()
        For Each c As DataGridViewColumn In dgvDatos.Columns
            ' With no rows, p is Nothing and only an "Objeto" column can be hidden.
            Dim p = If(dgvDatos.Rows.Count > 0, TypeDescriptor.GetProperties(dgvDatos.Rows(0).DataBoundItem)(c.DataPropertyName), Nothing)
            If c.DataPropertyName = "Objeto" OrElse (p IsNot Nothing AndAlso Not EsSimple(p.PropertyType)) Then c.Visible = False
        Next
    End Sub

    ''' <summary>El objeto que representa la fila.</summary>
    Private Shared Function ObjetoDe(fila As Object) As Object
        Dim props = TypeDescriptor.GetProperties(fila)
        Dim p = props("Objeto")
        ' If there is no Objeto property, the first non-simple property wins; if there is none
        ' either, the row itself is returned.
        If p Is Nothing Then p = props.Cast(Of PropertyDescriptor).FirstOrDefault(Function(x) Not EsSimple(x.PropertyType))
        Return If(p Is Nothing, fila, p.GetValue(fila))
    End Function

    Private Sub Aceptar(sender As Object, e As EventArgs)
        ' Sorting by Index returns rows in grid order, whatever order they were clicked in.
        Dim elegidas = dgvDatos.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index).Select(Function(r) ObjetoDe(r.DataBoundItem)).ToList
        If Not elegidas.Any AndAlso Not _permiteSinSeleccion Then
            MessageBox.Show("Debe elegir una fila.", modRecursos.My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' With MultiSelect, Tag is always a list, even when it is empty or has one item; otherwise
        ' it is the single object or Nothing.
        Tag = If(dgvDatos.MultiSelect, CObj(elegidas), elegidas.FirstOrDefault)
        DialogResult = DialogResult.OK
    End Sub
End Class
