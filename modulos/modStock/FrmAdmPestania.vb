''' <summary>
''' Listado que se muestra como pestaña de otra pantalla (Pestaña) o solo: grilla con las filas del cliente y un botón
''' Actualizar. Cada listado da sus filas y, si tiene, sus acciones sobre la fila elegida.
''' </summary>
Public Class FrmAdmPestania
    Inherits Form

    Protected WithEvents tbcPestanias As New TabControl With {.Dock = DockStyle.Fill}
    Protected tbpLista As New TabPage
    Protected WithEvents dgvLista As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Protected pnlBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
    Protected WithEvents btnActualizar As New Button With {.Text = "Actualizar", .AutoSize = True}
    Protected Filas As New List(Of Object)

    Public Sub New(titulo As String)
        Text = titulo
        tbpLista.Text = titulo
        pnlBotones.Controls.Add(btnActualizar)
        tbpLista.Controls.Add(dgvLista)
        tbpLista.Controls.Add(pnlBotones)
        tbcPestanias.TabPages.Add(tbpLista)
        Controls.Add(tbcPestanias)
        Size = New Size(900, 500)
    End Sub

    ''' <summary>La pestaña con el listado, para mostrarla dentro de otra pantalla.</summary>
    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpLista
        End Get
    End Property

    Public Sub Iniciar()
        Refrescar()
    End Sub

    ''' <summary>Agrega un botón de acción sobre la fila elegida.</summary>
    Protected Sub AgregarAccion(texto As String, accion As Action(Of Object))
        Dim b As New Button With {.Text = texto, .AutoSize = True}
        AddHandler b.Click, Sub()
                                If dgvLista.CurrentRow Is Nothing Then Return
                                Try
                                    accion(Filas(dgvLista.CurrentRow.Index))
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End Try
                                Refrescar()
                            End Sub
        pnlBotones.Controls.Add(b)
    End Sub

    ''' <summary>Las filas del listado: cada una es (objeto, vista a mostrar).</summary>
    Protected Overridable Function Cargar() As List(Of KeyValuePair(Of Object, Object))
        Return New List(Of KeyValuePair(Of Object, Object))
    End Function

    Protected Sub Refrescar()
        Dim r = Cargar()
        Filas = r.Select(Function(kv) kv.Key).ToList
        dgvLista.DataSource = r.Select(Function(kv) kv.Value).ToList
    End Sub

    ''' <summary>Selecciona la fila del objeto con ese id.</summary>
    Protected Sub Ubicar(id As Integer)
        For i = 0 To Filas.Count - 1
            If CInt(CallByName(Filas(i), "id", CallType.Get)) = id Then
                dgvLista.CurrentCell = dgvLista.Rows(i).Cells(0)
                Exit For
            End If
        Next
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        Refrescar()
    End Sub

    Private Sub FrmAdmPestania_Load(sender As Object, e As EventArgs) Handles Me.Load
        Refrescar()
    End Sub
End Class
