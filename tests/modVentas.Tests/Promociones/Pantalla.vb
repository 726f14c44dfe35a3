Imports System.Reflection

''' <summary>Manejo de las pantallas desde las pruebas: sus controles, sus manejadores y los diálogos que abren.</summary>
Public Module Pantalla
    Private Const Privado = BindingFlags.NonPublic Or BindingFlags.Instance

    Public Function Control(Of T As Windows.Forms.Control)(frm As Form, nombre As String) As T
        Return DirectCast(frm.Controls.Find(nombre, True).Single, T)
    End Function

    Public Sub Clic(frm As Form, metodo As String)
        frm.GetType.GetMethod(metodo, Privado).Invoke(frm, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Pulsa el botón de la pantalla o de su barra (PerformClick).</summary>
    Public Sub Pulsar(frm As Form, boton As String)
        Dim b = Campo(frm, boton)
        If TypeOf b Is ToolStripItem Then DirectCast(b, ToolStripItem).PerformClick() Else DirectCast(b, IButtonControl).PerformClick()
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
