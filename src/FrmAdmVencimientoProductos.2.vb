' Lists product lots (producto_lote) for one deposit, optionally within a date range, and lets the
' user pick lots and act on them: a supplier remito, an invoice, a stock write-off, a new expiry
' date, or a move to another deposit. Load fills the deposit combo and preselects the VENCIDOS
' sector when it exists. btnBuscar_Click fills Cls.lstProductoLote and binds it to the grid. Every
' action takes its lots from LstProdSeleccionados and, once its dialog returns OK or its
' transaction commits, calls btnBuscar_Click again to reload the grid. Option Compare Text makes
' every string comparison with = or <> ignore case, including the "VENTA" and "VENCIDOS" checks.
Option Compare Text

Imports modEntities
Imports modStock
Imports modFunciones
Imports modEstilos
Imports modPermisos
Imports modEntidad

Public Class FrmAdmVencimientoProductos
    ''' <summary>
    ''' Cls holds the lot list shown in the grid and also runs the transaction (IniciarTrn, gettrn)
    ''' used by the expiry-date and move actions.
    ''' </summary>
    Private Cls As New ClsProductoLote
    Private ClsProd As New ClsProducto
    Public Sub New()
        ' Llamada necesaria para diseñador.
        InitializeComponent()
    End Sub
    Public ReadOnly Property Pestaña As TabPage
        Get
            Return Me.tbpActPreciosProgramados
        End Get
    End Property

    ''' <summary>
    ''' Runs the same setup as the Load event, passing Nothing for event arguments the handler never
    ''' reads.
    ''' </summary>
    Public Sub Iniciar()
        FrmAdmVencimientoProductos_Load(Me, Nothing)
    End Sub

    Private Sub FrmAdmVencimientoProductos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        Me.dgvProductos.AutoGenerateColumns = False
        GridFinder1.mostrarSiempre(True)
        GridFinder1.Grilla = dgvProductos

        Dim dp As List(Of deposito)
        ' Offers only deposits whose sector type is VENTA, ordered by deposit number.
        dp = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(ds) ds.vSectorTipo = "VENTA").OrderBy(Function(ds) ds.nro_deposito).ToList
        With Me.cbxDeposito
            .DisplayMember = "v_NroNombre"
            .ValueMember = "id"
            .DataSource = dp
            ' If several deposits have the VENCIDOS sector, Find selects the first one in
            ' deposit-number order; if none do, the combo keeps its default selection.
            If dp IsNot Nothing AndAlso dp.Exists(Function(d) d.Sector.nombre = "VENCIDOS") Then
                .SelectedValue = dp.Find(Function(d) d.Sector.nombre = "VENCIDOS").id
            End If
        End With

        ' Sets the enabled state of the date panel from the checkbox's state at load.
        chbFechas_CheckedChanged(Nothing, Nothing)
    End Sub
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' When the date filter is off, both bounds keep the default Date from dbCOLUMNS and are
        ' passed to the query unchanged.
        Dim d0 As Date = dbCOLUMNS.getDefaultValue(GetType(Date))
        Dim d1 As Date = dbCOLUMNS.getDefaultValue(GetType(Date))
        If Me.pnlFechas.Enabled Then
            d0 = Me.dtpDesde.Value
            d1 = Me.dtpHasta.Value
        End If

        Dim i_Deposito As Integer
        ' A missing or zero selection flags the combo and stops before any query runs; a valid
        ' selection clears a previous error.
        If Me.cbxDeposito.SelectedValue IsNot Nothing AndAlso Me.cbxDeposito.SelectedValue <> 0 Then
            i_Deposito = CInt(Me.cbxDeposito.SelectedValue)
            erpError.SetError(Me.cbxDeposito, Nothing)
        Else
            erpError.SetError(Me.cbxDeposito, "Seleccione un Depósito")
            Exit Sub
        End If

        Dim f As New Form
        f = FuncUtiles.CargarBarraDeProgreso("Aguarde un momento, por favor...")

        Try
            Me.Cls.lstProductoLote = producto_lote.FillListByParameters(ClsVariablesSesion.Instancia.getConn, d0, d1, 0, i_Deposito, False, "", Nothing, Nothing, Nothing, Nothing)
            producto_lote.CargarRelaciones(Cls.lstProductoLote)
        Finally
            FuncUtiles.CerrarBarraDeProgreso(f)
        End Try

        Me.dgvProductos.DataSource = Me.Cls.lstProductoLote
    End Sub

    Private Sub chbFechas_CheckedChanged(sender As Object, e As EventArgs) Handles chbFechas.CheckedChanged
        Me.pnlFechas.Enabled = Me.chbFechas.Checked
    End Sub
    ''' <summary>
    ''' Returns the lots whose checkbox is ticked; if none are ticked, it returns just the current
    ''' row's lot, or an empty list when there is no current row. Example: rows 2 and 4 ticked gives
    ''' two lots; none ticked with the cursor on row 7 gives only that lot. It reads the grid again
    ''' on every call.
    ''' </summary>
    Private Function LstProdSeleccionados() As List(Of producto_lote)
        Dim lst As IEnumerable(Of producto_lote) = Me.dgvProductos.Rows.Cast(Of Object).Select(Function(r) CType(r, DataGridViewRow)).Where(Function(r) CBool(r.Cells(Me.colSelecc.Index).Value)).Select(Function(r) CType(r.Cells(Me.colProductoLote.Index).Value, producto_lote))
        If lst IsNot Nothing AndAlso lst.Count > 0 Then Return lst.ToList

        Dim ls As New List(Of producto_lote)
        If Me.dgvProductos.CurrentRow IsNot Nothing Then ls.Add(CType(Me.dgvProductos.CurrentRow.Cells(Me.colProductoLote.Index).Value, producto_lote))

        Return ls
    End Function

    Private Sub ContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip.Opening
        ' With no current row the menu is not shown at all.
        If Me.dgvProductos.CurrentRow Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        ' Enables the move only when every selected lot's deposit sector is VENCIDOS; one lot from
        ' another sector disables it and sets the explanatory tooltip.
        Me.btnQuitarDeDepositoVencidos.Enabled = (Not LstProdSeleccionados.Exists(Function(x) x.Deposito.Sector.nombre.ToUpper <> "VENCIDOS"))
        If Not Me.btnQuitarDeDepositoVencidos.Enabled Then Me.btnQuitarDeDepositoVencidos.ToolTipText = "No se puede mover ya que existen productos seleccionados pertenecientes a un depósito distinto a VENCIDOS"
    End Sub

    Private Sub dgvProductos_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductos.CellContentClick
        ' Flips the checkbox value directly on a content click in the selection column; header
        ' clicks (row index -1) are ignored.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = Me.colSelecc.Index Then Me.dgvProductos.Rows(e.RowIndex).Cells(Me.colSelecc.Index).Value = Not Me.dgvProductos.Rows(e.RowIndex).Cells(Me.colSelecc.Index).Value
    End Sub

    ''' <summary>
    ''' One handler serves both radio buttons, so a switch runs it twice and rewrites every row's
    ''' checkbox each time.
    ''' </summary>
    Private Sub rbtnTodos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtnTodos.CheckedChanged, rbtnNinguno.CheckedChanged
        If Me.rbtnTodos.Checked Then
            For Each r As DataGridViewRow In Me.dgvProductos.Rows
                r.Cells(Me.colSelecc.Index).Value = True
            Next
        Else
            For Each r As DataGridViewRow In Me.dgvProductos.Rows
                r.Cells(Me.colSelecc.Index).Value = False
            Next
        End If
    End Sub
    Private Sub btnGenerarRemitoProveedor_Click(sender As Object, e As EventArgs) Handles btnGenerarRemitoProveedor.Click
        Dim frmDlg As Form = ClsPermisos.loadForm(New DlgProveedor, True)
        Dim nremito As New ClsRemito

        ' The chosen supplier comes back in the dialog's Tag; cancelling ends the action.
        If frmDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            nremito.Proveedor = CType(frmDlg.Tag, proveedor)
        Else : Exit Sub
        End If

        Dim frmX As Form
        ' Continues only when either parameter reads "1"; GetValor receives "0" as its default
        ' plus a description, and when neither matches the method exits without a message.
        If "1" = parametro.GetValor("COMBINA PRODUCTO STOCK Y CANTIDAD", CStr(0), "1=El sistema utiliza producto-stk Y producto-cantidad en simultáneo. 0=Utiliza productos de un único tipo.") OrElse "1" = parametro.GetValor("USA PRODUCTO_CANTIDAD", CStr(0), "Si el sistema usa código humano de productos o no.") Then
            '///// USA PROD NORMAL //////'
            frmX = ClsPermisos.loadForm(New FrmRemitoExistencia(False, nremito.Proveedor, Nothing, Nothing, LstProdSeleccionados(), False), True)
        Else : Exit Sub
        End If

        If frmX.ShowDialog = Windows.Forms.DialogResult.OK Then
            Call btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnFactura_Click(sender As Object, e As EventArgs) Handles btnFactura.Click, btnFacturaPrueba.Click
        Dim frmDlg As Form = ClsPermisos.loadForm(New DlgCliente, True)
        Dim oCliente As New cliente

        If frmDlg.ShowDialog() = DialogResult.OK Then
            oCliente = CType(frmDlg.Tag, cliente)
        Else : Exit Sub
        End If

        ' The flag passed to FrmFacturaExistencia is True when btnFactura raised the click and
        ' False when btnFacturaPrueba did.
        Dim esPrueba As Boolean = sender Is Me.btnFactura
        Dim frm As Form = ClsPermisos.loadMForm(New FrmFacturaExistencia("FACTURA", True, esPrueba, oCliente, True, Me.LstProdSeleccionados, "", False))
        ' Clearing MdiParent is required because ShowDialog cannot show an MDI child form.
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            Call btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub btnBajaDeStock_Click(sender As Object, e As EventArgs) Handles btnBajaDeStock.Click, btnBajaDeStockPrueba.Click
        Dim gt As New gasto_tipo
        ' Only expense types whose pertenece is "GASTOS BAJA" are offered; the chosen one returns
        ' in Tag.
        Dim frmI As New FrmIngresar("Indique Tipo de Gasto a Imputar", "Tipo Gasto", ClsEnumerados.Instancia.lst_Gasto_tipo.FindAll(Function(x) x.pertenece = "GASTOS BAJA"), "id", "descripcion", "", "Tipo Gasto a Imputar")
        ClsEstilo.AplicarEstilo(frmI, ClsVariablesSesion.Instancia)
        If frmI.ShowDialog = DialogResult.OK Then
            gt = CType(frmI.Tag, gasto_tipo)
        Else : Exit Sub
        End If

        ' True for btnBajaDeStock, False for btnBajaDeStockPrueba.
        Dim esPrueba As Boolean = sender Is Me.btnBajaDeStock
        Dim frm As Form = ClsPermisos.loadForm(New FrmBajaProductoCantidad(esPrueba, Nothing, Nothing, True, Me.LstProdSeleccionados, gt), False)
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            Call btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub btnModificarFechaVencimiento_Click(sender As Object, e As EventArgs) Handles btnModificarFechaVencimiento.Click
        Dim f As Date
        ' The date prompt opens prefilled with the session's FechaHoy.
        Dim frmI As New FrmIngresar("Indique la nueva Fecha de Vencimiento", "Fecha", CStr(ClsVariablesSesion.Instancia.FechaHoy), "F"c, 0D, True, False)

        ClsEstilo.AplicarEstilo(frmI, ClsVariablesSesion.Instancia)
        If frmI.ShowDialog = DialogResult.OK Then
            f = CDate(frmI.Tag)
        Else
            Exit Sub
        End If

        Dim c As Decimal = 0

        '//CONSULTA CANTIDAD SI ES UN UNICO LOTE
        If Me.LstProdSeleccionados.Count = 1 Then
            Dim pl As producto_lote = Me.LstProdSeleccionados.First
            Dim s As String = "Indique la cantidad del Lote de Producto a modificar"
            s = s & String.Format(" (No puede ser mayor a {0}).", pl.cantidad)

            Dim frmI_Cantidad As New FrmIngresar(s, "Cantidad", CStr(pl.cantidad), "D"c, pl.cantidad, True, False)
            ClsEstilo.AplicarEstilo(frmI_Cantidad, ClsVariablesSesion.Instancia)
            If frmI_Cantidad.ShowDialog = DialogResult.OK Then
                If IsNumeric(frmI_Cantidad.Tag) Then
                    c = CDec(frmI_Cantidad.Tag)
                End If
            Else : Exit Sub
            End If
        End If

        ' The confirmation defaults to No, so pressing Enter cancels.
        Dim dlgr As DialogResult = MessageBox.Show("¿Está seguro de que desea modificar la Fecha de Vencimiento de los Lote de Productos seleccionados?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2)
        If dlgr = Windows.Forms.DialogResult.No Then Exit Sub


        ' commit turns True only after Commit succeeds; on any exception the transaction rolls
        ' back, the message is shown and the grid is not reloaded.
        Dim commit As Boolean
        Cls.IniciarTrn()
        Try
            ' The selection is read from the grid again here, after the dialogs have closed.
            Cls.ActualizarFechaVencimiento(LstProdSeleccionados(), f, c)
            Cls.gettrn.Commit()
            commit = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message)
        End Try

        If commit Then
            MessageBox.Show("Los datos se actualizaron correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Call btnBuscar_Click(sender, e)
        End If
    End Sub
    Private Sub btnQuitarDeDepositoVencidos_Click(sender As Object, e As EventArgs) Handles btnQuitarDeDepositoVencidos.Click
        ' The first selected lot's deposit counts as the current one and is left out of the
        ' destination list, which holds only deposits whose sector is of sale type.
        Dim _IdDepositoActual As Integer = LstProdSeleccionados.First.deposito_id
        Dim d As New deposito
        Dim frmI As New FrmIngresar("Indique el depósito destino", "Depósito", ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(d2) d2.Sector.vEsTipoVenta AndAlso d2.id <> _IdDepositoActual), "id", "nombre", "", "Depósito Destino")

        ClsEstilo.AplicarEstilo(frmI, ClsVariablesSesion.Instancia)
        If frmI.ShowDialog = DialogResult.OK Then
            d = CType(frmI.Tag, deposito)
        Else : Exit Sub
        End If

        Dim c As Decimal = 0

        '//CONSULTA CANTIDAD SI ES UN UNICO LOTE
        If Me.LstProdSeleccionados.Count = 1 Then
            Dim pl As producto_lote = Me.LstProdSeleccionados.First
            Dim s As String = "Indique la cantidad del Producto a Quitar"
            s = s & String.Format(" (No puede ser mayor a {0}).", pl.cantidad)

            Dim frmI_Cantidad As New FrmIngresar(s, "Cantidad", CStr(pl.cantidad), "D"c, pl.cantidad, True, False)
            ClsEstilo.AplicarEstilo(frmI_Cantidad, ClsVariablesSesion.Instancia)
            If frmI_Cantidad.ShowDialog = DialogResult.OK Then
                If IsNumeric(frmI_Cantidad.Tag) Then
                    c = CDec(frmI_Cantidad.Tag)
                End If
            Else : Exit Sub
            End If
        End If

        Dim dlgr As DialogResult = MessageBox.Show("¿Está seguro de que desea mover los Lote de Productos seleccionados?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2)
        If dlgr = Windows.Forms.DialogResult.No Then Exit Sub


        Dim commit As Boolean
        Cls.IniciarTrn()
        Try
            ' Moves the lots still selected in the grid to the chosen deposit's id, passing c as
            ' the quantity, inside the transaction opened just above.
            Cls.MoverProductoLote(LstProdSeleccionados(), d.id, c)
            Cls.gettrn.Commit()
            commit = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message)
        End Try

        If commit Then
            MessageBox.Show("Se actualizaron los datos correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Call btnBuscar_Click(sender, e)
        End If
    End Sub
End Class
