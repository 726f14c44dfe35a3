Imports System.Reflection

''' <summary>Manejo de las pantallas desde las pruebas: sus controles, sus manejadores y los diálogos que abren.</summary>
Public Module Pantalla
    Private Const Privado = BindingFlags.NonPublic Or BindingFlags.Instance

    Public Function Control(Of T As Windows.Forms.Control)(frm As Form, nombre As String) As T
        Return DirectCast(frm.Controls.Find(nombre, True).Single, T)
    End Function

    ''' <summary>Pulsa, como el usuario, el botón, menú o imagen de la pantalla con ese nombre o con el de su manejador (btnXxx_Click).</summary>
    Public Sub Clic(frm As Object, nombre As String)
        Pulsar(Campo(frm, Text.RegularExpressions.Regex.Replace(nombre, "_(Button)?Click$", "")))
    End Sub

    ''' <summary>Pulsa el botón de la pantalla o de su barra.</summary>
    Public Sub Pulsar(frm As Form, boton As String)
        Pulsar(Campo(frm, boton))
    End Sub

    ''' <summary>Pulsa el control como el usuario: nada si él o el menú que lo abre no se ve o no está habilitado
    ''' (el PerformClick de un ToolStripButton de Mono pulsa aunque esté deshabilitado u oculto). El menú contextual
    ''' se abre antes, como con el botón derecho: su Opening habilita, muestra u oculta sus ítems, o no lo abre.</summary>
    Public Sub Pulsar(c As Object)
        If TypeOf c Is ToolStripItem Then
            Dim i = DirectCast(c, ToolStripItem)
            Do While i.OwnerItem IsNot Nothing
                i = i.OwnerItem
            Loop
            Dim abrir As New ComponentModel.CancelEventArgs
            If TypeOf i.Owner Is ContextMenuStrip Then GetType(ToolStripDropDown).GetMethod("OnOpening", Privado).Invoke(i.Owner, {abrir})
            If abrir.Cancel OrElse i.Owner Is Nothing OrElse Not (TypeOf i.Owner Is ToolStripDropDown OrElse i.Owner.Visible) Then Return
            i = DirectCast(c, ToolStripItem)
            Do While i IsNot Nothing
                If Not (i.Enabled AndAlso i.Available) Then Return
                i = i.OwnerItem
            Loop
            If TypeOf c Is ToolStripSplitButton Then DirectCast(c, ToolStripSplitButton).PerformButtonClick() Else DirectCast(c, ToolStripItem).PerformClick()
        ElseIf TypeOf c Is IButtonControl Then
            DirectCast(c, IButtonControl).PerformClick()
        ElseIf DirectCast(c, Control).Visible AndAlso DirectCast(c, Control).Enabled Then
            GetType(Control).GetMethod("OnClick", Privado).Invoke(c, {EventArgs.Empty})
        End If
    End Sub

    Public Function Campo(Of T)(obj As Object, nombre As String) As T
        Dim f = obj.GetType.GetField(nombre, Privado)
        Return DirectCast(If(f IsNot Nothing, f.GetValue(obj), obj.GetType.GetProperty(nombre, Privado).GetValue(obj)), T)
    End Function

    ''' <summary>El miembro con ese nombre, propiedad o campo, público o no, sin tipo.</summary>
    Public Function Campo(obj As Object, nombre As String) As Object
        Const todos = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = obj.GetType.GetProperty(nombre, todos)
        Return If(p IsNot Nothing, p.GetValue(obj), obj.GetType.GetField(nombre, todos).GetValue(obj))
    End Function

    Public Sub Elegir(grilla As DataGridView, fila As DataGridViewRow)
        grilla.CurrentCell = fila.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
    End Sub

    ''' <summary>Elige la fila con el ratón: el botón baja y sube sobre su primera celda visible.</summary>
    Public Sub ClicEnFila(grilla As DataGridView, fila As Integer)
        Dim r = grilla.GetCellDisplayRectangle(grilla.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.Visible).Index, fila, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + 2, r.Y + 2, 0)
        For Each m In {"OnMouseDown", "OnMouseUp"}
            GetType(DataGridView).GetMethod(m, Privado).Invoke(grilla, {e})
        Next
    End Sub

    ''' <summary>Pulsa el control con el botón izquierdo como llega del ratón: el foco pasa a él (validando el que lo tenía) y luego el clic.</summary>
    Public Sub ClicConRaton(c As Control)
        For Each m In {&H201, &H202}
            GetType(Control).GetMethod("WndProc", Privado).Invoke(c, {Message.Create(c.Handle, m, New IntPtr(If(m = &H201, 1, 0)), New IntPtr((c.Height \ 2) << 16 Or (c.Width \ 2)))})
        Next
    End Sub

    ''' <summary>Hace la acción contestando cada diálogo que se abre: llenar los del programa, y "Sí" o cerrar los avisos.</summary>
    Public Sub ConDialogos(accion As Action, llenar As Action(Of Form))
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       If d.GetType.Assembly.GetName.Name <> "System.Windows.Forms" Then
                                           llenar(d)
                                       Else
                                           Dim si = d.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes")
                                           If si IsNot Nothing Then si.PerformClick() Else d.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
    End Sub
End Module
