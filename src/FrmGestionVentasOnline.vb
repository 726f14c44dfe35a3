' Lists online shopping carts filtered by state, client name and date range, shows the lines of
' the selected cart, and lets the user reject it, move it to another state, or print or mail its
' invoice. A constructor fixes the start date (and may restrict the state list), then Load fills
' the state combo and calls listarCarritos, which loads ClsVO.lst_Carrito and binds the
' date-filtered rows. Selecting a row stores the cart in ClsVO.Carrito and its invoice in
' ClsFV.Factura, and the context-menu actions read those. Each state change runs inside a ClsVO
' transaction and reloads the grid on success. Option Compare Text makes every string comparison
' here case-insensitive, including the Select Case on combo labels and the state-column checks.
Option Compare Text

Imports modVentas.modVentas
Imports modEntities.ClsVariablesSesion
Imports modEntities.ClsMain
Imports modEntities.ClsEnumerados
Imports modFunciones.modInterface
Imports modVentas.ClsFacturaVta


Public Class FrmGestionVentasOnline
    ''' <summary>
    ''' Holds the selected cart, the loaded cart list and the open transaction shared by the reject
    ''' and change-state actions.
    ''' </summary>
    Dim ClsVO As New ClsVentasOnline
    ''' <summary>
    ''' Keeps the invoice of the last selected cart that had one; the print and mail actions use it.
    ''' </summary>
    Protected ClsFV As New ClsFacturaVta
    ''' <summary>
    ''' Start of the date range, fixed by whichever constructor ran and copied into dtpDesde on
    ''' Load.
    ''' </summary>
    Dim fechaIni As Date
    Dim lst_estados As New List(Of String)

    ''' <summary>
    ''' Text values compared with the state column of the cart grid and passed as the state filter
    ''' when querying carts.
    ''' </summary>
    Dim EN_CURSO As String = "EN CURSO"
    Dim PENDIENTE As String = "PENDIENTE"
    Dim PAGADO As String = "PAGADO"
    Dim RECHAZADO As String = "RECHAZADO"
    Dim CANCELADO As String = "CANCELADO"
    Dim PENDIENTE_PAGO As String = "PENDIENTE_PAGO"
    Dim EN_PROCESO As String = "EN_PROCESO"
    Dim FACTURADO As String = "FACTURADO"
    Dim FINALIZADO As String = "FINALIZADO"

    Public Sub New()
        InitializeComponent()
        ' Day -1 of the current month falls two days before the month starts: for any date in
        ' March, the result is the day before the last day of February.
        fechaIni = DateSerial(ClsVariablesSesion.Instancia.FechaHoy.Year, ClsVariablesSesion.Instancia.FechaHoy.Month, -1)
    End Sub
    Public Sub New(FechaInicio As Date)
        InitializeComponent()
        fechaIni = FechaInicio
    End Sub

    Public Sub New(estado As String)
        InitializeComponent()
        ' The start date is the earliest FACTURADO cart. With none, the default start date is used.
        Dim lstFacturados = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", Nothing, FACTURADO)
        If lstFacturados IsNot Nothing AndAlso lstFacturados.Any() Then
            fechaIni = lstFacturados.Min(Function(x) x.fechahora)
        Else
            fechaIni = DateSerial(ClsVariablesSesion.Instancia.FechaHoy.Year, ClsVariablesSesion.Instancia.FechaHoy.Month, -1)
        End If
        dtpDesde.Value = fechaIni
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
        ' Adds one entry per matching state type, each carrying the same tipo text.
        lst_estados.AddRange( _
         ClsEnumerados.Instancia.lst_CarritoEstadoTipo.FindAll(Function(x) x.tipo = estado).Select(Function(x) x.tipo).ToList)
        cbxMostrar.ComboBox.DataSource = lst_estados
        cbxMostrar.SelectedIndex = 0
    End Sub


    Private Sub FrmGestionVentasOnline_Load(sender As Object, e As EventArgs) Handles Me.Load
        dgvCarritos.AutoGenerateColumns = False
        dgvCarritoLinea.AutoGenerateColumns = False
        ' Repeats the date setup so the default constructors, which only set fechaIni, also get
        ' their range.
        dtpDesde.Value = fechaIni
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
        If lst_estados.Count = 0 Then
            lst_estados.Add("Todos")
            lst_estados.AddRange( _
             ClsEnumerados.Instancia.lst_CarritoEstadoTipo.Select(Function(x) x.tipo).ToList)
            ' "Sin Stock" is removed from the full list, so it cannot be chosen as a filter.
            lst_estados.Remove("Sin Stock")
        End If
        cbxMostrar.ComboBox.DataSource = lst_estados
        cbxMostrar.SelectedIndex = 0
        ' The first query runs only after the combo is bound, because listarCarritos branches on
        ' its selected label.
        listarCarritos()
    End Sub

    Private Sub dgvCarritos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCarritos.SelectionChanged
        If dgvCarritos.CurrentRow IsNot Nothing Then
            ' ClsFV.Factura is replaced only when the cart has an invoice id, so a cart without
            ' one leaves the previous invoice in ClsFV.
            If CarritoSeleccionado.factura_id > 0 Then
                ClsFV.Factura = CarritoSeleccionado.Factura
            End If
            ClsVO.Carrito = CarritoSeleccionado()
            listarCarritoLineas()
        End If
    End Sub

    ''' <summary>
    ''' Enables each menu action from the selected cart's state: change state for PENDIENTE_PAGO or
    ''' FACTURADO, reject only for PENDIENTE_PAGO, mail and print only for FACTURADO. With zero or
    ''' several selected rows every item is disabled.
    ''' </summary>
    Private Sub cmsCarrito_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCarrito.Opening
        If dgvCarritos.SelectedRows.Count = 1 Then
            If dgvCarritos.CurrentRow.Cells(Me.colEfectoCarr.Index).Value = PENDIENTE_PAGO Or
                dgvCarritos.CurrentRow.Cells(Me.colEfectoCarr.Index).Value = FACTURADO Then
                btnCambiarEstado.Enabled = True
            Else
                btnCambiarEstado.Enabled = False
            End If
            If dgvCarritos.CurrentRow.Cells(Me.colEfectoCarr.Index).Value = PENDIENTE_PAGO Then
                btnRechazar.Enabled = True
            Else
                btnRechazar.Enabled = False
            End If
            If dgvCarritos.CurrentRow.Cells(Me.colEfectoCarr.Index).Value = FACTURADO Then
                btnEnviarMail.Enabled = True
                btnImprimirComprobante.Enabled = True
            Else
                btnEnviarMail.Enabled = False
                btnImprimirComprobante.Enabled = False
            End If
        Else
            For Each itm As ToolStripItem In cmsCarrito.Items
                itm.Enabled = False
            Next
        End If
    End Sub

    Private Sub tsbBuscar_Click(sender As Object, e As EventArgs) Handles tsbBuscar.Click
        listarCarritos()
    End Sub

    Private Sub btnRechazar_Click(sender As Object, e As EventArgs) Handles btnRechazar.Click
        ' Only carts without an invoice can be rejected; an invoiced cart gets a warning instead.
        If CarritoSeleccionado().factura_id <= 0 Then
            If MessageBox.Show("¿Está seguro que desea Anular el Carrito?", "Atención, Eliminar",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' parQueMostrar = 1 asks for free text; the dialog returns its answer through Tag,
                ' read late-bound as salDatoTxt.
                Dim frm As Form = New FrmIngresar(New ClsVarios With {.parMensaje = "Ingrese el motivo:",
                                                                              .parNombreTxt = "Motivo",
                                                                              .parQueMostrar = 1,
                                                                             .parTipoDato = "S"c, .parDatoDefectoTxt = ""})
                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim rta As Object = frm.Tag
                    ClsVO.IniciarTrn()
                    Dim resultOk As Boolean = False
                    Try
                        ' The cart update and the state update share one transaction, so on any
                        ' exception both roll back and the message is shown.
                        ClsVO.Carrito.fechahora = ClsMain.FechaHora.ToString("yyyy/MM/dd HH:mm:ss")
                        ClsVO.Carrito.setAdicional("Motivo", rta.salDatoTxt())
                        ClsVO.PersistirCarrito(ClsVO.Carrito)
                        ' Takes the last entry FillListByCarrito returns for this cart and
                        ' rewrites its time stamp and its type id to the RECHAZADO id before
                        ' persisting it.
                        ClsVO.Carrito_Estado = ClsVO.Carrito_Estado.FillListByCarrito(ClsVO.Carrito.id, ClsVariablesSesion.Instancia.getConn).Last
                        ClsVO.Carrito_Estado.fechahora = ClsMain.FechaHora.ToString("yyyy/MM/dd HH:mm:ss")
                        ClsVO.Carrito_Estado.estado_datos = ClsVO.Carrito_Estado.estado_datos
                        ClsVO.Carrito_Estado.carrito_id = ClsVO.Carrito_Estado.carrito_id
                        ClsVO.Carrito_Estado.carrito_estado_tipo_id = modEntities.carrito_estado_tipo.getIdEfecto(RECHAZADO)
                        ClsVO.Carrito_Estado.ml_pago_id = ClsVO.Carrito_Estado.ml_pago_id
                        ClsVO.PersistirCarritoEstado(ClsVO.Carrito_Estado)
                        ClsVO.gettrn.Commit()
                        resultOk = True
                    Catch ex As Exception
                        ClsVO.gettrn.Rollback()
                        MessageBox.Show(ex.Message)
                    End Try
                    If resultOk Then
                        ' Reloads the grid with the current filters so the rejected cart shows its
                        ' new state.
                        tsbBuscar_Click(Nothing, Nothing)
                    End If
                End If
                frm.Dispose()
            End If
        Else
            MessageBox.Show("No es posible anular un carrito ya facturado.", "Antención",
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If

    End Sub

    Private Sub btnCambiarEstado_Click(sender As Object, e As EventArgs) Handles btnCambiarEstado.Click
        If MessageBox.Show("Está a punto de Cambiar el Estado del Carrito." + vbNewLine +
                            "¿Está seguro que desea continuar?", "Atención",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim frm As Form
            Dim vMostrar As New ClsVarios
            With vMostrar
                .parMensaje = "Ingrese el estado:"
                .parNombreCbx = "Estado"
                .parQueMostrar = 2
                .parTipoDato = "S"c
                .parDatoDefectoTxt = ""
                .parValueM = "id"
                .parDisplayM = "tipo"
                ' The options depend on the current state: a FACTURADO cart can only go to a type
                ' whose efecto is FINALIZADO, and a PENDIENTE_PAGO cart only to a PAGADO type
                ' named "Pagado". The context menu enables this action only for those two states.
                Select Case dgvCarritos.CurrentRow.Cells(Me.colEfectoCarr.Index).Value
                    Case FACTURADO
                        .parLst = carrito_estado_tipo.FillList(ClsVariablesSesion.Instancia.getConn).FindAll(Function(x) x.efecto = FINALIZADO).ToList
                    Case PENDIENTE_PAGO
                        .parLst = carrito_estado_tipo.FillList(ClsVariablesSesion.Instancia.getConn).
                            FindAll(Function(x) x.efecto = PAGADO And x.tipo = "Pagado").ToList
                End Select
            End With
            ' parQueMostrar = 2 shows a combo bound to the type list, with id as value and tipo as
            ' display, so salDatoCbx returns the chosen type id.
            frm = New FrmIngresar(vMostrar)

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim rta As Object = frm.Tag
                ClsVO.IniciarTrn()
                Dim resultOk As Boolean = False
                Try
                    ' Same pattern as the reject action: the last state entry for the cart gets
                    ' the chosen type id and a fresh time stamp, all inside one transaction.
                    ClsVO.Carrito_Estado = ClsVO.Carrito_Estado.FillListByCarrito(ClsVO.Carrito.id, ClsVariablesSesion.Instancia.getConn).Last
                    ClsVO.Carrito_Estado.fechahora = ClsMain.FechaHora.ToString("yyyy/MM/dd HH:mm:ss")
                    ClsVO.Carrito_Estado.estado_datos = ClsVO.Carrito_Estado.estado_datos
                    ClsVO.Carrito_Estado.carrito_id = ClsVO.Carrito_Estado.carrito_id
                    ClsVO.Carrito_Estado.carrito_estado_tipo_id = rta.salDatoCbx()
                    ClsVO.Carrito_Estado.ml_pago_id = ClsVO.Carrito_Estado.ml_pago_id
                    ClsVO.PersistirCarritoEstado(ClsVO.Carrito_Estado)
                    ClsVO.gettrn.Commit()
                    resultOk = True
                Catch ex As Exception
                    ClsVO.gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try
                If resultOk Then
                    tsbBuscar_Click(Nothing, Nothing)
                End If
            End If
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Serves both menu items; sender tells them apart. Mailing and the default print call the same
    ''' report method, differing only in its first argument.
    ''' </summary>
    Private Sub ImprimirComprobanteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles btnImprimirComprobante.Click, btnEnviarMail.Click
        If CarritoSeleccionado().factura_id > 0 Then
            If dgvCarritos.CurrentRow IsNot Nothing Then
                If Not sender Is btnEnviarMail Then
                    ' A non-fiscal point of sale with a reconciled invoice prints the
                    ' purchase-description document instead of the sales voucher report.
                    If Not ClsFV.Factura.Pto_vta.vEsFiscal And ClsFV.Factura.conciliado Then
                        Me.ClsFV.PrintDescripcionDeCompraGarsania()
                    Else
                        Me.ClsFV.ImprimirReporteComprobanteVenta(False, True, False)
                    End If
                Else
                    Me.ClsFV.ImprimirReporteComprobanteVenta(True, True, False)
                End If
            End If
        Else
            MessageBox.Show("El Carrito no tiene una factura asociada.", "Antención",
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Private Sub listarCarritos()
        dgvCarritos.DataSource = Nothing
        Dim lstEnt As List(Of Integer) = Nothing
        ' A non-numeric client text is resolved to entity ids by matching it as both first name
        ' and surname; empty or numeric text leaves lstEnt as Nothing.
        If Not IsNumeric(txtCliente.Text) And txtCliente.Text <> "" Then
            lstEnt = ClsVO.Carrito.Entidad.FillListByNombreApellido(txtCliente.Text, txtCliente.Text, ClsVariablesSesion.Instancia.getConn).Select(Function(x) x.id).ToList
        End If
        Select Case cbxMostrar.SelectedItem
            Case "Nuevo"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, EN_CURSO)
            Case "Pendiente"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, PENDIENTE)
            Case "Pendiente Pago"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, PENDIENTE_PAGO)
            Case "Pagado"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, PAGADO)
            Case "Facturado"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, FACTURADO)
            Case "Rechazado"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, RECHAZADO)

            Case "Finalizado"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, FINALIZADO)

            Case "Cancelado"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, CANCELADO)

            Case "En proceso"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, EN_PROCESO)

            Case "Todos"
                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstEnt, "")
        End Select
        ' Both bounds compare dates only and are inclusive: with Desde and Hasta on the same day,
        ' every cart stamped at any time that day is shown.
        dgvCarritos.DataSource = ClsVO.lst_Carrito.Where(Function(lc) lc.fechahora.Date >= dtpDesde.Value.Date And lc.fechahora.Date <= dtpHasta.Value.Date).ToList
        ' With no selected row, SelectionChanged does not refresh the lines grid, so it is cleared
        ' here to avoid showing lines of a cart no longer listed.
        If dgvCarritos.SelectedRows.Count = 0 Then
            dgvCarritoLinea.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Looks up the current row's id in ClsVO.lst_Carrito rather than reading the bound row. With
    ''' no current row it returns a new carrito, so callers can read its fields without a null
    ''' check.
    ''' </summary>
    Function CarritoSeleccionado() As carrito
        If dgvCarritos.CurrentRow IsNot Nothing Then
            Return ClsVO.lst_Carrito.Find(Function(x) x.id = dgvCarritos.CurrentRow.Cells(Me.id.Index).Value)
        Else
            Return New carrito
        End If
    End Function

    Private Sub listarCarritoLineas()
        If dgvCarritoLinea IsNot Nothing Then
            ' Clearing DataSource before rebinding makes the grid rebuild its rows even when the
            ' new list is the same object.
            dgvCarritoLinea.DataSource = Nothing
            dgvCarritoLinea.DataSource = ClsVO.Carrito.lstCarritoLinea
        End If

        Dim tot As Decimal = 0
        For Each cc As carrito_linea In ClsVO.Carrito.lstCarritoLinea
            tot += cc.v_subTotal
        Next cc

    End Sub

    ''' <summary>
    ''' Only letters and control keys such as Backspace get through; digits, spaces and punctuation
    ''' are dropped. A numeric value in the client box can therefore only come from pasting.
    ''' </summary>
    Private Sub txtCliente_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCliente.KeyPress
        If Char.IsLetter(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

End Class
