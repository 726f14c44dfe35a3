' Lists invoices for a date range, filtered by the checked salespeople and client categories,
' shows them in a grid and totals the invoiced amount and the commissions. On load the form builds
' two checked dropdowns over the designer combos. The query button validates the filters, turns
' the checked items into entity lists, runs the query on a background task while pumping messages,
' then binds the result. The field consulta keeps the last result for the invoiced total, while
' the commission total, the Excel export and the PDF report read the grid rows. Option Compare
' Text makes string "=" tests here, such as role and period names, ignore case.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones

Public Class FrmReporteProductoRefinanciacion
    ''' <summary>
    ''' The same instance runs the query and shapes its result into the grid's data source.
    ''' </summary>
    Dim Cls As New ClsFacturaVta
    Dim cbxRadVendedores As New Telerik.WinControls.UI.RadCheckedDropDownList
    Dim cbxRadCategoria As New Telerik.WinControls.UI.RadCheckedDropDownList
    Dim lstVendedores As List(Of usuario)
    Dim lstCategoria As List(Of cliente_categoria)
    ''' <summary>
    ''' Holds the last query result, or Nothing before a query succeeds and after one fails. It is
    ''' late-bound, so Count and each item's v_TotalFactura are resolved at run time.
    ''' </summary>
    Dim consulta As Object
    Dim agruparPor As String = ""
    Dim rutaEscritorio As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    ''' <summary>
    ''' Passed to the query as the invoice type; it is "CLIENTE" unless the second constructor
    ''' overrides it.
    ''' </summary>
    Dim tipoFactura As String = "CLIENTE"

    Public Sub New()

        ' Llamada requerida por el diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Lets a caller choose the invoice type the query searches for instead of the "CLIENTE"
    ''' default.
    ''' </summary>
    Public Sub New(TipoFacturaABuscar As String)

        ' Llamada requerida por el diseñador.
        InitializeComponent()
        Me.tipoFactura = TipoFacturaABuscar
    End Sub

    ''' <summary>
    ''' Copies position, size and anchor from cbxVendedores and cbxCategoria, so each code-built
    ''' dropdown sits over its designer combo.
    ''' </summary>
    Private Sub FrmReporteRanking_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        dgvFacturas.EnableHeadersVisualStyles = False


        'Filtros conrol de vendedores
        dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHoy
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy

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
            ' Offers only active users that hold a role named "VENDEDOR", sorted by ApeyNom.
            .DataSource = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR") AndAlso x.activo).ToList().OrderBy(Function(x) x.ApeyNom).ToList()
            .ShowCheckAllItems = True ' Habilitar la opción de seleccionar todos
            .AutoCompleteMode = AutoCompleteMode.Suggest
            ' Contains mode makes typed text match anywhere in a name, not only at its start.
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(cbxRadVendedores.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains
            FuncUtiles.cbxAjustaAnchoLista(cbxRadVendedores)
            .Visible = True
        End With

        ' The dropdown is created in code, so it only appears once it is added to the panel.
        pnlFiltros.Controls.Add(cbxRadVendedores)

        'Carga la Categoria de Cliente

        Dim lstClienteCategoria As New List(Of cliente_categoria)
        ' This entry is built with only its categoria text set and goes first, ahead of the real
        ' categories sorted by vNombreCompleto.
        Dim clienteSinCategoria As New cliente_categoria
        clienteSinCategoria.categoria = "SIN CATEGORIA"
        lstClienteCategoria.Add(clienteSinCategoria)
        lstClienteCategoria.AddRange(ClsEnumerados.Instancia.lstClienteCategoria.OrderBy(Function(c) c.vNombreCompleto).ToList())

        With cbxRadCategoria
            .FormattingEnabled = True
            .Location = cbxCategoria.Location
            .Name = "cbxRadCategoria"
            .Height = cbxCategoria.Height
            .Width = cbxCategoria.Width
            .Anchor = cbxCategoria.Anchor
            .ValueMember = "id"
            .DisplayMember = "vNombreCompleto"
            .DropDownSizingMode = Telerik.WinControls.UI.SizingMode.UpDownAndRightBottom
            .DataSource = lstClienteCategoria
            .ShowCheckAllItems = True ' Habilitar la opción de seleccionar todos
            .AutoCompleteMode = AutoCompleteMode.Suggest
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(cbxRadCategoria.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains
            FuncUtiles.cbxAjustaAnchoLista(cbxRadCategoria)
            .Visible = True
        End With

        pnlFiltros.Controls.Add(cbxRadCategoria)

        ' At load consulta is still Nothing, so this only sets both labels to $0.
        CalcularTotales(consulta)
    End Sub

    ''' <summary>
    ''' Stops at the first failed check. A bad date range shows a message box, and an empty
    ''' selection puts an ErrorProvider mark on its dropdown. Clearing first removes marks left by
    ''' an earlier attempt. Equal dates pass.
    ''' </summary>
    Private Function Validaciones() As Boolean
        ErrorProvider1.Clear()

        If dtpDesde.Value > dtpHasta.Value Then
            MessageBox.Show("La fecha Desde debe ser menor a la fecha Hasta.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Verifica que al menos un vendedor esté seleccionado
        If cbxRadVendedores.CheckedItems.Count = 0 Then
            ErrorProvider1.SetError(cbxRadVendedores, "Debe seleccionar al menos un vendedor.")
            Return False
        End If

        ' Verifica que al menos una categoría esté seleccionada
        If cbxRadCategoria.CheckedItems.Count = 0 Then
            ErrorProvider1.SetError(cbxRadCategoria, "Debe seleccionar al menos una categoría.")
            Return False
        End If

        Return True
    End Function


    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        If Validaciones() Then
            Dim frm As New Form
            Dim newtask As Task
            Try

                frm = FuncUtiles.CargarBarraDeProgreso("Procesando...")
                lstVendedores = New List(Of usuario)
                For Each itm In cbxRadVendedores.CheckedItems
                    ' Looks each checked id up among all "VENDEDOR" users, active or not, and
                    ' drops ids that are not found or not positive.
                    Dim vendedor As usuario = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR")).ToList().Find(Function(u) u.id = itm.Value)
                    If vendedor IsNot Nothing AndAlso vendedor.id > 0 Then
                        lstVendedores.Add(vendedor)
                    End If
                Next

                lstCategoria = New List(Of cliente_categoria)
                For Each itm In cbxRadCategoria.CheckedItems
                    Dim categoria As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.OrderBy(Function(x) x.vNombreCompleto).ToList.Find(Function(u) u.id = itm.Value)
                    ' The "SIN CATEGORIA" entry (id 0) is not in
                    ' ClsEnumerados.Instancia.lstClienteCategoria, so it goes as it is, and the
                    ' query keeps the clients with no category.
                    If categoria IsNot Nothing AndAlso categoria.id > 0 Then
                        lstCategoria.Add(categoria)
                    ElseIf itm.Value = 0 Then
                        lstCategoria.Add(itm.DataBoundItem)
                    End If
                Next

                ' The lambda assigns the shared field consulta, which the code after the loop
                ' reads once the task ends.
                newtask = New Task(Sub() consulta = Cls.CargarFacturasProductoRefinanciacion(dtpDesde.Value, dtpHasta.Value, Nothing, 0, False, True, lstCategoria, lstVendedores, tipoFactura, Nothing))

                newtask.Start()
                ' Application.DoEvents keeps the form and the progress window repainting while the
                ' task runs. A faulted task is rethrown as an AggregateException, and the catch
                ' below shows its message.
                While Not newtask.Status = TaskStatus.RanToCompletion
                    Application.DoEvents()
                    If newtask.IsFaulted Then
                        Throw newtask.Exception
                    End If
                End While

                FuncUtiles.CerrarBarraDeProgreso(frm)

            Catch ex As Exception
                ' A failed query closes the progress form, clears the previous results and
                ' reports the error.
                FuncUtiles.CerrarBarraDeProgreso(frm)
                consulta = Nothing
                dgvFacturas.DataSource = Nothing
                MessageBox.Show("Error al realizar la consulta: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CalcularTotales(consulta)
                Exit Sub
            End Try
            ' An empty result only shows a message, and the grid is not rebound.
            If consulta IsNot Nothing AndAlso consulta.Count > 0 Then
                dgvFacturas.DataSource = Cls.FacturasProductoRefinanciacionSource(dgvFacturas, consulta)
            Else
                MessageBox.Show("No se encontró resultados con los criterios de búsqueda seleccionados.", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        ' Runs after every click, even when validation fails, so the labels follow the current
        ' consulta and grid.
        CalcularTotales(consulta)
    End Sub


    'CONFIGURACION DEL BOTON EXCEL PARA LOS REPORTES
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ' Excel export runs only when the grid has rows.
        If dgvFacturas.RowCount > 0 Then
            FuncUtiles.DataGridView2Excel(dgvFacturas)
        End If
    End Sub

    Private Sub btnExportarPDF_Click(sender As Object, e As EventArgs) Handles btnExportarPDF.Click
        If dgvFacturas.RowCount > 0 Then
            GenerarReporte(dgvFacturas)
        End If
    End Sub
    ''' <summary>
    ''' Turns the grid rows into dictionaries, loads them into the commissions report and opens the
    ''' viewer as a child of the session's MDI form.
    ''' </summary>
    Public Sub GenerarReporte(dataGridView As DataGridView)
        ' Obtener los datos del DataGridView
        Dim datos As List(Of Dictionary(Of String, String)) = ObtenerDatosDesdeDataGridView(dataGridView)

        ' Crear una instancia del reporte de comisiones
        Dim reporte As New modReportes.rptComisionesDeVentas()
        reporte.CargarDatos(datos)

        ' Configurar y mostrar el FrmConsultaReports con el reporte manejado por rptComisionesDeVentas
        Dim viewer As New modReportes.FrmConsultaReports()
        viewer.ReportViewer1.Report = reporte
        viewer.ReportViewer1.RefreshReport()
        viewer.MdiParent = modEntities.ClsVariablesSesion.Instancia.GetMDI
        viewer.Show()
    End Sub

    ''' <summary>
    ''' Each row other than the new-row placeholder becomes a dictionary keyed by column Name, not
    ''' header text. An empty cell gives Nothing through the ?. operator.
    ''' </summary>
    Public Function ObtenerDatosDesdeDataGridView(dataGridView As DataGridView) As List(Of Dictionary(Of String, String))
        Dim datos As New List(Of Dictionary(Of String, String))()

        ' Iterar sobre las filas del DataGridView
        For Each row As DataGridViewRow In dataGridView.Rows
            If Not row.IsNewRow Then ' Evitar la última fila vacía
                Dim filaDatos As New Dictionary(Of String, String)()

                For Each column As DataGridViewColumn In dataGridView.Columns
                    ' Agregar el nombre y valor de la celda al diccionario
                    filaDatos(column.Name) = row.Cells(column.Name).Value?.ToString()
                Next

                ' Agregar la fila de datos a la lista
                datos.Add(filaDatos)
            End If
        Next

        Return datos
    End Function

    ''' <summary>
    ''' The menu item is enabled only when the grid has rows.
    ''' </summary>
    Private Sub cmsComision_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsComision.Opening
        btnModificarComision.Enabled = False
        If dgvFacturas.Rows.Count > 0 Then
            btnModificarComision.Enabled = True
        End If
    End Sub

    Private Sub btnModificarComision_Click(sender As Object, e As EventArgs) Handles btnModificarComision.Click
        ' Only commissions with periodo "SEMANAL" are offered. The tuple's fourth item is the
        ' commission itself, and the picker hands the chosen one back through its Tag.
        Dim lst As List(Of (String, String, String, comision)) = ClsEnumerados.Instancia.lstComision.FindAll(Function(x) x.periodo = "SEMANAL").Select(Function(c) (c.periodo, c.nombre, c.v_TipoValor, c)).ToList
        Dim g As New FrmGrillaConBuscador(lst, "Comisiones", False, False)
        Dim frm As Form = g
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        g = frm
        If g.ShowDialog = DialogResult.OK Then
            Dim c As New comision
            c = g.Tag

            If dgvFacturas.CurrentRow IsNot Nothing Then
                ' For example, porcentaje 5 on a row whose total is 20000 writes "5%" and 5 *
                ' 20000 / 100 = 1000, formatted with {0:C2} under the current culture. Only the
                ' current row changes, and the total labels are not recalculated here.
                dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(vPorcComision.Index).Value = c.porcentaje & "%"

                ' The local variable shadows the column field of the same name, which is why Me.
                ' is needed to reach the column.
                Dim v_TotalFactura As Object = dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(Me.v_TotalFactura.Index).Value
                Dim valorComision As String = String.Format("{0:C2}", ((c.porcentaje * v_TotalFactura) / 100))
                dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(vValorComision.Index).Value = valorComision
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets both labels to $0 first, so they show zero whenever the grid is empty or no result
    ''' exists.
    ''' </summary>
    Private Sub CalcularTotales(lstFact As Object)
        lblTotalFacturado.Text = "Total Facturado: $0"
        lblTotalComision.Text = "Total Comisiones: $0"

        ' The invoiced total sums v_TotalFactura from the result list. The commission total sums
        ' the grid's vValorComision cells, so commissions edited through the menu count the next
        ' time this runs.
        If dgvFacturas.Rows.Count > 0 AndAlso lstFact IsNot Nothing Then
            Dim totalFactura As Decimal = 0
            For Each f In lstFact
                totalFactura += CDec(f.v_TotalFactura)
            Next

            lblTotalFacturado.Text = "Total Facturado: " & String.Format("{0:C2}", totalFactura)

            Dim historialData = ObtenerDatosDesdeDataGridView(dgvFacturas)
            Dim totalComision As Decimal = historialData.Sum(Function(c) CDec(c("vValorComision")))

            lblTotalComision.Text = "Total Comisiones: " & String.Format("{0:C2}", totalComision)
        End If
    End Sub

End Class
