' Windows form for recalculating invoice costs in two steps: a search loads invoices for a date
' range, filtered to those without cost or not, into the shared Cls object, and a confirmed update
' then asks Cls to update costs using the same filter. The update button is enabled only after a
' search that finds invoices. The result labels report how many lines and invoices were updated or
' failed.
Imports modEntities
Imports modEstilos
Imports modFunciones

Public Class FrmActualizarCostosFacturas

    ''' <summary>
    ''' Keeps the invoice list loaded by the last search, so the update and its result message
    ''' depend on that search.
    ''' </summary>
    Private Cls As New ClsFacturaVta

    Private Sub FrmActualizarCostosFacturas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarEstilos()
        CargarControles()
    End Sub

    Private Sub CargarControles()

        ' The default range starts at what getPrimerDiaDelMes returns for the date one month
        ' before the session date, and ends at the session date.
        dtpDesde.Value = FuncUtiles.getPrimerDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy.AddMonths(-1))
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy

        Me.WindowState = FormWindowState.Normal

        ' The options carry Boolean ids, so cbxSinCosto.SelectedValue is True or False when it is
        ' passed to both the search and the update.
        Dim lstOpc As New List(Of FuncUtiles.datoBooleano)
        lstOpc.Add(New FuncUtiles.datoBooleano(True, "Sólo facturas SIN costo"))
        lstOpc.Add(New FuncUtiles.datoBooleano(False, "Todas las facturas"))

        With cbxSinCosto
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lstOpc
        End With

        ReiniciarMensajes()
        btnActualizar.Enabled = False

    End Sub

    Private Sub AdecuarEstilos()
        Me.AplicarEstilo(ClsVariablesSesion.Instancia)

        btnBuscar.Image = My.Resources.Resources.buscar
        btnActualizar.Image = My.Resources.Resources.proceso

        lblBusqueda.AplicarPropiedad("ForeColor", "ColorResaltado2")
        lblRdoBusqueda.AplicarPropiedad("ForeColor", "ColorResaltado")
        lblRdoActualizacion.AplicarPropiedad("ForeColor", "ColorResaltado")

    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        ' The button is disabled first, so it stays disabled if the search throws an exception.
        btnActualizar.Enabled = False

        Cls.CargarFacturasParaCostos(dtpDesde.Value, dtpHasta.Value, cbxSinCosto.SelectedValue)

        If Cls.lstFactura.Any Then
            lblRdoBusqueda.Text = String.Format("Se encontraron {0} facturas.", Cls.lstFactura.Count)
            lblRdoActualizacion.Text = "Presione 'Actualizar Costos' para actualizar todas las facturas."
        Else
            lblRdoBusqueda.Text = "No se encontraron facturas con el criterio de búsqueda."
            lblRdoActualizacion.Text = "Realice otra búsqueda para poder actualizar los costos."
        End If

        btnActualizar.Enabled = Cls.lstFactura.Any

    End Sub

    Private Sub ReiniciarMensajes()
        lblRdoBusqueda.Text = "Seleccione los filtros y realice una búsqueda."
        lblRdoActualizacion.Text = "Luego de realizar la búsqueda, presione 'Actualizar Costos' para iniciar el proceso."
    End Sub

    Private Sub Filtros_KeyDown(sender As Object, e As KeyEventArgs) Handles dtpDesde.KeyDown, dtpHasta.KeyDown, cbxSinCosto.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter in any filter runs the search; the handler does not read its
            ' arguments, so Nothing is passed.
            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click

        ' No is the default button, so pressing Enter does not start the update.
        If MessageBox.Show("¿Está seguro de que desea actualizar los costos de las facturas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' Keeps the button disabled after a run, so a new search is needed before updating
            ' again.
            btnActualizar.Enabled = False

            Dim _Cantidad As Integer
            Dim lstFacturasErr As New List(Of factura)
            Dim lstLineasErr As New List(Of factura_linea)

            Cls.ActualizarCostosFacturas(cbxSinCosto.SelectedValue, _Cantidad, lstFacturasErr, lstLineasErr)

            ' The label is cleared because the success and error texts below are both appended to
            ' it.
            lblRdoActualizacion.Text = ""

            If _Cantidad > 0 Then
                ' For example, with 10 invoices found, 2 failed invoices and 30 updated lines,
                ' this shows "30 lines of 8 invoices". The newline puts any error text on its own
                ' line.
                lblRdoActualizacion.Text = String.Format("Se actualizaron {0} líneas de {1} facturas.{2}",
                                                         _Cantidad,
                                                         Cls.lstFactura.Count - lstFacturasErr.Count,
                                                         vbNewLine)
            End If

            If lstLineasErr.Any Then
                lblRdoActualizacion.Text &= String.Format("No se pudieron actualizar {0} líneas de {1} facturas.",
                                                         lstLineasErr.Count,
                                                         lstFacturasErr.Count)
            End If


        End If

    End Sub

End Class
