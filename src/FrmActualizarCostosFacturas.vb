' Lets the user choose a date range and whether to limit the search to invoices without cost,
' loads matching invoices into the form-wide ClsFacturaVta instance, then runs a cost update over
' that same loaded set. A search must come first: the update button starts disabled, is enabled
' only when the last search found invoices, and is disabled again once an update runs. The result
' labels are reset on load and rewritten by each search and update.
Imports System.Windows.Forms
Imports modEntidad
Imports modEntities
Imports modFunciones.FuncUtiles

Public Class FrmActualizarCostosFacturas
    ''' <summary>
    ''' Shared by search and update, so the update works on whatever lstFactura the latest search
    ''' left here.
    ''' </summary>
    Private Cls As New ClsFacturaVta
    Private Sub FrmActualizarCostosFacturas_Load(sender As Object, e As EventArgs) Handles Me.Load
        AdecuarEstilos()
        CargarControles()
    End Sub
    Private Sub CargarControles()
        ' Passes the session date moved back one month to getPrimerDiaDelMes; the end date
        ' defaults to the session date itself.
        dtpDesde.Value = getPrimerDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy.AddMonths(-1))
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
        Me.WindowState = FormWindowState.Normal

        ' The True entry is listed first, so it is the initial selection, and SelectedValue hands
        ' this Boolean to both search and update.
        Dim lstConCostos As New List(Of datoBooleano)
        lstConCostos.Add(New datoBooleano(True, "Sólo facturas SIN costo"))
        lstConCostos.Add(New datoBooleano(False, "Todas las facturas"))
        With cbxSinCosto
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lstConCostos
        End With

        ReiniciarMensajes()
        btnActualizar.Enabled = False
    End Sub
    Private Sub AdecuarEstilos()
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        btnBuscar.Image = My.Resources.Resources.buscar
        btnActualizar.Image = My.Resources.Resources.proceso
        modEstilos.ClsEstilo.AplicarPropiedad(lblBusqueda, "ForeColor", "ColorResaltado2")
        modEstilos.ClsEstilo.AplicarPropiedad(lblRdoBusqueda, "ForeColor", "ColorResaltado")
        modEstilos.ClsEstilo.AplicarPropiedad(lblRdoActualizacion, "ForeColor", "ColorResaltado")
    End Sub
    Private Sub ReiniciarMensajes()
        lblRdoBusqueda.Text = "Seleccione los filtros y realice una búsqueda."
        lblRdoActualizacion.Text = "Luego de realizar la búsqueda, presione 'Actualizar Costos' para iniciar el proceso."
    End Sub
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        btnActualizar.Enabled = False
        Cls.CargarFacturasParaCostos(dtpDesde.Value, dtpHasta.Value, cbxSinCosto.SelectedValue)
        If Cls.lstFactura.Any Then
            lblRdoBusqueda.Text = $"Se encontraron {Cls.lstFactura.Count} facturas."
            lblRdoActualizacion.Text = "Presione 'Actualizar Costos' para actualizar todas las facturas."
        Else
            lblRdoBusqueda.Text = "No se encontraron facturas con el criterio de búsqueda."
            lblRdoActualizacion.Text = "Realice otra búsqueda para poder actualizar los costos."
        End If
        ' Tied to the search result, so an empty search leaves the update unreachable.
        btnActualizar.Enabled = Cls.lstFactura.Any
    End Sub
    Private Sub Filtros_KeyDown(sender As Object, e As KeyEventArgs) Handles cbxSinCosto.KeyDown, dtpDesde.KeyDown, dtpHasta.KeyDown
        ' The search handler ignores its arguments, so passing Nothing is enough.
        If e.KeyCode = Keys.Enter Then btnBuscar_Click(Nothing, Nothing)
    End Sub
    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        If MessageBox.Show("¿Está seguro de que desea actualizar los costos de las facturas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' Never re-enabled here; a new search is required before running another update.
            btnActualizar.Enabled = False

            Dim CantLineasOk As Integer
            Dim lstFacturasOk As New List(Of factura)
            Dim lstLineasError As New List(Of factura_linea)
            Cls.ActualizarCostosFacturas(cbxSinCosto.SelectedValue, CantLineasOk, lstFacturasOk, lstLineasError)

            ' Cleared first so the error text can be appended; if neither branch applies the label
            ' stays empty.
            lblRdoActualizacion.Text = ""
            If CantLineasOk > 0 Then
                ' The invoice count is the search total minus lstFacturasOk.Count, e.g. 10 found
                ' and 2 in that list reports 8; the trailing CR LF puts any error line below.
                lblRdoActualizacion.Text = $"Se actualizaron {CantLineasOk} líneas de {Cls.lstFactura.Count - lstFacturasOk.Count} facturas.{vbCr & vbLf}"
            End If
            If lstLineasError.Any Then
                lblRdoActualizacion.Text &= $"No se pudieron actualizar {lstLineasError.Count} líneas de {lstFacturasOk.Count} facturas."
            End If
        End If
    End Sub
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
