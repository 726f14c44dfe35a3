Imports modEntities

''' <summary>
''' Lo que comparten las pantallas que sacan existencia de lotes (baja de stock, remito): la grilla de los lotes con la
''' cantidad a sacar de cada uno, y la lectura de esas cantidades.
''' </summary>
Friend Module LotesEnGrilla
    ''' <summary>Arma la pantalla: la grilla (producto, lote, depósito y cantidad; solo la cantidad se edita, salvo en
    ''' solo lectura) y abajo Aceptar y Cancelar.</summary>
    Sub Armar(frm As Form, dgvLotes As DataGridView, btnAceptar As Button, btnCancelar As Button, lotes As List(Of producto_lote), soloLectura As Boolean)
        frm.Size = New Size(700, 400)
        frm.StartPosition = FormStartPosition.CenterScreen
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pnl.Controls.Add(btnAceptar)
        pnl.Controls.Add(btnCancelar)
        frm.Controls.Add(dgvLotes)
        frm.Controls.Add(pnl)
        frm.CancelButton = btnCancelar
        dgvLotes.Columns.Add("colProducto", "Producto")
        dgvLotes.Columns.Add("colLote", "Lote")
        dgvLotes.Columns.Add("colDeposito", "Depósito")
        dgvLotes.Columns.Add("colCantidad", "Cantidad")
        For Each l In lotes
            dgvLotes.Rows.Add(l.vStrDescripcion, l.nro_lote, l.vStrNombDeposito, l.cantidad)
        Next
        For Each c As DataGridViewColumn In dgvLotes.Columns
            c.ReadOnly = soloLectura OrElse c.Name <> "colCantidad"
        Next
    End Sub

    ''' <summary>La cantidad a sacar de cada lote, entre 0 y la del lote y alguna mayor que 0; si no, avisa cuál falla
    ''' y devuelve Nothing. queSeHace completa el aviso "Indique alguna cantidad a ...".</summary>
    Function Cantidades(dgvLotes As DataGridView, lotes As List(Of producto_lote), queSeHace As String) As List(Of Decimal)
        Dim lista As New List(Of Decimal)
        For i = 0 To lotes.Count - 1
            Dim v = dgvLotes.Rows(i).Cells("colCantidad").Value
            If Not IsNumeric(v) OrElse CDec(v) < 0 OrElse CDec(v) > lotes(i).cantidad Then
                MessageBox.Show("La cantidad de " & lotes(i).vStrDescripcion & " debe estar entre 0 y " & lotes(i).cantidad & ".", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If
            lista.Add(CDec(v))
        Next
        If lista.Sum = 0 Then
            MessageBox.Show("Indique alguna cantidad a " & queSeHace & ".", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        Return lista
    End Function
End Module
