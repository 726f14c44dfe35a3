' Lists retention payment records in a grid filtered by a date range and a branch, and lets
' authorized users mark or unmark the selected ones inside a database transaction. The data lives
' in the shared ClsFacturaVta instance: each search refills its list and rebinds the grid, and
' each marking commits and then searches again. The form can be hosted as a tab page. Selecting
' that tab logs the access, runs a search and installs hotkeys on the containing form, and leaving
' it removes the key handler. The two date pickers bound each other, so code that moves both dates
' sets the end date before the start date.
Option Compare Text

Imports System.Data.Sql
Imports MySql.Data.MySqlClient
Imports modStock
Imports modEntities
Imports modPermisos
Imports modReportes
Imports modTesoreria
Imports modEstilos
Imports modCuentas

Public Class FrmRetencionesMostrar
    ''' <summary>
    ''' Shared by search and marking: it holds the loaded lstPagoRetencion list and the transaction
    ''' opened in btnMarcar_Click.
    ''' </summary>
    Private Cls As New ClsFacturaVta
    Private ClsEst As New ClsEstilo(Nothing)
    Private desde, hasta As Date
    Public Event RefreshNeeded(ByVal motivo As ClsEnumerados.MotivoRefresh)

    Public Sub New(ByVal VariableDeSesion As ClsVariablesSesion)

        InitializeComponent()

        ' Replaces the shared session instance, so every later use of ClsVariablesSesion.Instancia
        ' sees the session passed to the most recently built form.
        ClsVariablesSesion.Instancia = VariableDeSesion
    End Sub

    Public Sub Iniciar()
        ' Runs the same setup as the Load event by calling its handler directly.
        FrmRetencionesMostrar_Load(Me, Nothing)
    End Sub

    Public ReadOnly Property Pestaña() As TabPage
        Get
            ' A host can move this page into its own TabControl; tbcPestanias_SelectedIndexChanged
            ' reads whatever control is the page's Parent.
            Return Me.tbpRetenciones
        End Get
    End Property

    Sub RefrescarOrdenesEntrega()
        ' Reruns the search with the current dates and branch.
        btnBuscarRetenciones_Click(Nothing, Nothing)
    End Sub

    Public Sub setFechas(ByVal desde As Date, ByVal hasta As Date)
        If desde = Nothing Then
            desde = Cls.FirstDay(ClsMain.FechaHoy.AddMonths(-2))
            hasta = Cls.LastDay(ClsMain.FechaHoy.AddMonths(1))
        Else
            ' A start date later than the current end date would fall outside dtpDesde.MaxDate, so
            ' the end date is moved first.
            If desde > dtpHasta.Value Then dtpHasta.Value = hasta
            dtpDesde.Value = desde
            dtpHasta.Value = hasta
        End If
    End Sub

    Public Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
        setFechas(desde, hasta)
        FrmRetencionesMostrar_Load(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Narrows the range to the payment's single day, sets the branch combo to 0, searches, then
    ''' selects the row whose id matches; if no row matches, none stays selected.
    ''' </summary>
    Public Sub UbicarPagoRetencion(ByVal unPagoRetencion As pago_retencion)
        ' The end date moves first when the payment is later, since the start date cannot pass it.
        If unPagoRetencion.fecha > dtpHasta.Value Then dtpHasta.Value = unPagoRetencion.fecha
        dtpDesde.Value = unPagoRetencion.fecha
        dtpHasta.Value = unPagoRetencion.fecha
        cbxSucursales.SelectedValue = 0

        btnBuscarRetenciones_Click(Nothing, Nothing)

        ' Selection is cleared first so the found payment ends up as the only selected row.
        For Each row As DataGridViewRow In dgvRetenciones.SelectedRows
            row.Selected = False
        Next

        For Each row As DataGridViewRow In dgvRetenciones.Rows
            If DirectCast(row.DataBoundItem, pago_retencion).id = unPagoRetencion.id Then
                row.Selected = True : Return
            End If
        Next
    End Sub

    Public Sub FrmRetencionesMostrar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ClsEst.AplicarEstilo(Me, False)
        ColocarHotKeys(False)

        dgvRetenciones.AutoGenerateColumns = False


        parametro.GetBusquedaInicialDesdeHasta(dtpDesde.Value, dtpHasta.Value, "Ordenes Entrega", 1)

        'llena las sucursales de la empresa, por defecto es la actual
        sucursal.SetComboBox(cbxSucursales, False, True, False)
        ' The session's branch is the default filter.
        cbxSucursales.SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        '
        parametro.GetBusquedaInicialDesdeHasta(dtpDesde.Value, dtpHasta.Value, "Retenciones Mostrar", 4)
    End Sub

    Private Sub FrmAdmOrdenesTrabajo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Passes the page's parent as sender so the first search and hotkey setup happen if this
        ' tab is already showing.
        tbcPestanias_SelectedIndexChanged(tbpRetenciones.Parent, New EventArgs)
    End Sub

    Private Sub btnBuscarRetenciones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscarRetenciones.Click
        Cursor = Cursors.WaitCursor
        Cls.CargarRetenciones(dtpDesde.Value, dtpHasta.Value, CType(cbxSucursales.SelectedItem, sucursal))
        ' Every search wraps the new list in a fresh SortList, so any earlier sort or selection is
        ' lost.
        dgvRetenciones.DataSource = New SortList(Of pago_retencion)(Cls.lstPagoRetencion)
        ' The columns size to their cells after each search, which Mono does not do by itself.
        dgvRetenciones.AutoResizeColumns()
        Cursor = Cursors.Default
    End Sub

    Private Sub cmsRetenciones_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsRetenciones.Opening


        ' All items start disabled, and the menu still opens with nothing enabled when there is no
        ' selection, no permission or a mixed selection.
        For Each boton As System.Windows.Forms.ToolStripItem In cmsRetenciones.Items
            boton.Enabled = False
        Next


        If dgvRetenciones.SelectedRows.Count > 0 Then

            If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MARCAR RETENCIONES", False, "", "Creado dinamicamente, agregar descripcion") Then Return

            ' The button text chosen here is also used by the double-click prompt.
            If TodasEnMismoEstado(True) Then
                btnMarcar.Enabled = True
                btnMarcar.Text = "Desmarcar"
                btnMarcar.Image = My.Resources.Resources.borrar
            Else
                If TodasEnMismoEstado(False) Then
                    btnMarcar.Enabled = True
                    btnMarcar.Text = "Marcar"
                    btnMarcar.Image = My.Resources.Resources.predeterminado
                End If
            End If
        End If

    End Sub

    Private Function TodasEnMismoEstado(ByVal marcadas As Boolean) As Boolean
        If marcadas Then
            ' Compares how many selected rows have a non-empty "marcado" value with the total
            ' selected. With 3 rows selected and 2 marked, the True case gives 2≠3 and the False
            ' case gives 1≠3, so both return False. A selected new row counts in the total but
            ' never in the filter, so it also makes both return False.
            Return (From T As DataGridViewRow In dgvRetenciones.SelectedRows
                   Where (Not T.IsNewRow AndAlso DirectCast(T.DataBoundItem, pago_retencion).getAdicional("marcado") <> "")).ToList.Count = dgvRetenciones.SelectedRows.Count
        Else
            Return (From T As DataGridViewRow In dgvRetenciones.SelectedRows
                              Where (Not T.IsNewRow AndAlso DirectCast(T.DataBoundItem, pago_retencion).getAdicional("marcado") = "")).ToList.Count = dgvRetenciones.SelectedRows.Count
        End If
    End Function

    Private Sub dgvRetenciones_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvRetenciones.CellDoubleClick
        ' Only a double click in the marked column asks; confirming marks every selected row, not
        ' just the clicked one.
        If dgvRetenciones.CurrentCell.ColumnIndex = colMarcado.Index Then
            If MessageBox.Show(DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).ApeyNom & " quieres " & btnMarcar.Text & " el comprobante Nro.: " & DirectCast(dgvRetenciones.CurrentRow.DataBoundItem, pago_retencion).Factura.nro_factura, btnMarcar.Text & "Comprobante", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> Windows.Forms.DialogResult.Yes Then Return
            btnMarcar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnMarcar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarcar.Click

        ' Marking runs in one transaction: it commits and reloads the grid on success, or rolls
        ' back and shows the error, leaving the grid unreloaded.
        Cls.IniciarTrn()
        Try
            Cls.MarcarRetenciones(dgvRetenciones.SelectedRows)
            Cls.gettrn.Commit()
            btnBuscarRetenciones_Click(Nothing, Nothing)
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub dtpHasta_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpHasta.ValueChanged
        ' Together with the next handler, this keeps the start date no later than the end date.
        dtpDesde.MaxDate = dtpHasta.Value
    End Sub

    Private Sub dtpDesde_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDesde.ValueChanged
        dtpHasta.MinDate = dtpDesde.Value
    End Sub

    Private Function UnRegistroSeleccionadoCorrectamente() As Boolean
        If dgvRetenciones.SelectedRows.Count = 1 AndAlso dgvRetenciones.CurrentRow IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub dgvGrillas_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles dgvRetenciones.KeyDown
        Select Case e.KeyCode
            ' F12 opens the entry report of the current row's invoice, only for authorized users and
            ' only when the grid has a current row.
            Case Keys.F12
                If usuario_autorizado.EstaAutorizado("REPORTE ASIENTO CONTABLE", "Habilita a ver el asiento contable de una operación.", 0) Then
                    If sender Is dgvRetenciones AndAlso dgvRetenciones.CurrentRow IsNot Nothing Then
                        ClsReportes.reporteOperacionInterna(DirectCast(dgvRetenciones.CurrentRow.DataBoundItem, pago_retencion).Factura, ClsVariablesSesion.Instancia)
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' With False nothing happens. With True the handler is attached to the form found from the tab
    ''' page, so it works when the page is hosted in another form.
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpRetenciones.FindForm, True) 'agrega el manejador de teclas
            ClsEst.HotKeysBasicas(tbpRetenciones, tbpRetenciones.FindForm)
        End If
    End Sub

    Private Sub QuitarHotKeys()
        ClsEst.ManejarKeyDown(tbpRetenciones.FindForm, False)
    End Sub


    Public Sub tbcPestanias_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbcRetenciones.SelectedIndexChanged
        '.............................se fija si esta seleccionada la pestania que hace referencia este formulario
        If CType(tbpRetenciones.Parent, TabControl).SelectedTab Is tbpRetenciones Then
            Call New log_acceso().LoguearFormularioAutorizacionParametro("FORMULARIO", Me, "")

            btnBuscarRetenciones_Click(Nothing, Nothing)
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub
End Class
