' Builds a report of invoices by product refinancing for a date range, the sellers picked and the
' client categories picked, and shows the commission on each row. Load replaces two designer
' combos with checked Telerik drop-downs and fills them. Consultar validates the filters, rebuilds
' the seller and category lists from the checked items, and runs the query on a background task
' into the shared field consulta. The grid is then bound, CalcularTotales refreshes the labels,
' and the grid feeds the Excel export, the PDF report and per-row commission edits. With Option
' Compare Text, string "=" tests such as the role "VENDEDOR" or period "SEMANAL" ignore letter
' case.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modReportes
Imports Telerik.WinControls.UI

Public Class FrmReporteProductoRefinanciacion
    Dim Cls As New ClsFacturaVta
    ''' <summary>
    ''' Both checked drop-downs are made in code and placed over the designer combos cbxVendedores
    ''' and cbxCategoria, copying their location, size and anchor.
    ''' </summary>
    Dim cbxRadVendedores As New RadCheckedDropDownList
    Dim cbxRadCategoria As New RadCheckedDropDownList


    ''' <summary>
    ''' Filled from the checked items on each Consultar and passed to the query; Load does not use
    ''' these fields.
    ''' </summary>
    Dim lstVendedores As List(Of usuario)
    Dim lstCategoria As List(Of cliente_categoria)

    ''' <summary>
    ''' Untyped, so Count and v_TotalFactura on it are resolved at run time. It stays Nothing until
    ''' the first query, and the totals then read as zero.
    ''' </summary>
    Dim consulta
    Dim agruparPor As String = "" ' Variable para determinar si se debe agrupar por Fecha o por Cliente
    Dim rutaEscritorio As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    ''' <summary>
    ''' Passed as the last filter to the query; the constructor that takes a parameter replaces the
    ''' "CLIENTE" default.
    ''' </summary>
    Dim tipoFactura As String = "CLIENTE"

    Public Sub New() ' Constructor sin parámetros
        InitializeComponent()
    End Sub

    Public Sub New(TipoFacturaABuscar As String)
        InitializeComponent()
        tipoFactura = TipoFacturaABuscar
    End Sub

    Private Sub FrmReporteRanking_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' Set DataGridView properties
        dgvFacturas.EnableHeadersVisualStyles = False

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
            .DropDownSizingMode = SizingMode.UpDownAndRightBottom
            ' Only active users with the VENDEDOR role are listed, sorted by ApeyNom.
            .DataSource = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR") AndAlso x.activo).ToList.OrderBy(Of String)(Function(x) x.ApeyNom).ToList
            .ShowCheckAllItems = True

            .AutoCompleteMode = AutoCompleteMode.Suggest
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(Me.cbxRadVendedores.DropDownListElement)
            Me.cbxRadVendedores.DropDownListElement.AutoCompleteSuggest.SuggestMode = SuggestMode.Contains ' Para que muestre 1. el que es igual a lo ingresado, 2. el que comienza con lo ingresado, 3. el que contiene lo ingresado
            cbxAjustaAnchoLista(Me.cbxRadVendedores)

            .Visible = True

            pnlFiltros.Controls.Add(cbxRadVendedores)
        End With
        ' This local list shadows the field of the same name and serves only as the drop-down
        ' source.
        Dim lstCategoria As New List(Of cliente_categoria)
        Dim CategoriaVacia As New cliente_categoria
        CategoriaVacia.categoria = "SIN CATEGORIA"
        lstCategoria.Add(CategoriaVacia)
        lstCategoria.AddRange(ClsEnumerados.Instancia.lstClienteCategoria.OrderBy(Function(c) c.vNombreCompleto).ToList)

        With cbxRadCategoria
            .FormattingEnabled = True
            .Location = cbxCategoria.Location
            .Name = "cbxRadCategoria"
            .Height = cbxCategoria.Height
            .Width = cbxCategoria.Width
            .Anchor = cbxCategoria.Anchor
            .ValueMember = "id"
            .DisplayMember = "vNombreCompleto"
            .DropDownSizingMode = SizingMode.UpDownAndRightBottom
            .DataSource = lstCategoria
            .ShowCheckAllItems = True

            .AutoCompleteMode = AutoCompleteMode.Suggest
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(Me.cbxRadCategoria.DropDownListElement)
            Me.cbxRadCategoria.DropDownListElement.AutoCompleteSuggest.SuggestMode = SuggestMode.Contains ' Para que muestre 1. el que es igual a lo ingresado, 2. el que comienza con lo ingresado, 3. el que contiene lo ingresado
            cbxAjustaAnchoLista(Me.cbxRadCategoria)

            .Visible = True
            pnlFiltros.Controls.Add(cbxRadCategoria)
        End With

        ' consulta is still Nothing here, so this only resets both labels to $0.
        CalcularTotales(consulta)

    End Sub

    Private Function Validaciones() As Boolean
        ErrorProvider1.Clear()
        ' Equal dates pass, which allows the default single-day range of today.
        If dtpDesde.Value > dtpHasta.Value Then
            MessageBox.Show("La fecha Desde debe ser menor a la fecha Hasta.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            If cbxRadVendedores.CheckedItems.Count = 0 Then
                ErrorProvider1.SetError(cbxRadVendedores, "Debe seleccionar al menos un vendedor.")
                Return False
            ElseIf cbxRadCategoria.CheckedItems.Count = 0 Then
                ErrorProvider1.SetError(cbxRadCategoria, "Debe seleccionar al menos una categoría.")
                Return False
            Else
                Return True
            End If
        End If

    End Function


    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        If Validaciones() Then

            Dim frmProgress As New Form
            Try
                frmProgress = CargarBarraDeProgreso("Procesando...")

                ' Crear una nueva lista de usuarios basada en lo seleccionado por el usuario
                lstVendedores = New List(Of usuario)
                For Each vItem In cbxRadVendedores.CheckedItems
                    ' This lookup does not check the activo flag. Ids not found, or not above
                    ' zero, are dropped from the filter.
                    Dim vendedor = ClsEnumerados.Instancia.lst_Usuario.Where(Function(x) x.lst_UsuarioRol.Exists(Function(ur) ur.Rol.nombre = "VENDEDOR")).ToList.Find(Function(u) u.id = vItem.Value)
                    If vendedor IsNot Nothing AndAlso vendedor.id > 0 Then
                        lstVendedores.Add(vendedor)
                    End If
                Next
                lstCategoria = New List(Of cliente_categoria)
                For Each cItem In cbxRadCategoria.CheckedItems
                    Dim cat As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.OrderBy(Function(x) x.vNombreCompleto).ToList.Find(Function(u) u.id = cItem.Value)
                    ' Items are looked up again in lstClienteCategoria and only ids above zero are
                    ' taken from there. The SIN CATEGORIA entry built in Load (id 0) goes as it is,
                    ' so that the query keeps the clients with no category.
                    If cat IsNot Nothing AndAlso cat.id > 0 Then
                        lstCategoria.Add(cat)
                    ElseIf cItem.Value = 0 Then
                        lstCategoria.Add(cItem.DataBoundItem)
                    End If
                Next

                ' The query runs off the UI thread. The UI thread keeps pumping messages with
                ' DoEvents so the progress form still repaints.
                Dim tarea As New Task(
                    Sub()
                        consulta = Cls.CargarFacturasProductoRefinanciacion(dtpDesde.Value,
                                                                            dtpHasta.Value,
                                                                            Nothing,
                                                                            0,
                                                                            False, True, lstCategoria, lstVendedores, tipoFactura, Nothing)
                    End Sub
                )

                tarea.Start()

                Do While tarea.Status <> TaskStatus.RanToCompletion
                    Application.DoEvents()
                    ' A faulted task surfaces as an AggregateException, which is why the handler
                    ' shows GetBaseException's message.
                    If tarea.IsFaulted Then Throw tarea.Exception
                Loop

                CerrarBarraDeProgreso(frmProgress)

            Catch ex As Exception
                ' The exception is shown and the code after the Try is skipped, so the previous
                ' results stay as they were.
                CerrarBarraDeProgreso(frmProgress)
                MessageBox.Show(ex.GetBaseException().Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            ' An empty or missing result unbinds the grid, so no rows from an earlier query stay
            ' visible.
            If consulta IsNot Nothing AndAlso consulta.Count > 0 Then
                dgvFacturas.DataSource = Cls.FacturasProductoRefinanciacionSource(dgvFacturas, consulta)
            Else
                dgvFacturas.DataSource = Nothing
                MessageBox.Show("No se encontró resultados con los criterios de búsqueda seleccionados.", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        ' This also runs when validation fails, so the labels are rebuilt from whatever consulta
        ' already holds.
        CalcularTotales(consulta)


    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ' Both exports do nothing on an empty grid.
        If dgvFacturas.RowCount > 0 Then
            DataGridView2Excel(Me.dgvFacturas)
        End If
    End Sub

    Private Sub btnExportarPDF_Click(sender As Object, e As EventArgs) Handles btnExportarPDF.Click
        If dgvFacturas.RowCount > 0 Then
            GenerarReporte(dgvFacturas)
        End If
    End Sub

    ''' <summary>
    ''' The rows are read as dictionaries keyed by column Name and loaded into
    ''' rptComisionesDeVentas. The result opens in a viewer form as a child of the session's MDI
    ''' window.
    ''' </summary>
    Public Sub GenerarReporte(dataGridView As DataGridView)
        ' Obtener los datos desde el DataGridView
        Dim datos As List(Of Dictionary(Of String, String)) = ObtenerDatosDesdeDataGridView(dataGridView)

        ' Crear instancia del reporte
        Dim reporte As New rptComisionesDeVentas

        ' Llamar al método para cargar datos
        reporte.CargarDatos(datos)
        Dim frmRepo As New FrmConsultaReports

        ' Visualizar el reporte
        frmRepo.ReportViewer1.Report = reporte

        frmRepo.ReportViewer1.RefreshReport()
        frmRepo.MdiParent = ClsVariablesSesion.Instancia.GetMDI
        frmRepo.Show()

    End Sub

    ' Función para obtener datos desde el DataGridView
    Public Function ObtenerDatosDesdeDataGridView(ByVal dataGridView As DataGridView) As List(Of Dictionary(Of String, String))
        Dim datos As New List(Of Dictionary(Of String, String))

        ' Iterar sobre cada fila del DataGridView
        For Each row As DataGridViewRow In dataGridView.Rows
            ' The new-row placeholder is skipped so it doesn't add an empty record.
            If Not row.IsNewRow Then
                Dim rowData As New Dictionary(Of String, String)
                For Each column As DataGridViewColumn In dataGridView.Columns
                    ' Agregar datos de cada columna al diccionario
                    rowData(column.Name) = row.Cells(column.Name).Value?.ToString()
                Next
                datos.Add(rowData)
            End If
        Next

        Return datos
    End Function

    Private Sub cmsComision_Opening(sender As Object, e As CancelEventArgs) Handles cmsComision.Opening
        btnModificarComision.Enabled = False
        ' The menu item is enabled only while the grid has rows.
        If dgvFacturas.Rows.Count > 0 Then btnModificarComision.Enabled = True
    End Sub

    Private Sub btnModificarComision_Click(sender As Object, e As EventArgs) Handles btnModificarComision.Click

        ' Only commissions whose period is SEMANAL are offered, shown as anonymous rows that carry
        ' the commission itself in Objeto.
        Dim lstComision = ClsEnumerados.Instancia.lstComision.FindAll(Function(x) x.periodo = "SEMANAL").Select(Function(c) New With {.Periodo = c.periodo, .Descripcion = c.nombre, .Valor = c.v_TipoValor, .Objeto = c}).ToList
        Dim grilla As New FrmGrillaConBuscador(lstComision, "Comisiones", False, False)
        ClsEstilo.AplicarEstilo(grilla, ClsVariablesSesion.Instancia)

        If grilla.ShowDialog() = DialogResult.OK Then
            Dim editItem As New comision
            ' The picker hands back the chosen commission through its Tag.
            editItem = grilla.Tag

            If dgvFacturas.CurrentRow IsNot Nothing Then
                ' Only the current row's cells change; consulta is untouched, so the invoiced
                ' total keeps its value.
                dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(vPorcComision.Index).Value = editItem.porcentaje & "%"

                Dim total As Object = dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(v_TotalFactura.Index).Value
                ' For example, porcentaje 5 on a total of 2000 gives 5 * 2000 / 100 = 100, written
                ' as currency with two decimals.
                Dim valorComision As String = $"{editItem.porcentaje * total / 100:C2}"
                dgvFacturas.Rows(dgvFacturas.CurrentRow.Index).Cells(vValorComision.Index).Value = valorComision

            End If
        End If
    End Sub

    ''' <summary>
    ''' The invoiced total is summed from the query result, but the commission total is summed from
    ''' the grid cells, so commissions edited by hand count in it. Both labels are recomputed only
    ''' on Load and after Consultar.
    ''' </summary>
    Private Sub CalcularTotales(lstFact)
        ' Limpiar el total actual de facturación y comisión
        lblTotalFacturado.Text = "Total Facturado: $0"
        lblTotalComision.Text = "Total Comisiones: $0"
        Dim totalFacturado As Decimal
        Dim totalComision As Decimal


        ' Calcular el total de facturación y comisión
        If dgvFacturas.Rows.Count > 0 AndAlso lstFact IsNot Nothing Then
            ' Obtener el total facturado
            totalFacturado = 0
            For Each item In lstFact
                ' Each result item's v_TotalFactura is converted to Decimal and added. Two
                ' invoices of 1500 and 500 show as 2000 in currency format.
                totalFacturado += CDec(item.v_TotalFactura)
            Next

            lblTotalFacturado.Text = $"Total Facturado: {totalFacturado.ToString("C2")}"

            Dim lstFiltrada = ObtenerDatosDesdeDataGridView(dgvFacturas)
            'Calcular el total de comisión de la dgv, sumando cada valor de comisión
            totalComision = lstFiltrada.Sum(Function(c) CDec(c("vValorComision")))

            lblTotalComision.Text = $"Total Comisiones: {totalComision.ToString("C2")}"
        End If
    End Sub
End Class
