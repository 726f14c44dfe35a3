' Lets the user filter gift cards by date range, code, status and remaining balance, then view the
' movements of the selected card, reprint it, annul it or export the grid. Every search goes
' through Buscar, which rebinds the card grid and then refreshes the totals label and the
' movements grid. Reprinting and annulling both reload the selected card by id through ClsFV's
' connection before acting. Option Compare Text makes the status comparisons here
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones

''' <summary>
''' Administración de gift cards: búsqueda, consulta de movimientos, anulación
''' e impresión/exportación.
''' </summary>
Public Class FrmAdmGiftCards
    Private ClsEst As New ClsEstilo(Nothing)
    ''' <summary>
    ''' Supplies the connection used to load cards and the transaction that wraps an annulment.
    ''' </summary>
    Private ClsFV As New ClsFacturaVta
    ''' <summary>
    ''' Strikeout font for annulled rows, created on first use and freed when the form is disposed.
    ''' </summary>
    Private fntAnulada As Font

    Private Sub FrmAdmGiftCards_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEst.AplicarEstilo(Me, False)
        dgvGiftCards.AutoGenerateColumns = False
        dgvMovimientos.AutoGenerateColumns = False

        cbxEstado.Items.AddRange(New Object() {"(Todos)", "ACTIVA", "CONSUMIDA", "ANULADA"})
        cbxEstado.SelectedIndex = 0
        chkSoloConSaldo.Checked = True
        ' By default the search covers the last six months up to today.
        dtpDesde.Value = ClsMain.FechaHoy.AddMonths(-6)
        dtpHasta.Value = ClsMain.FechaHoy

        Buscar()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub

    Private Sub txtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCodigo.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Buscar()
        End If
    End Sub

    Private Sub Buscar()
        Dim estado = If(cbxEstado.SelectedIndex <= 0, "", cbxEstado.Text)
        Dim dt = ClsGiftCard.Buscar(dtpDesde.Value, dtpHasta.Value, txtCodigo.Text, estado,
                                    chkSoloConSaldo.Checked)
        dgvGiftCards.DataSource = dt

        ' Runs after rebinding because the new data can change both the totals and the current
        ' row.
        MostrarTotales(dt)
        MostrarMovimientos()
    End Sub

    Private Sub MostrarTotales(dt As DataTable)
        ' A null or empty result shows a message and computes no totals.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            lblTotales.Text = "Sin resultados."
            Return
        End If
        Dim dEmitido As Decimal = 0
        Dim dPendiente As Decimal = 0
        ' Example: two cards issued for 100 and 50 with balances 30 and 50 give Emitido 150 and
        ' Pendiente 80.
        For Each rw As DataRow In dt.Rows
            dEmitido = dEmitido + CDec(rw("importe_inicial"))
            dPendiente = dPendiente + CDec(rw("saldo"))
        Next
        lblTotales.Text = $"{dt.Rows.Count} gift card(s)   |   Emitido: {dEmitido:C2}   |   " &
                          $"Pendiente de usar: {dPendiente:C2}"
    End Sub

    Private Sub dgvGiftCards_SelectionChanged(sender As Object, e As EventArgs) Handles dgvGiftCards.SelectionChanged
        MostrarMovimientos()
    End Sub

    Private Sub MostrarMovimientos()
        Dim giftCardId = GiftCardSeleccionadaId()
        ' Id 0 means no usable selection, so the movements grid is cleared.
        If giftCardId = 0 Then
            dgvMovimientos.DataSource = Nothing
            Return
        End If
        dgvMovimientos.DataSource = ClsGiftCard.Movimientos(giftCardId)
    End Sub

    Private Function GiftCardSeleccionadaId() As Integer
        If dgvGiftCards.CurrentRow Is Nothing Then Return 0
        ' Rows not bound to a DataRowView yield 0 instead of throwing.
        Dim rwView = TryCast(dgvGiftCards.CurrentRow.DataBoundItem, DataRowView)
        If rwView Is Nothing Then Return 0
        Return CInt(rwView("id"))
    End Function

    Private Sub dgvGiftCards_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvGiftCards.CellFormatting
        ' Skips header cells and indexes outside the grid's rows.
        If e.RowIndex < 0 OrElse e.RowIndex >= dgvGiftCards.Rows.Count Then Return
        Dim rwView = TryCast(dgvGiftCards.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If rwView Is Nothing Then Return

        Dim estado = CStr(rwView("estado"))
        If estado = "ANULADA" Then
            e.CellStyle.ForeColor = Color.Gray
            ' The font is created only once and reused for every annulled cell.
            If fntAnulada Is Nothing Then fntAnulada = New Font(dgvGiftCards.DefaultCellStyle.Font, FontStyle.Strikeout)
            e.CellStyle.Font = fntAnulada
        ElseIf estado = "CONSUMIDA" Then
            e.CellStyle.ForeColor = Color.DimGray
        Else
            ' Other states get the grid's default color back.
            e.CellStyle.ForeColor = dgvGiftCards.DefaultCellStyle.ForeColor
        End If
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Dim giftCardId = GiftCardSeleccionadaId()
        If giftCardId = 0 Then Return

        Dim gc As New modEntities.gift_card
        gc.FillBygift_card(giftCardId, ClsFV.getConn)
        ' An id of 0 after loading is taken to mean the card was not found.
        If gc.id = 0 Then Return

        Dim dlgImp As New DlgGiftCardEmitida(New List(Of modEntities.gift_card) From {gc}, Nothing)
        dlgImp.ShowDialog(Me)
    End Sub

    Private Sub btnAnular_Click(sender As Object, e As EventArgs) Handles btnAnular.Click
        Dim giftCardId = GiftCardSeleccionadaId()
        If giftCardId = 0 Then Return

        Dim gc As New modEntities.gift_card
        gc.FillBygift_card(giftCardId, ClsFV.getConn)
        If gc.id = 0 Then Return

        ' Checks the freshly loaded status, not the grid's value, which may be stale.
        If gc.estado = "ANULADA" Then
            MessageBox.Show(Me, "La gift card ya está anulada.", "Gift Card",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim motivo = InputBox($"Motivo de la anulación de la gift card {gc.codigo}" & vbCrLf &
                              $"(saldo actual: {gc.saldo:C2})",
                              "Anular Gift Card", "")
        ' A blank reason or a cancelled InputBox stops the annulment.
        If String.IsNullOrWhiteSpace(motivo) Then Return

        ' "No" is the default button, so pressing Enter does not confirm.
        If MessageBox.Show(Me, $"Se va a anular la gift card {gc.codigo} y su saldo de {gc.saldo:C2} se pierde." &
                           vbCrLf & vbCrLf & "Esta acción no se puede deshacer. ¿Continuar?",
                           "Anular Gift Card", MessageBoxButtons.YesNo,
                           MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        ' The annulment runs in a transaction that is committed on success and rolled back on any
        ' exception; on failure the grid is not refreshed.
        ClsFV.IniciarTrn()
        Try
            gc.Anular(motivo, ClsVariablesSesion.Instancia.FechaHora, ClsFV.getConn, ClsFV.gettrn)
            ClsFV.gettrn.Commit()
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            MessageBox.Show(Me, "No se pudo anular." & vbCrLf & vbCrLf & ex.Message,
                            "Gift Card", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try

        ' Searches again so the annulled card's new status and balance appear.
        Buscar()
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        FuncUtiles.DataGridView2Excel(dgvGiftCards)
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Private Sub FrmAdmGiftCards_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Frees the cached strikeout font; it stays Nothing if no annulled row was ever drawn.
        If fntAnulada IsNot Nothing Then
            fntAnulada.Dispose()
            fntAnulada = Nothing
        End If
    End Sub
End Class
