Imports modEntities

''' <summary>
''' Las columnas que cada usuario oculta en una grilla: se aplican al activarla y, si se permite, se eligen con
''' el botón derecho sobre los encabezados; se guardan en los adicionales del usuario.
''' </summary>
Public Class ClsColumnasUsuario

    Public Shared Sub Activar(dgv As DataGridView, formulario As String, permitirElegir As Boolean, guardar As Boolean)
        ' The key joins the form name and the grid name, so grids with the same name on different
        ' forms keep separate lists.
        Dim clave = "columnas_ocultas_" & formulario & "_" & dgv.Name
        Dim usu = ClsVariablesSesion.Instancia.Usuario
        ' Hidden columns are stored as names joined with "|", and empty pieces are dropped. With
        ' no user or no stored value, no column is hidden.
        Dim ocultas = If(usu Is Nothing, "", usu.getAdicional(clave)).Split("|"c).Where(Function(s) s <> "").ToList
        For Each c As DataGridViewColumn In dgv.Columns
            If ocultas.Contains(c.Name) Then c.Visible = False
        Next
        If Not permitirElegir Then Return
        AddHandler dgv.ColumnHeaderMouseClick,
            Sub(sender As Object, e As DataGridViewCellMouseEventArgs)
                If e.Button <> MouseButtons.Right Then Return
                ' A new menu is built on each right click, so its check marks reflect the current
                ' visibility.
                Dim menu As New ContextMenuStrip
                For Each c As DataGridViewColumn In dgv.Columns
                    ' Each iteration copies the column so that every CheckedChanged lambda
                    ' captures its own column.
                    Dim col = c
                    Dim it As New ToolStripMenuItem(If(String.IsNullOrEmpty(col.HeaderText), col.Name, col.HeaderText)) With {.Checked = col.Visible, .CheckOnClick = True}
                    AddHandler it.CheckedChanged,
                        Sub()
                            col.Visible = it.Checked
                            If guardar AndAlso usu IsNot Nothing AndAlso usu.id > 0 Then
                                ' The full list of currently hidden columns is saved, not just the
                                ' change. Saving happens only when guardar is set and the user has
                                ' an id greater than 0.
                                usu.setAdicional(clave, String.Join("|", dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(x) Not x.Visible).Select(Function(x) x.Name)))
                                usu.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
                            End If
                        End Sub
                    menu.Items.Add(it)
                Next
                ' The menu opens at the cursor, converted to grid coordinates.
                menu.Show(dgv, dgv.PointToClient(Cursor.Position))
            End Sub
    End Sub
End Class
