' Lists product lots stored in sales warehouses, optionally filtered by a date range, and lets the
' user act on chosen lots from a context menu: supplier delivery note, invoice, stock write-off,
' new expiry date, or moving lots out of the VENCIDOS warehouse. Load fills and preselects the
' warehouse combo, and btnBuscar_Click loads lots into Cls.lstProductoLote and binds them to the
' grid. Every action takes its lots from LstProdSeleccionados and, on success, calls
' btnBuscar_Click again to refresh. Option Compare Text makes every string "=" below ignore case,
' including the "VENTA", "VENCIDOS" and "1" checks.
Option Compare Text

Imports modEntities
Imports modEntidad
Imports modStock
Imports modFunciones
Imports modPermisos
Imports MySql.Data.MySqlClient
Imports modEstilos

Public Class FrmAdmVencimientoProductos
#Region "Variables"
    ''' <summary>
    ''' Holds the lot list from the last search and the transaction used by the expiry-date and move
    ''' actions.
    ''' </summary>
    Private Cls As New ClsProductoLote
    Private ClsProd As New ClsProducto

#End Region

#Region "Constructores"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Propiedades"
    ReadOnly Property Pestaña As TabPage
        Get
            Return Me.tbpActPreciosProgramados
        End Get
    End Property
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Runs the same setup as the Load event; the handler reads neither argument, so passing
    ''' Nothing is harmless.
    ''' </summary>
    Public Sub Iniciar()
        FrmAdmVencimientoProductos_Load(Me, Nothing)
    End Sub

#End Region

    Private Sub FrmAdmVencimientoProductos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        Me.dgvProductos.AutoGenerateColumns = False
        GridFinder1.mostrarSiempre(True)
        GridFinder1.Grilla = dgvProductos

        ' Keeps only warehouses whose sector type equals VENTA, ignoring case, ordered by
        ' warehouse number.
        Dim lst As List(Of deposito) = (From ds In ClsEnumerados.Instancia.lst_DepositoSucursal Where ds.vSectorTipo = "VENTA").OrderBy(Function(ds) ds.nro_deposito).ToList
        With cbxDeposito
            .DisplayMember = "v_NroNombre"
            .ValueMember = "id"
            .DataSource = lst
            ' Preselects the warehouse whose sector is named VENCIDOS when one exists; otherwise
            ' the combo keeps whatever item the binding selected.
            If lst IsNot Nothing AndAlso lst.Exists(Function(d) d.Sector.nombre = "VENCIDOS") Then
                .SelectedValue = lst.Find(Function(d) d.Sector.nombre = "VENCIDOS").id
            End If
        End With

        ' CheckedChanged fires only on a change, so it is called here to set the date panel's
        ' initial enabled state.
        chbFechas_CheckedChanged(Nothing, Nothing)

    End Sub

