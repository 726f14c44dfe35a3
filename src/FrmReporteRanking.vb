' Shows a ranking report of sales invoices for the checked sellers, a date range and a comparison
' amount. On load, a Telerik checked drop-down list of active sellers is placed where the
' designer's cbxVendedores sits. The query button validates the filters, maps the checked items
' back to user objects, and runs ClsFacturaVta's load on a background task while the UI keeps
' pumping messages. It then binds the result to the grid. Header clicks re-sort the bound list by
' reflection, and export sends the grid to Excel. Option Compare Text makes string comparisons
' here case-insensitive, including the "VENDEDOR" role name.
Option Compare Text

Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports modEntities
Imports modFunciones
Imports modEstilos

Public Class FrmReporteRanking
    Dim Cls As New ClsFacturaVta

    Dim cbxRadVendedores As New Telerik.WinControls.UI.RadCheckedDropDownList
    Dim lstVendedores As List(Of usuario)

    Dim importeComparar As Decimal = 0
    ''' <summary>
    ''' Declared without a type, so it is Object. It is written inside the background task and read
    ''' after the wait loop, and its count() call is resolved at run time.
    ''' </summary>
    Dim consulta

    ''' <summary>
    ''' A column that is not in the grid has Index -1, so the first header click always takes the
    ''' branch that sorts ascending.
    ''' </summary>
    Dim colOrden As New DataGridViewColumn
    Dim ordenAscendente As Boolean = False

#Region "Form"

    Private Sub FrmReporteRanking_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        With cbxRadVendedores
            .FormattingEnabled = True
            .Location = cbxVendedores.Location
            .Name = "cbxRadVendedores"
            .Height = cbxVendedores.Height
            .Width = cbxVendedores.Width
            .Anchor = cbxVendedores.Anchor
            .ValueMember = "id"
            .DisplayMember = "ApeyNom"
            .DropDownSizingMode = Telerik.WinControls.UI.SizingMode.UpDownAndRightBottom
            ' Lists only active users holding the VENDEDOR role, sorted by ApeyNom. ValueMember
            ' "id" is what btnConsultar_Click matches against to find each checked user.
            .DataSource = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR") AndAlso x.activo = True).ToList.OrderBy(Function(x) x.ApeyNom).ToList
            .ShowCheckAllItems = True
            .AutoCompleteMode = AutoCompleteMode.Suggest
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(cbxRadVendedores.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains
        End With

        FuncUtiles.cbxAjustaAnchoLista(cbxRadVendedores)

        cbxRadVendedores.Visible = True
        ' The list is built in code, so it only appears once it is added to the filter panel.
        pnlFiltros.Controls.Add(cbxRadVendedores)
    End Sub

    Private Function Validaciones() As Boolean
        ErrorProvider1.Clear()
        ' Checks stop at the first failure. The date check shows a message box, while the other
        ' two mark the offending control through ErrorProvider1.
        If dtpDesde.Value > dtpHasta.Value Then
            MessageBox.Show("La fecha Desde debe ser menor a la fecha Hasta.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        'Importe
        If txtImporte.TextLength = 0 Then
            ErrorProvider1.SetError(txtImporte, "Debe ingresar un importe a comparar.")
            Return False
        End If

        'Vendedor
        If cbxRadVendedores.CheckedItems.Count = 0 Then
            ErrorProvider1.SetError(cbxRadVendedores, "Debe seleccionar al menos un vendedor.")
            Return False
        End If
        Return True
    End Function

    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        If Validaciones() Then

            Dim progressForm As New Form
            Try
                progressForm = FuncUtiles.CargarBarraDeProgreso("Procesando...")

                lstVendedores = New List(Of usuario)
                For Each t As Telerik.WinControls.UI.RadCheckedListDataItem In cbxRadVendedores.CheckedItems
                    ' This lookup does not filter on activo, so any seller with the checked id is
                    ' found; Find returns Nothing when no user matches.
                    Dim vendedor = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR")).ToList.Find(Function(u) u.id = t.Value)
                    lstVendedores.Add(vendedor)
                Next

                'Para ordenar por estos encabezados de columnas, asignamos las variables constantes
                importeComparar = txtImporte.Text
                ' The line above converts the text to Decimal implicitly. Non-numeric input throws
                ' there, and the Catch reports it.
                colMasDe.HeaderText = "Más de $ " & importeComparar
                colMenosDe.HeaderText = "Menos de $ " & importeComparar

                Dim tarea1 = New Task(Sub()
                                          Cls.lstUsuario = lstVendedores
                                          consulta = Cls.CargarFacturasReporteRanking(dtpDesde.Value, dtpHasta.Value, importeComparar)
                                      End Sub)
                tarea1.Start()
                ' Polls instead of awaiting, calling DoEvents so the progress form keeps
                ' repainting. A faulted task rethrows its AggregateException, which
                ' GetBaseException unwraps in the Catch.
                While (tarea1.Status <> TaskStatus.RanToCompletion)
                    Application.DoEvents()
                    If (tarea1.IsFaulted) Then Throw tarea1.Exception
                End While

                FuncUtiles.CerrarBarraDeProgreso(progressForm)

            Catch ex As Exception
                FuncUtiles.CerrarBarraDeProgreso(progressForm)
                MessageBox.Show(ex.GetBaseException().Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            ' The late-bound count is treated as a Boolean, so zero rows clears the grid and shows
            ' the no-results message.
            If consulta IsNot Nothing AndAlso consulta.count() Then
                dgvFacturas.DataSource = consulta
            Else
                dgvFacturas.DataSource = Nothing
                MessageBox.Show("No se encontró resultados con los criterios de búsqueda seleccionados.", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs)
        If dgvFacturas.RowCount > 0 Then
            FuncUtiles.DataGridView2Excel(dgvFacturas)
        End If
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        If dgvFacturas.RowCount > 0 Then
            FuncUtiles.DataGridView2Excel(dgvFacturas)
        End If
    End Sub

    Private Sub dgv_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvFacturas.ColumnHeaderMouseClick
        If dgvFacturas.Rows.Count > 0 Then
            ' Clicking the same header again flips the direction, and a new header starts
            ' ascending. For example, clicking "Más de" twice sorts ascending and then descending.
            If colOrden.Index = e.ColumnIndex Then
                ordenAscendente = Not ordenAscendente
            Else
                ordenAscendente = True
                colOrden = dgvFacturas.Columns(e.ColumnIndex)
            End If

            If colOrden IsNot Nothing Then
                If ordenAscendente Then
                    ' This assumes the DataSource is an IList whose items expose a property named
                    ' by the column's DataPropertyName. The sorted copy is rebound as a new list.
                    dgvFacturas.DataSource = CType(dgvFacturas.DataSource, IList).Cast(Of Object)().OrderBy(Function(o) o.GetType().GetProperty(colOrden.DataPropertyName).GetValue(o, Nothing)).ToList()
                Else
                    dgvFacturas.DataSource = CType(dgvFacturas.DataSource, IList).Cast(Of Object)().OrderByDescending(Function(o) o.GetType().GetProperty(colOrden.DataPropertyName).GetValue(o, Nothing)).ToList()
                End If
            End If
        End If
    End Sub

#End Region

End Class
