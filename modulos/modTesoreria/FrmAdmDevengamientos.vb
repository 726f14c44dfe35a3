Imports modEntities

''' <summary>
''' Los devengamientos (corridas de facturación masiva, facturación de pedidos, generación de recibos) de los
''' tipos dados: se buscan por fecha, se elige uno y se listan sus comprobantes en dgvImpresion para imprimir.
''' </summary>
Public Class FrmAdmDevengamientos
    Inherits Form

    ''' <summary>Una fila de comprobante a imprimir.</summary>
    Public Class FilaImpresion
        Public Property Fecha As Date
        Public Property Comprobante As String
        Public Property Cliente As String
        Public Property Total As Decimal
        <ComponentModel.Browsable(False)> Public Property factura As factura
        <ComponentModel.Browsable(False)> Public Property recibo As recibo
    End Class

    ''' <summary>
    ''' Holds lstFacturas and lstRecibos, which are replaced on every selection in
    ''' dgvDevengamientos.
    ''' </summary>
    Protected clsDev As New ClsDevengamientos
    Protected cbxProceso As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Protected dtpDesde As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected dtpHasta As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected WithEvents btnBuscar As New Button With {.Text = "Buscar"}
    Protected WithEvents dgvDevengamientos As New DataGridView With {.Dock = DockStyle.Top, .Height = 150, .ReadOnly = True, .AllowUserToAddRows = False,
                                                                      .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                                                      .AutoGenerateColumns = False, .RowHeadersVisible = False}
    ''' <summary>
    ''' Columns here are generated from the public, browsable properties of FilaImpresion.
    ''' </summary>
    Protected dgvImpresion As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                     .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False,
                                                     .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' Stays hidden until F4 is pressed, and then searches dgvImpresion.
    ''' </summary>
    Protected GridFinder1 As New modFunciones.GridFinder With {.Dock = DockStyle.Top, .Visible = False}
    Protected WithEvents btnImprimir As New Button With {.Text = "Imprimir seleccionados", .AutoSize = True}
    Protected WithEvents btnImprimirRecOP As New Button With {.Text = "Imprimir todos", .AutoSize = True}
    Protected WithEvents btnCancelar As New Button With {.Text = "Salir"}

    ''' <summary>
    ''' With an empty list the combo has no selection, so cbxProceso.Text is "" when searching.
    ''' Desde starts one month before the session's current date; Hasta keeps the picker's default
    ''' date.
    ''' </summary>
    Public Sub New(lstTipoDevengamiento As List(Of String))
        Text = "Devengamientos"
        Size = New Size(820, 560)
        KeyPreview = True
        cbxProceso.Items.AddRange(lstTipoDevengamiento.ToArray)
        If cbxProceso.Items.Count > 0 Then cbxProceso.SelectedIndex = 0
        dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHoy.AddMonths(-1)
        dgvDevengamientos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "fechahora", .HeaderText = "Fecha", .Width = 150})
        dgvDevengamientos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "tipo", .HeaderText = "Tipo", .Width = 200})
        dgvDevengamientos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "id", .HeaderText = "Nº", .Width = 80})
        GridFinder1.Grilla = dgvImpresion
        Dim filtros As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        filtros.Controls.AddRange({New Label With {.Text = "Proceso", .AutoSize = True}, cbxProceso, New Label With {.Text = "Desde", .AutoSize = True}, dtpDesde,
                                   New Label With {.Text = "Hasta", .AutoSize = True}, dtpHasta, btnBuscar})
        Dim botones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        botones.Controls.AddRange({btnImprimir, btnImprimirRecOP, btnCancelar})
        ' Docking is laid out from the last control in the collection back to the first. botones
        ' takes the bottom, filtros the top, and dgvDevengamientos and GridFinder1 stack under it;
        ' dgvImpresion, listed first, fills what is left. Reordering this array changes the
        ' layout.
        Controls.AddRange({dgvImpresion, GridFinder1, dgvDevengamientos, filtros, botones})
        ' KeyPreview lets this handler see Escape and F4 even while a grid has focus.
        AddHandler KeyDown, AddressOf FrmAdmDevengamientos_KeyDown
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Clears the comprobantes of the previous devengamiento so that they don't stay listed
        ' beside a new result.
        dgvImpresion.DataSource = Nothing
        ' Hasta is widened to the last second of its day. For example, 10/03 becomes 10/03 00:00
        ' plus 1 day minus 1 s, which is 10/03 23:59:59, so the whole day is included. Desde is
        ' taken at midnight.
        dgvDevengamientos.DataSource = clsDev.BuscarDevengamientos(dtpDesde.Value.Date, dtpHasta.Value.Date.AddDays(1).AddSeconds(-1), cbxProceso.Text)
    End Sub

    Private Sub dgvDevengamientos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvDevengamientos.SelectionChanged
        ' With an empty grid CurrentRow is Nothing, the ?. yields Nothing, and the handler exits.
        Dim dev = TryCast(dgvDevengamientos.CurrentRow?.DataBoundItem, devengamiento)
        If dev Is Nothing Then Exit Sub
        clsDev.CargarComprobantes(dev)
        ' Facturas are listed first, then recibos. Only factura rows get a Cliente. The
        ' Comprobante text joins the comprobante type and number.
        Dim filas = clsDev.lstFacturas.Select(Function(f) New FilaImpresion With {.Fecha = f.fecha, .Comprobante = f.v_TipoComprobante & " " & f.nro_factura,
                                                                                    .Cliente = f.Entidad.ApeyNom, .Total = f.v_TotalFactura, .factura = f}).ToList
        filas.AddRange(clsDev.lstRecibos.Select(Function(r) New FilaImpresion With {.Fecha = r.fecha, .Comprobante = "RECIBO " & r.nro_recibo,
                                                                                      .Total = r.v_total, .recibo = r}))
        ' Binding a new list regenerates the columns from FilaImpresion.
        dgvImpresion.DataSource = filas
    End Sub

    Protected Overridable Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
    End Sub

    Protected Overridable Sub btnImprimirRecOP_Click(sender As Object, e As EventArgs) Handles btnImprimirRecOP.Click
    End Sub

    Protected Overridable Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    Protected Overridable Sub FrmAdmDevengamientos_KeyDown(sender As Object, e As KeyEventArgs)
        ' F4 only shows the finder; nothing here hides it again.
        If e.KeyCode = Keys.Escape Then Close()
        If e.KeyCode = Keys.F4 Then GridFinder1.Visible = True
    End Sub
End Class