#Region "Controladores"
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        ' With the date filter off, both bounds are passed as the default Date value returned by
        ' dbCOLUMNS.getDefaultValue.
        Dim desde As Date = dbCOLUMNS.getDefaultValue(GetType(Date))
        Dim hasta As Date = dbCOLUMNS.getDefaultValue(GetType(Date))
        If pnlFechas.Enabled Then
            desde = dtpDesde.Value
            hasta = dtpHasta.Value
        End If

        Dim deposito_id As Integer
        ' A missing or zero warehouse id shows an error next to the combo and stops before any
        ' query runs.
        If cbxDeposito.SelectedValue IsNot Nothing AndAlso cbxDeposito.SelectedValue <> 0 Then
            deposito_id = cbxDeposito.SelectedValue
            erpError.SetError(cbxDeposito, Nothing)
        Else
            erpError.SetError(cbxDeposito, "Seleccione un Depósito")
            Exit Sub
        End If

        ' The progress bar is closed in Finally, so it goes away even when loading fails; the
        ' exception still propagates and the grid keeps its old data.
        Dim fBarraProg As New Form
        fBarraProg = FuncUtiles.CargarBarraDeProgreso("Aguarde un momento, por favor...")
        Try
            Cls.lstProductoLote = producto_lote.FillListByParameters(ClsVariablesSesion.Instancia.getConn, desde, hasta, 0, deposito_id)
            producto_lote.CargarRelaciones(Cls.lstProductoLote)
        Finally
            FuncUtiles.CerrarBarraDeProgreso(fBarraProg)
        End Try
        dgvProductos.DataSource = Cls.lstProductoLote
    End Sub

    Private Sub chbFechas_CheckedChanged(sender As Object, e As EventArgs) Handles chbFechas.CheckedChanged
        pnlFechas.Enabled = chbFechas.Checked
    End Sub

    Private Function LstProdSeleccionados() As List(Of producto_lote)
        ' A deferred query, so each use rescans the grid; the hidden colProductoLote cell holds
        ' the lot object itself, and colSelecc holds the check mark.
        Dim lst_prod = (From r As DataGridViewRow In dgvProductos.Rows Where r.Cells(colSelecc.Index).Value Select DirectCast(r.Cells(colProductoLote.Index).Value, producto_lote))

        Dim lst As List(Of producto_lote)
        ' Falls back to the current row when nothing is checked. Example: with row 2 checked the
        ' result is that lot; with nothing checked and the cursor on row 3, it is row 3's lot;
        ' with no current row it is empty.
        If lst_prod IsNot Nothing AndAlso lst_prod.Count > 0 Then
            lst = lst_prod.ToList
        Else
            lst = New List(Of producto_lote)
            If dgvProductos.CurrentRow IsNot Nothing Then
                lst.Add(DirectCast(dgvProductos.CurrentRow.Cells(colProductoLote.Index).Value, producto_lote))
            End If
        End If

        Return lst
    End Function

    Private Sub ContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip.Opening
        ' Cancelling without a current row means LstProdSeleccionados below always returns at
        ' least one lot.
        If dgvProductos.CurrentRow Is Nothing Then e.Cancel = True : Exit Sub
        ' The move action is enabled only when every selected lot's warehouse sector is VENCIDOS.
        ' Example: one lot in VENCIDOS plus one elsewhere disables it and sets the explaining
        ' tooltip.
        btnQuitarDeDepositoVencidos.Enabled = Not LstProdSeleccionados.Exists(Function(x) x.Deposito.Sector.nombre.ToUpper <> "VENCIDOS")

        If Not btnQuitarDeDepositoVencidos.Enabled Then
            btnQuitarDeDepositoVencidos.ToolTipText = "No se puede mover ya que existen productos seleccionados pertenecientes a un depósito distinto a VENCIDOS"
        Else
            btnQuitarDeDepositoVencidos.ToolTipText = ""
        End If
    End Sub

    Private Sub dgvProductos_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductos.CellContentClick
        If e.ColumnIndex = colSelecc.Index AndAlso e.RowIndex >= 0 Then
            ' Flips the check mark by hand when the checkbox content is clicked.
            dgvProductos.Rows(e.RowIndex).Cells(colSelecc.Index).Value = Not dgvProductos.Rows(e.RowIndex).Cells(colSelecc.Index).Value
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so one switch runs it twice; the result depends only
    ''' on rbtnTodos.Checked.
    ''' </summary>
    Private Sub rbtnTodos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtnTodos.CheckedChanged, rbtnNinguno.CheckedChanged
        If rbtnTodos.Checked Then
            For Each r As DataGridViewRow In dgvProductos.Rows
                r.Cells(colSelecc.Index).Value = True
            Next
        Else
            For Each r As DataGridViewRow In dgvProductos.Rows
                r.Cells(colSelecc.Index).Value = False
            Next
        End If
    End Sub

