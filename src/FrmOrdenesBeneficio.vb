Imports modEntities
Imports modFunciones

''' <summary>
''' The customer's benefit orders, shown in the tpOrdenesBeneficio tab that FrmGestionCliente embeds: search by
''' date, print, change number, observation or seller, and delete (ClsOrdenBeneficio does the work).
''' RefreshNeeded is raised when a deletion changes the customer's balance.
''' </summary>
Public Class FrmOrdenesBeneficio
    Inherits Form

    Public Event RefreshNeeded()

    Private ReadOnly Cls As New ClsOrdenBeneficio
    Public WithEvents tpOrdenesBeneficio As New TabPage With {.Name = "tpOrdenesBeneficio", .Text = "Ordenes de Beneficio"}
    Private ReadOnly pnlFiltro As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
    Private ReadOnly dtpDesde As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Private ReadOnly dtpHasta As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Private WithEvents btnBuscar As New Button With {.Text = "Buscar"}
    Private WithEvents dgvOrdenes As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False,
                                                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                                            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents cmsOrdenes As New ContextMenuStrip
    Private WithEvents btnImprimir As New ToolStripMenuItem("Imprimir")
    Private WithEvents btnModificarNro As New ToolStripMenuItem("Modificar número")
    Private WithEvents btnModificarObservacion As New ToolStripMenuItem("Modificar observación")
    Private WithEvents btnModificarVendedor As New ToolStripMenuItem("Modificar vendedor")
    Private WithEvents btnEliminar As New ToolStripMenuItem("Eliminar")

    Public Sub New(Optional cli As cliente = Nothing)
        Cls.Cliente = cli
        Text = "Ordenes de Beneficio"
        Name = "FrmOrdenesBeneficio"
        dtpDesde.Value = ClsMain.FechaHoy.AddYears(-1)
        dtpHasta.Value = ClsMain.FechaHoy
        pnlFiltro.Controls.AddRange({New Label With {.Text = "Desde", .AutoSize = True, .Margin = New Padding(3, 8, 3, 0)}, dtpDesde,
                                     New Label With {.Text = "Hasta", .AutoSize = True, .Margin = New Padding(3, 8, 3, 0)}, dtpHasta, btnBuscar})
        For Each c In {"Nro", "Fecha", "Proveedor", "Vendedor", "Importe", "Anulada", "Observación"}
            dgvOrdenes.Columns.Add("col" & c, c)
        Next
        dgvOrdenes.Columns("colImporte").DefaultCellStyle.Format = "C2"
        cmsOrdenes.Items.AddRange({btnImprimir, btnModificarNro, btnModificarObservacion, btnModificarVendedor, btnEliminar})
        dgvOrdenes.ContextMenuStrip = cmsOrdenes
        tpOrdenesBeneficio.Controls.AddRange({dgvOrdenes, pnlFiltro})
    End Sub

    ''' <summary>Lists the customer's orders of the chosen dates.</summary>
    Public Sub Iniciar()
        Cls.ObtenerOrdenesBeneficio(dtpDesde.Value, dtpHasta.Value, 0, 0, Cls.Cliente.id)
        dgvOrdenes.Rows.Clear()
        For Each f In Cls.lstOrdenesBeneficio
            Dim i = dgvOrdenes.Rows.Add(f.nro_factura, f.fecha.ToShortDateString, If(f.Proveedor Is Nothing, "", f.Proveedor.razon_social),
                                        f.Usuario.ApeyNom, f.v_TotalFactura, If(f.anulado > 0, "SI", "NO"), f.observacion)
            dgvOrdenes.Rows(i).Tag = f
        Next
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Iniciar()
    End Sub

    Private Sub cmsOrdenes_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles cmsOrdenes.Opening
        Dim hay = dgvOrdenes.CurrentRow IsNot Nothing
        For Each it As ToolStripItem In cmsOrdenes.Items
            it.Enabled = hay
        Next
        If hay Then Cls.Factura = CType(dgvOrdenes.CurrentRow.Tag, factura)
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        ClsOrdenBeneficio.ImprimirOrdenBeneficio(Cls.Factura)
    End Sub

    Private Sub btnModificarNro_Click(sender As Object, e As EventArgs) Handles btnModificarNro.Click
        If Cls.ModificarNroOrdenBeneficio() Then Iniciar()
    End Sub

    Private Sub btnModificarObservacion_Click(sender As Object, e As EventArgs) Handles btnModificarObservacion.Click
        If Cls.ModificarObservacionOrdenBeneficio() Then Iniciar()
    End Sub

    Private Sub btnModificarVendedor_Click(sender As Object, e As EventArgs) Handles btnModificarVendedor.Click
        Dim frm As New FrmIngresar("Indique el vendedor de la orden:", "Vendedor", ClsEnumerados.Instancia.lst_UsuariosSucursalActivos, "id", "ApeyNom", CStr(Cls.Factura.usuario_id))
        If frm.ShowDialog <> DialogResult.OK Then Return
        Dim anterior = Cls.Factura.Usuario
        Dim nuevo = DirectCast(frm.Tag, usuario)
        If nuevo.id = anterior.id Then Return
        If Cls.ActualizarVenderorOrdenBeneficio(nuevo, anterior) Then Iniciar()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If Cls.EliminarOrdenBeneficio() Then
            Iniciar()
            RaiseEvent RefreshNeeded()
        End If
    End Sub
End Class
