Imports modWebServices.ent_zalritix

''' <summary>Carritos (órdenes) de la tienda web: búsqueda por estado y fechas, detalle y facturación de la elegida.</summary>
Public Class FrmAdmCarritosZalritix
    Inherits Form

    ''' <summary>
    ''' Lists web store orders by status and date range, shows the items of the chosen order, and
    ''' enables invoicing only for an order not yet invoiced. A search fills Cls.lstOrder through
    ''' ClsZalritix, and the grid is bound to a projection of that list in the same order. Selecting
    ''' a row then sets Cls.Order. A derived screen reads Cls.Order in its btnFacturar_Click
    ''' override.
    ''' </summary>
    Protected Cls As New ClsZalritix
    Protected WithEvents cbxEstado As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Protected WithEvents dtpDesde As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected WithEvents dtpHasta As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected WithEvents btnBuscar As New Button With {.Text = "Buscar", .AutoSize = True}
    Protected WithEvents btnFacturar As New Button With {.Text = "Facturar", .AutoSize = True, .Enabled = False}
    Protected WithEvents dgvOrdenes As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Protected WithEvents dgvItems As New DataGridView With {.Dock = DockStyle.Bottom, .Height = 150, .ReadOnly = True, .AllowUserToAddRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    Public Sub New()
        Text = "Administrar Carritos"
        Dim filtros As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        filtros.Controls.AddRange({New Label With {.Text = "Estado", .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}, cbxEstado,
                                   New Label With {.Text = "Desde", .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}, dtpDesde,
                                   New Label With {.Text = "Hasta", .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}, dtpHasta, btnBuscar, btnFacturar})
        Controls.Add(dgvOrdenes)
        Controls.Add(dgvItems)
        Controls.Add(filtros)
        ' The data source is a list of KeyValuePair: Value is shown and Key is the status code
        ' returned by SelectedValue. The members are set before DataSource so binding uses them
        ' from the start. "30" preselects PAGO RECIBIDO.
        cbxEstado.DisplayMember = "Value"
        cbxEstado.ValueMember = "Key"
        cbxEstado.DataSource = ClsZalritix.Estados.ToList
        cbxEstado.SelectedValue = "30"
        ' The default range runs from one month back to today.
        dtpDesde.Value = Date.Today.AddMonths(-1)
        dtpHasta.Value = Date.Today
    End Sub

    Protected Overridable Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Try
            Cursor = Cursors.WaitCursor
            ' Date drops the time of day, so the search goes by calendar days only.
            Cls.BuscarOrders(CStr(cbxEstado.SelectedValue), dtpDesde.Value.Date, dtpHasta.Value.Date)
            ' A status code missing from Estados is shown as the raw code instead of throwing a
            ' KeyNotFoundException.
            dgvOrdenes.DataSource = Cls.lstOrder.Select(Function(o) New With {.Orden = o.Id, .Fecha = o.orderDate, .Cliente = o.CustomerName,
                .Estado = If(ClsZalritix.Estados.ContainsKey(o.orderStatus), ClsZalritix.Estados(o.orderStatus), o.orderStatus),
                .Total = o.orderTotal, .MedioPago = o.paymentMethod, .Comprobante = o.invoiceNumber}).ToList
            ' Refreshes Order, the invoice button and the items grid for the new list, even if the
            ' grid raises no selection event.
            dgvOrdenes_SelectionChanged(Nothing, Nothing)
        Catch ex As Exception
            MessageBox.Show("No se pudieron obtener las órdenes de la tienda web." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub dgvOrdenes_SelectionChanged(sender As Object, e As EventArgs) Handles dgvOrdenes.SelectionChanged
        ' The row index is used directly on lstOrder, because the grid rows are the projection in
        ' lstOrder's order.
        Cls.Order = If(dgvOrdenes.CurrentRow Is Nothing, Nothing, Cls.lstOrder(dgvOrdenes.CurrentRow.Index))
        ' For example, an order with status "40" (ESTADO_FACTURADA) leaves the button disabled.
        btnFacturar.Enabled = Cls.Order IsNot Nothing AndAlso Cls.Order.orderStatus <> ClsZalritix.ESTADO_FACTURADA
        ' With no order selected, the items grid is cleared by binding it to Nothing.
        dgvItems.DataSource = If(Cls.Order Is Nothing, Nothing, Cls.Order.orderItems.Select(Function(i) New With {.Producto = i.productName,
            .Cantidad = i.quantity, .Precio = i.productPrice}).ToList)
    End Sub

    ''' <summary>La facturación de la orden elegida la da la pantalla que hereda de ésta.</summary>
    Protected Overridable Sub btnFacturar_Click(sender As Object, e As EventArgs) Handles btnFacturar.Click
    End Sub
End Class
