Imports modEntities

''' <summary>
''' Baja de stock de los lotes dados, imputada al tipo de gasto. Muestra cada lote con la
''' cantidad a dar de baja (no más que la del lote); al aceptar descuenta el stock de cada depósito, con un movimiento
''' BAJA (BAJA PRUEBA si no es oficial), y la cantidad de cada lote, en una transacción.
''' </summary>
Public Class FrmBajaProductoCantidad
    Inherits Form

    ''' <summary>
    ''' Used only to open, commit and roll back the transaction of the accept step.
    ''' </summary>
    Private ReadOnly Cls As New ClsMain
    Private ReadOnly _oficial As Boolean
    Private ReadOnly _gastoTipo As gasto_tipo
    Private ReadOnly _lotes As List(Of producto_lote)
    Private ReadOnly dgvLotes As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Right}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New(oficial As Boolean, producto As producto, deposito As deposito, porLotes As Boolean, lstLotes As List(Of producto_lote), gastoTipo As gasto_tipo)
        _oficial = oficial
        ' A missing expense type becomes a new, empty one, so its id and description can always be
        ' read.
        _gastoTipo = If(gastoTipo, New gasto_tipo)
        _lotes = If(lstLotes, New List(Of producto_lote))
        Text = "Baja de stock" & If(oficial, "", " (prueba)") & If(_gastoTipo.id > 0, " - " & _gastoTipo.descripcion, "")
        LotesEnGrilla.Armar(Me, dgvLotes, btnAceptar, btnCancelar, _lotes, False)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' The stock is not changed until an expense type is chosen.
        If _gastoTipo.id = 0 Then
            MessageBox.Show("Indique el tipo de gasto a imputar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Quantities come back by index, matching _lotes; Nothing cancels the accept.
        Dim cantidades = LotesEnGrilla.Cantidades(dgvLotes, _lotes, "dar de baja")
        If cantidades Is Nothing Then Return
        Cls.IniciarTrn()
        Try
            Dim egresos As New List(Of producto_cantidad)
            For i = 0 To _lotes.Count - 1
                ' Lots with nothing to remove get no stock movement and are not saved.
                If cantidades(i) = 0 Then Continue For
                Dim l = _lotes(i)
                egresos.Add(New producto_cantidad With {.producto_id = l.producto_id, .deposito_id = l.deposito_id, .cantidad = cantidades(i)})
                ' The lot is reduced in memory first and then saved inside the transaction.
                l.cantidad -= cantidades(i)
                l.Update(Cls.getConn, Cls.gettrn)
            Next
            ' A single egress covers every deposit and product, marked BAJA or BAJA PRUEBA, with
            ' the expense type's description as its note.
            ClsProductoCantidad.ActualizarStock("EGRESO", If(_oficial, "BAJA", "BAJA PRUEBA"), True, egresos, Nothing, observacion:=_gastoTipo.descripcion)
            Cls.gettrn.Commit()
        Catch ex As Exception
            ' The lots in memory were already reduced, so after the rollback each one is read
            ' again: a lot of 10 lowered to 7 goes back to 10.
            Cls.gettrn.Rollback()
            For Each l In _lotes
                l.Fill(l.id, ClsVariablesSesion.Instancia.getConn)
            Next
            MessageBox.Show("No se pudo dar de baja el stock." & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try
        MessageBox.Show("La baja de stock se guardó correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The form closes with OK only after the commit.
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