#Region "ContextMenuStrip"
    Private Sub btnGenerarRemitoProveedor_Click(sender As Object, e As EventArgs) Handles btnGenerarRemitoProveedor.Click
        Dim dlgPrv As Form = ClsPermisos.loadForm(New DlgProveedor, True)
        Dim remito As New ClsRemito
        If dlgPrv.ShowDialog = DialogResult.OK Then
            ' The supplier dialog returns the chosen supplier through its Tag.
            remito.Proveedor = dlgPrv.Tag

            ' The delivery-note form opens only when either parameter equals "1"; otherwise
            ' choosing a supplier does nothing further.
            If "1" = parametro.GetValor("COMBINA PRODUCTO STOCK Y CANTIDAD", 0, "1=El sistema utiliza producto-stk Y producto-cantidad en simultáneo. 0=Utiliza productos de un único tipo.") OrElse
                    "1" = parametro.GetValor("USA PRODUCTO_CANTIDAD", 0, "Si el sistema usa código humano de productos o no.") Then
                Dim dlgBajCant As Form = ClsPermisos.loadForm(New FrmRemitoExistencia(False, remito.Proveedor, Nothing, Nothing, CType(LstProdSeleccionados, List(Of producto_lote)), False), True)
                If dlgBajCant.ShowDialog = DialogResult.OK Then
                    btnBuscar_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub btnFactura_Click(sender As Object, e As EventArgs) Handles btnFactura.Click, btnFacturaPrueba.Click
        Dim dlgcli As Form = ClsPermisos.loadForm(New DlgCliente, True)
        Dim cliente As New cliente
        If dlgcli.ShowDialog = DialogResult.OK Then
            cliente = dlgcli.Tag

            ' The official-only flag is true for btnFactura and false for btnFacturaPrueba.
            Dim soloOficial As Boolean = (sender Is btnFactura)

            Dim fac As Form = ClsPermisos.loadMForm(New FrmFacturaExistencia("FACTURA", True, soloOficial, cliente, True, CType(LstProdSeleccionados, List(Of producto_lote)), "", False))
            ' ShowDialog cannot show an MDI child form, so the parent is cleared before showing it
            ' modally.
            fac.MdiParent = Nothing
            If fac.ShowDialog = DialogResult.OK Then
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnBajaDeStock_Click(sender As Object, e As EventArgs) Handles btnBajaDeStock.Click, btnBajaDeStockPrueba.Click

        Dim tipoGasto As New gasto_tipo
        ' Offers only expense types whose pertenece value is "GASTOS BAJA".
        Dim frmGsTip As New FrmIngresar("Indique Tipo de Gasto a Imputar", "Tipo Gasto",
                                        ClsEnumerados.Instancia.lst_Gasto_tipo.FindAll(Function(x) x.pertenece = "GASTOS BAJA"),
                                        "id", "descripcion", "", "Tipo Gasto a Imputar")
        ClsEstilo.AplicarEstilo(frmGsTip, ClsVariablesSesion.Instancia)
        ' Cancelling this dialog cancels the write-off.
        If frmGsTip.ShowDialog = DialogResult.OK Then
            tipoGasto = frmGsTip.Tag
        Else
            Exit Sub
        End If

        ' The first argument is True for btnBajaDeStock and False for btnBajaDeStockPrueba.
        Dim fact As Form = ClsPermisos.loadForm(New FrmBajaProductoCantidad(sender Is btnBajaDeStock, Nothing, Nothing, True,
                                                         CType(LstProdSeleccionados, List(Of producto_lote)), tipoGasto), False)
        ' Cleared for the same reason as in btnFactura_Click: a modal dialog cannot be an MDI
        ' child.
        fact.MdiParent = Nothing
        If fact.ShowDialog = DialogResult.OK Then
            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnModificarFechaVencimiento_Click(sender As Object, e As EventArgs) Handles btnModificarFechaVencimiento.Click
        Dim frmFch As FrmIngresar
        Dim fch As Date
        frmFch = New FrmIngresar("Indique la nueva Fecha de Vencimiento", "Fecha",
                                 ClsVariablesSesion.Instancia.FechaHoy, "F"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frmFch, ClsVariablesSesion.Instancia)
        If frmFch.ShowDialog = DialogResult.OK Then
            fch = frmFch.Tag

            Dim cnt As Decimal = 0
            ' A quantity is asked only when exactly one lot is chosen; with several lots cnt stays
            ' 0. Example: a lot of 10 units opens the prompt with 10 as both default and maximum,
            ' and entering 4 passes 4.
            If LstProdSeleccionados.Count = 1 Then
                Dim prdLote As producto_lote = (LstProdSeleccionados.First)
                Dim msg As String = "Indique la cantidad del Lote de Producto a modificar"
                msg &= $" (No puede ser mayor a {prdLote.cantidad})."
                Dim frmCant As New FrmIngresar(msg, "Cantidad",
                                 prdLote.cantidad, "D"c, prdLote.cantidad, True, False)
                ClsEstilo.AplicarEstilo(frmCant, ClsVariablesSesion.Instancia)
                If frmCant.ShowDialog = DialogResult.OK Then
                    ' A non-numeric answer leaves cnt at 0; cancelling the prompt aborts the whole
                    ' action.
                    If IsNumeric(frmCant.Tag) Then
                        cnt = frmCant.Tag
                    End If
                Else
                    Exit Sub
                End If
            End If

            If MessageBox.Show("¿Está seguro de que desea modificar la Fecha de Vencimiento de los Lote de Productos seleccionados?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim res As Boolean
                ' res is set only after Commit succeeds, so the success message and refresh happen
                ' only for committed changes; on failure the transaction is rolled back and the
                ' error shown.
                Cls.IniciarTrn()
                Try
                    Cls.ActualizarFechaVencimiento(LstProdSeleccionados, fch, cnt)
                    Cls.gettrn.Commit()
                    res = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try

                If res Then
                    MessageBox.Show("Los datos se actualizaron correctamente.",
                                    "Éxito",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' btnBuscar_Click reads neither argument, so forwarding this handler's sender
                    ' and e has no effect.
                    btnBuscar_Click(sender, e)
                End If
            End If
        End If
    End Sub

    Private Sub btnQuitarDeDepositoVencidos_Click(sender As Object, e As EventArgs) Handles btnQuitarDeDepositoVencidos.Click
        ' Only the first selected lot's warehouse is taken out of the destination choices.
        Dim prodLote = LstProdSeleccionados.First
        Dim depo = prodLote.deposito_id

        Dim dpst As New deposito
        Dim frmDpst As New FrmIngresar("Indique el depósito destino", "Depósito",
                                        ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(d) d.Sector.vEsTipoVenta AndAlso Not d.id = depo),
                                        "id", "nombre", "", "Depósito Destino")
        ClsEstilo.AplicarEstilo(frmDpst, ClsVariablesSesion.Instancia)
        If frmDpst.ShowDialog = DialogResult.OK Then
            dpst = frmDpst.Tag

            ' Same quantity rule as for the expiry date: asked only for a single lot, otherwise 0
            ' is passed.
            Dim cnt As Decimal = 0
            If LstProdSeleccionados.Count = 1 Then
                Dim prdLote As producto_lote = (LstProdSeleccionados.First)
                Dim msg As String = "Indique la cantidad del Producto a Quitar"
                msg &= $" (No puede ser mayor a {prdLote.cantidad})."
                Dim frmCant As New FrmIngresar(msg, "Cantidad",
                                 prdLote.cantidad, "D"c, prdLote.cantidad, True, False)
                ClsEstilo.AplicarEstilo(frmCant, ClsVariablesSesion.Instancia)
                If frmCant.ShowDialog = DialogResult.OK Then
                    If IsNumeric(frmCant.Tag) Then
                        cnt = frmCant.Tag
                    End If
                Else
                    Exit Sub
                End If
            End If

            If MessageBox.Show("¿Está seguro de que desea mover los Lote de Productos seleccionados?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim res As Boolean
                ' Same commit-or-rollback pattern as the expiry-date change, with the chosen
                ' destination warehouse id passed to MoverProductoLote.
                Cls.IniciarTrn()
                Try
                    Cls.MoverProductoLote(LstProdSeleccionados, dpst.id, cnt)
                    Cls.gettrn.Commit()
                    res = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try

                If res Then
                    MessageBox.Show("Se actualizaron los datos correctamente.",
                                    "Éxito",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscar_Click(sender, e)
                End If
            End If
        End If
    End Sub


#End Region
#End Region


End Class
