' Lists gift cards filtered by date range, code, state and a balance flag, shows their totals and
' the movements of the selected card, and lets the user print, void or export them. Loading, the
' search button and Enter in the code box all go through Buscar, which rebinds the main grid,
' recomputes totals and refreshes the movements grid. Changing the selection refreshes only the
' movements. Print and void reload the card from the database by the selected id before acting,
' and voiding runs inside a transaction held by ClsFV. Option Compare Text makes the state string
' comparisons below case-insensitive.
Option Compare Text

Imports modEstilos
Imports modEntities
Imports modFunciones

Public Class FrmAdmGiftCards

    Private ClsEst As New ClsEstilo
    Private ClsFV As New ClsFacturaVta
    ''' <summary>
    ''' Created on the first voided row that is formatted and reused for all later ones, so the form
    ''' holds at most one such font; it is released in the Disposed handler.
    ''' </summary>
    Private fntTachada As Drawing.Font

    Private Sub FrmAdmGiftCards_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEst.AplicarEstilo(Me)

        dgvGiftCards.AutoGenerateColumns = False
        dgvMovimientos.AutoGenerateColumns = False

        cbxEstado.Items.AddRange(New Object() {"(Todos)", "ACTIVA", "CONSUMIDA", "ANULADA"})
        cbxEstado.SelectedIndex = 0

        chkSoloConSaldo.Checked = True
        ' The default search window is the last six months up to today.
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
        ' When index 0 or nothing (-1) is selected, an empty state is sent; otherwise the selected
        ' text is sent, e.g. "CONSUMIDA".
        Dim estado = If(cbxEstado.SelectedIndex <= 0, "", cbxEstado.Text)
        Dim dt = ClsGiftCard.Buscar(dtpDesde.Value, dtpHasta.Value, txtCodigo.Text, estado, chkSoloConSaldo.Checked)
        dgvGiftCards.DataSource = dt
        MostrarTotales(dt)
        ' The movements are refreshed after rebinding so the lower grid matches the current row of
        ' the new results.
        MostrarMovimientos()
    End Sub

    Private Sub MostrarTotales(dt As DataTable)
        ' With no rows, a message is shown and the sums are skipped.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            lblTotales.Text = "Sin resultados."
            Exit Sub
        End If
        Dim totImporte As Decimal = 0
        Dim totSaldo As Decimal = 0
        For Each dr As DataRow In dt.Rows
            ' Issued amounts and remaining balances are summed over every row; cards of 100 and 50
            ' with balances 30 and 0 give Emitido 150 and Pendiente 30.
            totImporte += CDec(dr("importe_inicial"))
            totSaldo += CDec(dr("saldo"))
        Next
        lblTotales.Text = String.Format("{0} gift card(s)   |   Emitido: {1}   |   ",
                                             dt.Rows.Count, String.Format("{0:C2}", totImporte)) &
                              String.Format("Pendiente de usar: {0}", String.Format("{0:C2}", totSaldo))
    End Sub

    Private Sub dgvGiftCards_SelectionChanged(sender As Object, e As EventArgs) Handles dgvGiftCards.SelectionChanged
        MostrarMovimientos()
    End Sub

    Private Sub MostrarMovimientos()
        Dim giftCardId = GiftCardSeleccionadaId()
        ' An id of 0 means there is no usable current row, so the movements grid is cleared
        ' instead of queried.
        If giftCardId = 0 Then
            dgvMovimientos.DataSource = Nothing
            Exit Sub
        End If
        dgvMovimientos.DataSource = ClsGiftCard.Movimientos(giftCardId)
    End Sub

    Private Function GiftCardSeleccionadaId() As Integer
        ' Returns 0 when there is no current row or the row is not backed by a DataRowView; every
        ' caller treats 0 as "nothing selected".
        If dgvGiftCards.CurrentRow Is Nothing Then Return 0
        Dim drv = TryCast(dgvGiftCards.CurrentRow.DataBoundItem, DataRowView)
        If drv Is Nothing Then Return 0
        Return CInt(drv!id)
    End Function

    ' Muestra tachadas y en gris las anuladas, y en gris las consumidas.
    Private Sub dgvGiftCards_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvGiftCards.CellFormatting
        If e.RowIndex < 0 OrElse e.RowIndex >= dgvGiftCards.Rows.Count Then Exit Sub
        Dim drv = TryCast(dgvGiftCards.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If drv Is Nothing Then Exit Sub
        ' Voided cards are shown gray and struck out, and consumed cards dim gray; any other state
        ' gets the grid's default color.
        Select Case CStr(drv!estado)
            Case "ANULADA"
                e.CellStyle.ForeColor = Drawing.Color.Gray
                If fntTachada Is Nothing Then
                    fntTachada = New Drawing.Font(dgvGiftCards.DefaultCellStyle.Font, Drawing.FontStyle.Strikeout)
                End If
                e.CellStyle.Font = fntTachada
            Case "CONSUMIDA"
                e.CellStyle.ForeColor = Drawing.Color.DimGray
            Case Else
                e.CellStyle.ForeColor = dgvGiftCards.DefaultCellStyle.ForeColor
        End Select
    End Sub

    ' ─── Imprimir una gift card ──────────────────────────────────────────────────

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Dim giftCardId = GiftCardSeleccionadaId()
        If giftCardId = 0 Then Exit Sub
        Dim gc As New gift_card
        ' The card is reloaded on ClsFV's connection; if the id is still 0 after the fill, no card
        ' was found and nothing is printed.
        gc.FillBygift_card(giftCardId, ClsFV.getConn)
        If gc.id = 0 Then Exit Sub
        ' The dialog receives a one-element list holding this card, with Nothing as the second
        ' argument.
        Dim frmGC As New DlgGiftCardEmitida(New List(Of gift_card) From {gc}, Nothing)
        frmGC.ShowDialog(Me)
    End Sub

    ' ─── Anular una gift card (su saldo sin usar se pierde) ──────────────────────

    Private Sub btnAnular_Click(sender As Object, e As EventArgs) Handles btnAnular.Click
        Dim giftCardId = GiftCardSeleccionadaId()
        If giftCardId = 0 Then Exit Sub

        Dim gc As New gift_card
        gc.FillBygift_card(giftCardId, ClsFV.getConn)
        If gc.id = 0 Then Exit Sub

        If gc.estado = "ANULADA" Then
            MessageBox.Show(Me, "La gift card ya está anulada.", "Gift Card",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim motivo = InputBox(
            String.Format("Motivo de la anulación de la gift card {0}", gc.codigo) & vbCrLf &
            String.Format("(saldo actual: {0})", String.Format("{0:C2}", gc.saldo)),
            "Anular Gift Card", "")

        ' Cancelling the InputBox returns an empty string, so both cancel and a blank reason abort
        ' the void.
        If String.IsNullOrWhiteSpace(motivo) Then Exit Sub

        ' Button2 (No) is the default, so pressing Enter does not confirm the void.
        If MessageBox.Show(Me,
                           String.Format("Se va a anular la gift card {0} y su saldo de {1} se pierde.", gc.codigo, String.Format("{0:C2}", gc.saldo)) & vbCrLf & vbCrLf &
                           "Esta acción no se puede deshacer. ¿Continuar?",
                           "Anular Gift Card", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                           MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The transaction is opened only after confirmation, and Anular runs on the same
        ' connection and transaction.
        ClsFV.IniciarTrn()
        Try
            gc.Anular(motivo, ClsVariablesSesion.Instancia.FechaHora, ClsFV.getConn, ClsFV.gettrn)
            ClsFV.gettrn.Commit()
        Catch ex As Exception
            ' On failure, the transaction is rolled back and the method exits without refreshing,
            ' so the grid keeps its old data.
            ClsFV.gettrn.Rollback()
            MessageBox.Show(Me, "No se pudo anular." & vbCrLf & vbCrLf & ex.Message,
                            "Gift Card", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        ' The search runs again so the grid shows the card's new state and totals.
        Buscar()
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        FuncUtiles.DataGridView2Excel(dgvGiftCards)
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Private Sub FrmAdmGiftCards_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        ' The font is released only if a voided row was ever formatted.
        If fntTachada IsNot Nothing Then
            fntTachada.Dispose()
            fntTachada = Nothing
        End If
    End Sub

End Class
