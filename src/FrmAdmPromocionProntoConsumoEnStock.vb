' Shows the lines of current "PRONTO CONSUMO" promotions whose product is not deactivated, is a
' clone and has stock above zero, and lets the user change the discount of the selected lines or
' delete them. Both actions walk every promotion that owns a listed line, mark the matching lines
' on that promotion inside Cls, and persist each promotion in its own transaction, so a failure
' rolls back only that promotion. Lines from committed promotions are passed to
' ActualizarSimpleCommerce, and the grid is then reloaded. With Option Compare Text, string
' comparisons such as the EstadoFila checks ignore case.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modStock

Public Class FrmAdmPromocionProntoConsumoEnStock
    ''' <summary>
    ''' Shared by every handler: it holds the promotion being persisted, the current grid line and
    ''' the open transaction.
    ''' </summary>
    Private Cls As New ClsPromocion
    Private lstPromocion As New List(Of promocion)
    Private lstPromocionLinea As New List(Of promocion_linea)
    ''' <summary>
    ''' Holds the filtered lines bound to the grid; the save and delete handlers also group it to
    ''' find which promotions to persist.
    ''' </summary>
    Private lstPromocinLineaTodas As New List(Of promocion_linea)
    ''' <summary>
    ''' Set only when the discount dialog returns OK, and read right after by the modify handler.
    ''' </summary>
    Private descuentoNuevo As Decimal
    Private tipoNuevo As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs the Load handler directly, so styling and the grid reload happen again.
    ''' </summary>
    Public Sub Iniciar()
        FrmAdmPromocionProntoConsumoEnStock_Load(Me, Nothing)
    End Sub

    Public Sub FrmAdmPromocionProntoConsumoEnStock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        dgvPromocionLinea.AutoGenerateColumns = False
        GridFinder1.Grilla = dgvPromocionLinea

        Call CargarPromocionesProntoConsumoEnStock()

    End Sub

    Private Sub CargarPromocionesProntoConsumoEnStock()
        ' New lists on each load, so a reload replaces the rows instead of appending to them.
        lstPromocinLineaTodas = New List(Of promocion_linea)
        lstPromocion = New List(Of promocion)

        ' Filters by the session date and time and by the "PRONTO CONSUMO" text.
        lstPromocion = Cls.FindPromocionesActuales("", ClsVariablesSesion.Instancia.FechaHora,
                                                   False, True, False, 0,
                                                   False, "PRONTO CONSUMO")

        For Each item As promocion In lstPromocion
            For Each linea In item.lstPromocionLinea
                If linea.Producto.vDadoDeBajo = False AndAlso linea.Producto.vEsProductoClon AndAlso linea.Producto.vCantidadEnStock > 0 Then
                    lstPromocinLineaTodas.Add(linea)
                End If
            Next
        Next

        ' Rows are ordered by vCodBarra before binding.
        dgvPromocionLinea.DataSource = New SortList(Of promocion_linea)(lstPromocinLineaTodas.OrderBy(Function(x) x.vCodBarra).ToList)
    End Sub

    Private Function SolicitarTipoYDescuento() As Boolean
        Dim tipo As String = "PORCENTAJE"
        ' Nothing for a Decimal gives 0, so the dialog opens with PORCENTAJE and 0 unless exactly
        ' one row is selected.
        Dim descuento As Decimal = Nothing

        ' Cls.Promocion_linea is kept on the current row by the SelectionChanged handler, so a
        ' single selection pre-fills its own type and discount.
        If (dgvPromocionLinea.SelectedRows.Count = 1) Then
            tipo = Cls.Promocion_linea.tipo
            descuento = Cls.Promocion_linea.descuento
        End If

        Dim lstTipos As New List(Of String)
        lstTipos.Add("IMPORTE")
        lstTipos.Add("PORCENTAJE")

        Dim frm As New FrmIngresarDoble("Indique el tipo y valor de descuento.", "Tipo", "Descuento", lstTipos, "", "", "D", tipo, descuento,
                                        False, True)

        If (frm.ShowDialog = Windows.Forms.DialogResult.OK) Then
            descuentoNuevo = frm.TextoIngresado
            tipoNuevo = frm.SelectedValue
            Return True
        End If

        Return False
    End Function

    Private Function getLineasSeleccionadas() As List(Of promocion_linea)
        Dim lst As New List(Of promocion_linea)

        ' Selected rows take priority, then the current row. With neither, the list is empty and
        ' the handlers change nothing.
        If dgvPromocionLinea.SelectedRows.Count > 0 Then
            For Each item As DataGridViewRow In dgvPromocionLinea.SelectedRows
                lst.Add(item.DataBoundItem)
            Next
        ElseIf dgvPromocionLinea.CurrentRow IsNot Nothing Then
            lst.Add(dgvPromocionLinea.CurrentRow.DataBoundItem)
        End If

        Return lst

    End Function

    Private Sub ActualizarSimpleCommerce(lstLineasBaja As List(Of promocion_linea), Optional lstPLActualizar As List(Of promocion_linea) = Nothing)
        ' The first and fifth arguments are filled and the three optional ones between them are
        ' skipped.
        Cls.ActualizarSimpleCommerce(lstLineasBaja,,,, lstPLActualizar)
    End Sub

    Private Sub btnModificarLinea_Click(sender As Object, e As EventArgs) Handles btnModificarLinea.Click
        Dim lstPromociones As List(Of promocion_linea) = getLineasSeleccionadas()

        If SolicitarTipoYDescuento() AndAlso
               MessageBox.Show("¿Está seguro que desea guardar los cambios?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            Dim result As Boolean = False
            Dim hayError As Boolean = False
            Dim lstGuardadas As New List(Of promocion_linea)

            ' Groups every listed line, not only the selected ones, so each promotion shown is
            ' persisted even when none of its lines were selected.
            For Each linea In (From x In lstPromocinLineaTodas Group By x.promocion_id Into g = Group).ToList
                Cls.Promocion = linea.g.First.Promocion
                Dim lstPromo As New List(Of promocion_linea)

                For Each item In lstPromociones
                    ' The edit is made on the promotion's own line object, found by id. The grid
                    ' item is only recorded for the later sync.
                    Dim lin = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = item.id)

                    If lin IsNot Nothing Then
                        lstPromo.Add(item)
                        lin.descuento = descuentoNuevo
                        lin.tipo = tipoNuevo

                        ' Rows still in state "N" keep that state so they are saved as new; all
                        ' others become "U".
                        If lin.EstadoFila <> "N" Then
                            lin.EstadoFila = "U"
                        End If
                    End If
                Next

                ' One transaction per promotion, so earlier commits stay even if a later promotion
                ' fails.
                Call Cls.IniciarTrn()

                Try
                    Call Cls.PersistirPromocion()
                    Call Cls.gettrn.Commit()
                    lstGuardadas.AddRange(lstPromo)
                    result = True

                Catch ex As Exception
                    Call Cls.gettrn.Rollback()
                    hayError = True
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            Next

            ' result is true if any promotion committed. For example, with three promotions where
            ' the second fails, the lines of the first and third are synced and the grid reloads,
            ' but hayError hides the success message.
            If (result) Then
                ActualizarSimpleCommerce(Nothing, lstGuardadas)
                If Not hayError Then MessageBox.Show("La promoción se guardó correctamente en el sistema.",
                        "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                CargarPromocionesProntoConsumoEnStock()
            End If
        End If
    End Sub

    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click
        If (MessageBox.Show("¿Está seguro que desea eliminar las líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) =
            Windows.Forms.DialogResult.Yes) Then
            Dim lstPromociones As List(Of promocion_linea) = getLineasSeleccionadas()
            Dim result As Boolean = False
            Dim lstGuardadas As New List(Of promocion_linea)

            For Each linea In (From x In lstPromocinLineaTodas Group By x.promocion_id Into g = Group).ToList
                Cls.Promocion = linea.g.First.Promocion
                Dim lstPromo As New List(Of promocion_linea)

                For Each item In lstPromociones
                    Dim lin = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = item.id)
                    If lin IsNot Nothing Then
                        lstPromo.Add(item)
                        ' "D" marks the line for deletion when the promotion is persisted.
                        lin.EstadoFila = "D"
                    End If
                Next

                Call Cls.IniciarTrn()

                Try
                    Call Cls.PersistirPromocion()
                    Call Cls.gettrn.Commit()
                    lstGuardadas.AddRange(lstPromo)
                    result = True
                Catch ex As Exception
                    Call Cls.gettrn.Rollback()

                    ' A message containing "CONSTRAINT" is taken to mean the lines have related
                    ' operations, and the user is told to end the promotion by date instead.
                    If ex.Message.Contains("CONSTRAINT") Then
                        MessageBox.Show("No se pudo concretar la operación. Es posible que haya intentado eliminar alguna de sus líneas y tengan operaciones asociadas. " &
                                    "Modifique la promoción con fecha de fin anterior a la fecha actual para darla de baja.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Try
            Next

            ' Unlike modify, the success message appears even if some promotions failed.
            If (result) Then
                ActualizarSimpleCommerce(Nothing, lstGuardadas)
                MessageBox.Show("La promoción se guardó correctamente en el sistema.",
                        "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Dim frmProgreso As New Form
                Dim ProgressBar1 As New ProgressBar
                Dim label As New Label
                label.Text = "Aguarde un momento..."

                ' The form returned by FormularioProgreso replaces the empty one created above.
                ' Its bar is sized to the number of deleted lines.
                frmProgreso = FuncUtiles.FormularioProgreso(ProgressBar1, label)
                ProgressBar1.Maximum = lstGuardadas.Count
                frmProgreso.Show()

                ' Runs the clone-product processing for the deleted lines while the progress form
                ' is shown.
                Call New modStock.ClsProducto().ProcesarBajaPromoProductosClones(lstGuardadas)

                frmProgreso.Close()
            End If

            ' The reload happens after any confirmed delete, even when nothing was committed.
            CargarPromocionesProntoConsumoEnStock()
        End If
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        CargarPromocionesProntoConsumoEnStock()
    End Sub

    ''' <summary>
    ''' Re-attaches the finder after each rebind and keeps it visible.
    ''' </summary>
    Private Sub dgvPromocionLinea_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPromocionLinea.DataBindingComplete
        GridFinder1.mostrarSiempre(True)
        GridFinder1.Visible = True
        GridFinder1.Grilla = dgvPromocionLinea
    End Sub

    Private Sub dgvPromocionLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromocionLinea.SelectionChanged
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            ' Keeps Cls.Promocion_linea on the current row, or Nothing when there is none.
            Cls.Promocion_linea = dgvPromocionLinea.CurrentRow.DataBoundItem
        Else
            Cls.Promocion_linea = Nothing
        End If
    End Sub

    Private Sub cmsLineas_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLineas.Opening
        ' Only the modify item depends on a current row; the delete item is left as it is.
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            btnModificarLinea.Enabled = True
        Else
            btnModificarLinea.Enabled = False
        End If
    End Sub


End Class
