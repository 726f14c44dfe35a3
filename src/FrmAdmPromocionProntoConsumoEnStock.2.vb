' Lists the lines of current "PRONTO CONSUMO" promotions whose product is an in-stock clone that
' is not retired, and lets the user change their discount or delete them. Each save groups the
' grid's lines by promotion, edits the matching lines on the promotion object held in Cls, and
' persists each promotion in its own transaction. Lines that committed are then sent to
' SimpleCommerce and the grid is reloaded. Cls is shared state: the selection handler keeps its
' current line, and the save loops set its current promotion before every persist.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modEstilos

Public Class FrmAdmPromocionProntoConsumoEnStock
    ''' <summary>
    ''' Shared with the data layer: Promocion is reassigned for each promotion group before
    ''' PersistirPromocion, and Promocion_linea follows the grid's current row for the discount
    ''' dialog defaults.
    ''' </summary>
    Private Cls As New ClsPromocion
    Private lstPromocion As New List(Of promocion)
    Private lstPromocionLinea As New List(Of promocion_linea)
    ''' <summary>
    ''' The grid's source, rebuilt on every load; the save loops group it by promocion_id to decide
    ''' which promotions get persisted.
    ''' </summary>
    Private lstPromocinLineaTodas As New List(Of promocion_linea)
    ''' <summary>
    ''' Set only when the discount dialog returns OK, and read by the modify loop right after.
    ''' </summary>
    Private descuentoNuevo As Decimal
    Private tipoNuevo As String

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs the Load handler directly, so styling, grid setup and loading can be triggered again
    ''' from outside with a Nothing event argument.
    ''' </summary>
    Public Sub Iniciar()
        FrmAdmPromocionProntoConsumoEnStock_Load(Me, Nothing)
    End Sub

    Public Sub FrmAdmPromocionProntoConsumoEnStock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)
        dgvPromocionLinea.AutoGenerateColumns = False
        GridFinder1.Grilla = dgvPromocionLinea
        CargarPromocionesProntoConsumoEnStock()
    End Sub

    ''' <summary>
    ''' Both lists are replaced on each call, so any list obtained earlier no longer reflects the
    ''' grid.
    ''' </summary>
    Private Sub CargarPromocionesProntoConsumoEnStock()
        lstPromocinLineaTodas = New List(Of promocion_linea)
        lstPromocion = New List(Of promocion)
        lstPromocion = Cls.FindPromocionesActuales("", ClsVariablesSesion.Instancia.FechaHora, False, True, False, 0, False, "PRONTO CONSUMO")

        For Each promo In lstPromocion
            For Each pl In promo.lstPromocionLinea
                ' A line is kept only when all three hold; for example, a clone with
                ' vCantidadEnStock = 0 is left out even if its promotion is current.
                If pl.Producto.vDadoDeBajo = False AndAlso pl.Producto.vEsProductoClon AndAlso pl.Producto.vCantidadEnStock > 0 Then
                    lstPromocinLineaTodas.Add(pl)
                End If
            Next
        Next

        ' Rows are ordered by vCodBarra before binding; assigning a new data source raises
        ' DataBindingComplete, which reattaches the finder.
        dgvPromocionLinea.DataSource = New SortList(Of promocion_linea)(lstPromocinLineaTodas.OrderBy(Function(x) x.vCodBarra).ToList)
    End Sub

    ''' <summary>
    ''' Defaults to PORCENTAJE and 0; only with exactly one selected row does it prefill from the
    ''' current line. Returns False on cancel, leaving the previous values in the fields.
    ''' </summary>
    Private Function SolicitarTipoYDescuento() As Boolean
        Dim tipo As String = "PORCENTAJE"
        Dim valor As Decimal = 0
        If dgvPromocionLinea.SelectedRows.Count = 1 Then
            tipo = Cls.Promocion_linea.tipo
            valor = Cls.Promocion_linea.descuento
        End If

        Dim lstDescuentos As New List(Of String)
        lstDescuentos.Add("IMPORTE")
        lstDescuentos.Add("PORCENTAJE")

        Dim frmDescuento As New FrmIngresarDoble("Indique el tipo y valor de descuento.", "Tipo", "Descuento",
                                                 lstDescuentos, "", "", "D", tipo, valor, 0, True)

        If frmDescuento.ShowDialog = DialogResult.OK Then
            Me.descuentoNuevo = frmDescuento.TextoIngresado
            Me.tipoNuevo = frmDescuento.SelectedValue
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Falls back to the current row when nothing is selected, and returns an empty list when there
    ''' is no current row, in which case the save loops change no line.
    ''' </summary>
    Private Function getLineasSeleccionadas() As List(Of promocion_linea)
        Dim lstSeleccionadas As New List(Of promocion_linea)
        If dgvPromocionLinea.SelectedRows.Count > 0 Then
            For Each r As DataGridViewRow In dgvPromocionLinea.SelectedRows
                lstSeleccionadas.Add(r.DataBoundItem)
            Next
        Else
            If Not dgvPromocionLinea.CurrentRow Is Nothing Then
                lstSeleccionadas.Add(dgvPromocionLinea.CurrentRow.DataBoundItem)
            End If
        End If

        Return lstSeleccionadas
    End Function

    ''' <summary>
    ''' Actualiza la/s linea/s indicada/s en SimpleCommerce
    ''' </summary>
    ''' <param name="lstLineasBaja">Lista de productos a dar de baja en SC</param>
    ''' <param name="lstPLActualizar">Lista de lineas de promocion que se activan/inactivan. Si es nula, no hace nada con el estado.</param>
    Private Sub ActualizarSimpleCommerce(ByVal lstLineasBaja As List(Of promocion_linea), Optional ByVal lstPLActualizar As List(Of promocion_linea) = Nothing)
        Cls.ActualizarSimpleCommerce(lstLineasBaja, False, False, False, lstPLActualizar)
    End Sub

    ''' <summary>
    ''' The selection is captured before the dialog opens; the confirmation is asked only after a
    ''' type and value were entered.
    ''' </summary>
    Private Sub btnModificarLinea_Click(sender As Object, e As EventArgs) Handles btnModificarLinea.Click
        Dim lstSeleccionadas As List(Of promocion_linea) = getLineasSeleccionadas()

        If SolicitarTipoYDescuento() Then
            If MessageBox.Show("¿Está seguro que desea guardar los cambios?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Dim valido As Boolean = False
                Dim hayError As Boolean = False
                Dim lstGuardadas As New List(Of promocion_linea)
                ' Every promotion with a line in the grid is persisted, even one with no selected
                ' line. Each selected line is matched by id against that promotion's own line
                ' list. Example: selected ids 5 and 9 from promotions A and B are edited on A's
                ' pass and B's pass respectively.
                For Each promo In lstPromocinLineaTodas.GroupBy(Function(x) x.promocion_id).ToList
                    Cls.Promocion = promo.First.Promocion
                    Dim lstPromo As New List(Of promocion_linea)

                    For Each i In lstSeleccionadas
                        Dim pl = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = i.id)
                        If pl IsNot Nothing Then
                            lstPromo.Add(i)
                            pl.descuento = Me.descuentoNuevo
                            pl.tipo = Me.tipoNuevo
                            ' Lines still marked "N" keep that state so they are persisted as new;
                            ' any other state becomes "U".
                            If pl.EstadoFila <> "N" Then
                                pl.EstadoFila = "U"
                            End If
                        End If
                    Next

                    ' One transaction per promotion: a failure rolls back only that promotion,
                    ' while those committed earlier stay saved.
                    Cls.IniciarTrn()
                    Try
                        Cls.PersistirPromocion()
                        Cls.gettrn.Commit()

                        lstGuardadas.AddRange(lstPromo)
                        valido = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        hayError = True
                        MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                Next

                ' This is set as soon as any one promotion commits, so the store update and reload
                ' run even if other promotions failed, but only committed lines reach the store.
                If valido Then
                    ' No products are passed for removal; the committed selected lines go only as the lines
                    ' whose state is sent to SimpleCommerce.
                    ActualizarSimpleCommerce(Nothing, lstGuardadas)
                    ' The success message appears only when no promotion failed; partial success
                    ' still updates the store and reloads.
                    If Not hayError Then
                        MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    CargarPromocionesProntoConsumoEnStock()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Here confirmation comes first and the selection is read afterwards.
    ''' </summary>
    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click
        If MessageBox.Show("¿Está seguro que desea eliminar las líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Dim lstSeleccionadas As List(Of promocion_linea) = getLineasSeleccionadas()

            Dim valido As Boolean = False
            Dim lstGuardadas As New List(Of promocion_linea)
            For Each promo In lstPromocinLineaTodas.GroupBy(Function(x) x.promocion_id).ToList
                Cls.Promocion = promo.First.Promocion
                Dim lstPromo As New List(Of promocion_linea)

                For Each i In lstSeleccionadas
                    Dim pl = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = i.id)
                    If pl IsNot Nothing Then
                        lstPromo.Add(i)
                        ' Matched lines are flagged "D" on the promotion object, so the following
                        ' persist call handles them as deletions.
                        pl.EstadoFila = "D"
                    End If
                Next

                Cls.IniciarTrn()
                Try
                    Cls.PersistirPromocion()
                    Cls.gettrn.Commit()

                    lstGuardadas.AddRange(lstPromo)
                    valido = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()

                    ' String.Contains is case-sensitive even under Option Compare Text, so only an
                    ' exception message containing uppercase CONSTRAINT gets the advice to
                    ' end-date the promotion instead.
                    If ex.Message.Contains("CONSTRAINT") Then
                        MessageBox.Show("No se pudo concretar la operación. Es posible que haya intentado eliminar alguna de sus líneas y tengan operaciones asociadas. Modifique la promoción con fecha de fin anterior a la fecha actual para darla de baja.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End Try
            Next

            ' Without an error flag, the success message and clone processing run whenever at
            ' least one promotion committed, even if others failed.
            If valido Then
                ActualizarSimpleCommerce(Nothing, lstGuardadas)
                MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Dim frmProgreso As New Form
                Dim pB As New ProgressBar
                Dim lblMs As New Label
                lblMs.Text = "Aguarde un momento..."
                frmProgreso = FuncUtiles.FormularioProgreso(pB, lblMs)
                ' The bar's maximum is one step per saved line.
                pB.Maximum = lstGuardadas.Count
                frmProgreso.Show()

                ' Only the committed lines are handed to ProcessarBaja; the progress form stays
                ' open until that call returns.
                Dim oClsStock As New modStock.ClsProducto
                oClsStock.ProcesarBajaPromoProductosClones(lstGuardadas)

                frmProgreso.Close()
            End If

            ' Reloads even when nothing committed, so the grid always shows fresh data after a
            ' delete attempt.
            CargarPromocionesProntoConsumoEnStock()
        End If
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        CargarPromocionesProntoConsumoEnStock()
    End Sub

    ''' <summary>
    ''' The finder is made visible and pointed at the grid again after every rebinding, since each
    ''' load replaces the data source.
    ''' </summary>
    Private Sub dgvPromocionLinea_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPromocionLinea.DataBindingComplete
        GridFinder1.mostrarSiempre(True)
        GridFinder1.Visible = True

        GridFinder1.Grilla = dgvPromocionLinea
    End Sub

    ''' <summary>
    ''' Keeps Cls.Promocion_linea equal to the current row's bound line, or Nothing when there is no
    ''' current row.
    ''' </summary>
    Private Sub dgvPromocionLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromocionLinea.SelectionChanged
        If Not dgvPromocionLinea.CurrentRow Is Nothing Then
            Cls.Promocion_linea = dgvPromocionLinea.CurrentRow.DataBoundItem
        Else
            Cls.Promocion_linea = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only the modify item depends on a current row; the delete item's state is not changed here.
    ''' </summary>
    Private Sub cmsLineas_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles cmsLineas.Opening
        If Not dgvPromocionLinea.CurrentRow Is Nothing Then
            btnModificarLinea.Enabled = True
        Else
            btnModificarLinea.Enabled = False
        End If
    End Sub
End Class
