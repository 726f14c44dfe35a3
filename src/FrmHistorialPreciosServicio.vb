''' <summary>
''' Historial de precios de un servicio: las filas de servicio_precio_historico que FrmServicios guarda
''' cada vez que cambia el importe, de la más reciente a la más antigua.
''' </summary>
Public Class FrmHistorialPreciosServicio
    Inherits System.Windows.Forms.Form

    Private dgvHistorial As New DataGridView

    Public Sub New(servicio As servicio)
        Text = "Historial de precios: " & servicio.descripcion
        ClientSize = New Size(420, 320)
        StartPosition = FormStartPosition.CenterParent
        With dgvHistorial
            .Dock = DockStyle.Fill
            .ReadOnly = True
            .AllowUserToAddRows = False
            .RowHeadersVisible = False
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "fecha", .HeaderText = "Fecha"})
            .Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "importe", .HeaderText = "Importe"})
            .DataSource = TablaDB.ClsEntidadAbstract.FillListBy(Of servicio_precio_historico)(ClsVariablesSesion.Instancia.getConn, "servicio_id", servicio.id).OrderByDescending(Function(x) x.fecha).ToList
        End With
        Controls.Add(dgvHistorial)
    End Sub

End Class
