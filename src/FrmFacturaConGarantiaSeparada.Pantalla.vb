Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports modEstilos

Partial Public Class FrmFacturaConGarantiaSeparada

    ''' <summary>Factura de productos y factura de garantías, separadas, de una prefactura.</summary>
    Public Sub New(prefactura As prefactura, conciliado As Boolean)
        InitializeComponent()
        ' ClsFV holds both invoices, and the prefactura is kept both there and on the form because
        ' CargarTipoYPtoVta reads the client's IVA from the form's copy.
        ClsFV = New ClsFacturaVta
        ClsFV.Prefactura = prefactura
        Me.Prefactura = prefactura
        ' The conciliado flag is stored on ClsFV.Factura before Load runs, because
        ' CargarTipoYPtoVta reads it to choose invoice types and filter points of sale.
        ClsFV.Factura.conciliado = conciliado
        lstPVprobadosProd = New List(Of pto_vta)
        lstPVprobadosGarantia = New List(Of pto_vta)
        Text = "Facturar con garantía separada - Prefactura " & prefactura.nro_prefactura
    End Sub

    Private Sub FrmFacturaConGarantiaSeparada_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEst = New ClsEstilo
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' The grid's default colours are captured once here so that dgvLineas_DataBindingComplete
        ' can reapply them to every row of both line grids after each rebinding.
        colFore = dgvFacturaProductosLinea.DefaultCellStyle.ForeColor
        colBack = dgvFacturaProductosLinea.DefaultCellStyle.BackColor
        colSelFore = dgvFacturaProductosLinea.DefaultCellStyle.SelectionForeColor
        colSelBack = dgvFacturaProductosLinea.DefaultCellStyle.SelectionBackColor

        ' Setting a combo's DataSource raises SelectedIndexChanged, so refreshing is switched off
        ' while the combos fill, and CargarFacturas then runs once explicitly after both pairs are
        ' loaded.
        refrescarPV = False
        CargarTipoYPtoVta(cbxTipoFactProd, cbxPtoVtaFactProd)
        CargarTipoYPtoVta(cbxTipoFactGarantia, cbxPtoVtaFactGarantia)
        refrescarPV = True
        abrioForm = True
        CargarFacturas()
    End Sub

    Private Sub CargarTipoYPtoVta(cbxTipo As ComboBox, cbxPtoVta As ComboBox)
        ' A conciliado invoice gets the types allowed for the company's and the client's IVA
        ' conditions; otherwise the only type offered is "X".
        If ClsFV.Factura.conciliado Then
            cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Prefactura.Entidad.iva, False, False, True, True, True)
        Else
            cbxTipo.DataSource = New List(Of String) From {"X"}
        End If
        cbxPtoVta.ValueMember = "id"
        cbxPtoVta.DisplayMember = "vNro"
        ' Only points of sale of the branch whose conciliado flag matches the invoice's are
        ' offered.
        cbxPtoVta.DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(pv) pv.conciliado = ClsFV.Factura.conciliado)
        FuncUtiles.cbxAjustaAncho(cbxPtoVta)
    End Sub

    ''' <summary>Propone el número siguiente de cada punto de venta y arma las dos facturas desde la prefactura.</summary>
    Private Sub CargarFacturas()
        Dim pvP = TryCast(cbxPtoVtaFactProd.SelectedItem, pto_vta)
        Dim pvG = TryCast(cbxPtoVtaFactGarantia.SelectedItem, pto_vta)
        ' If either combo has no selection, for example because the filter left its list empty,
        ' nothing is loaded and the previous numbers stay.
        If pvP Is Nothing OrElse pvG Is Nothing Then Exit Sub
        ' The number is padded with zeros to 8 characters, so 123 becomes "00000123".
        txtNroFactProd.Text = FuncUtiles.CerosAIzq(ClsFV.Factura.ReturnLastNro(ClsVariablesSesion.Instancia.Sucursal.id, cbxTipoFactProd.Text, pvP.conciliado, pvP.id), 8, "0")
        Dim nroG As Integer = ClsFV.Factura.ReturnLastNro(ClsVariablesSesion.Instancia.Sucursal.id, cbxTipoFactGarantia.Text, pvG.conciliado, pvG.id)
        ' When both invoices share the point of sale and type, both lookups return the same
        ' number, so the guarantee invoice takes the next one: with 45 returned, products get
        ' 00000045 and guarantees get 00000046.
        If pvG.id = pvP.id AndAlso cbxTipoFactGarantia.Text = cbxTipoFactProd.Text Then nroG += 1
        txtNroFactGarantia.Text = FuncUtiles.CerosAIzq(nroG, 8, "0")
        Try
            ClsFV.CargarFacturasSeparadasFromPrefactura(pvG, txtNroFactGarantia.Text, pvP, txtNroFactProd.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnAceptar.Enabled = False
            Exit Sub
        End Try
        ' The types are copied from the combos after the invoices are built.
        ClsFV.FacturaDeProductos.tipo = cbxTipoFactProd.Text
        ClsFV.FacturaDeGarantias.tipo = cbxTipoFactGarantia.Text
        ActualizarNroFactura()
        ' The grids get filtered copies that leave out lines whose EstadoFila is "D".
        dgvFacturaProductosLinea.DataSource = ClsFV.FacturaDeProductos.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
        dgvFacturaGarantiaLineas.DataSource = ClsFV.FacturaDeGarantias.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
        ' The same IVA check that shows this warning also stops btnAceptar_Click before saving.
        lblAdvertenciaIVADiferentes.Visible = Not ClsFV.ControlarIVAFactGarantiaSeparada()
    End Sub

    ''' <summary>
    ''' This single handler serves all four combos, so changing any type or point of sale rebuilds
    ''' both invoices and overwrites any numbers typed by hand.
    ''' </summary>
    Private Sub cbxPtoVtaFactProd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVtaFactProd.SelectedIndexChanged, cbxPtoVtaFactGarantia.SelectedIndexChanged, cbxTipoFactProd.SelectedIndexChanged, cbxTipoFactGarantia.SelectedIndexChanged
        erpWarning.SetError(CType(sender, Control), Nothing)
        If refrescarPV AndAlso abrioForm Then CargarFacturas()
    End Sub

    ''' <summary>Al volver a la pestaña se refrescan las dos facturas.</summary>
    Private Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcPestanias.SelectedIndexChanged
        If tbcPestanias.SelectedTab Is tbpPrefacturas AndAlso abrioForm Then ActualizarNroFactura()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>Completa los pagos, controla el IVA y guarda las dos facturas en una transacción, con la garantía contabilizada con el número de la de productos.</summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        intentaGuardar = True
        ' The error is always shown on the products number box, even when only the guarantees
        ' number is invalid.
        If Not IsNumeric(txtNroFactProd.Text) OrElse Not IsNumeric(txtNroFactGarantia.Text) Then
            erpWarning.SetError(txtNroFactProd, "Indique los números de las facturas")
            Exit Sub
        End If
        ActualizarNroFactura()
        ' ClsFV.Factura is pointed at each invoice in turn before ControlarPagos is called for it,
        ' and a True result cancels the save.
        ClsFV.Factura = ClsFV.FacturaDeProductos
        If ControlarPagos(cbxTipoFactProd) Then Exit Sub
        ClsFV.Factura = ClsFV.FacturaDeGarantias
        If ControlarPagos(cbxTipoFactGarantia) Then Exit Sub
        If Not ClsFV.ControlarIVAFactGarantiaSeparada() Then Exit Sub
        ' The default button is No, so pressing Enter does not confirm the save.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        Dim msj As String = ""
        ' Both invoices and the guarantee account update share one transaction, so an exception in
        ' any step rolls back all of them.
        ClsFV.IniciarTrn()
        Try
            ClsFV.Factura = ClsFV.FacturaDeProductos
            ' Only the products invoice passes FacturaSinStock(); the guarantees invoice always
            ' passes False.
            ClsFV.PersistirFacturaVenta(FacturaSinStock(), False, msj)
            ClsFV.Factura = ClsFV.FacturaDeGarantias
            ClsFV.PersistirFacturaVenta(False, False, msj)
            ActualizarCuentaContableGarantia()
            ClsFV.gettrn.Commit()
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            ' The error message includes the text collected in msj during persistence.
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message & vbNewLine & msj, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        ' Listeners are notified only after the commit succeeds.
        RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.NUEVO)
        ' The success message shows both invoice numbers joined with " / ".
        frmMje = New FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, ClsFV.FacturaDeProductos.nro_factura & " / " & ClsFV.FacturaDeGarantias.nro_factura,
                                  MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
        frmMje.ShowDialog()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturaProductosLinea.DataBindingComplete, dgvFacturaGarantiaLineas.DataBindingComplete
        For Each row As DataGridViewRow In CType(sender, DataGridView).Rows
            row.DefaultCellStyle.ForeColor = colFore
            row.DefaultCellStyle.BackColor = colBack
            row.DefaultCellStyle.SelectionForeColor = colSelFore
            row.DefaultCellStyle.SelectionBackColor = colSelBack
        Next
    End Sub

#Region "Controles"

    ''' <summary>
    ''' Each column's Name is set to its bound property, and giving a format also right-aligns the
    ''' cells, as for "C2" and "N2" amounts.
    ''' </summary>
    Private Shared Sub Columna(c As DataGridViewTextBoxColumn, propiedad As String, titulo As String, Optional formato As String = "")
        c.DataPropertyName = propiedad
        c.HeaderText = titulo
        c.Name = propiedad
        c.ReadOnly = True
        If formato <> "" Then
            c.DefaultCellStyle.Format = formato
            c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
    End Sub

    Private Shared Sub Grilla(dgv As DataGridView, ParamArray columnas() As DataGridViewColumn)
        ' With automatic column generation off, the grid shows only the columns passed in,
        ' whatever other properties the bound objects have.
        dgv.AutoGenerateColumns = False
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        dgv.ReadOnly = True
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv.RowHeadersVisible = False
        dgv.Dock = DockStyle.Fill
        dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgv.Columns.AddRange(columnas)
    End Sub

    Private Shared Sub Combo(cbx As ComboBox, x As Integer, y As Integer, ancho As Integer)
        ' DropDownList prevents typing a type or point of sale that is not in the list, so
        ' SelectedItem in CargarFacturas is always one of the bound pto_vta objects or Nothing.
        cbx.DropDownStyle = ComboBoxStyle.DropDownList
        cbx.Location = New Point(x, y)
        cbx.Width = ancho
    End Sub

    Private Sub InitializeComponent()
        components = New Container
        spcGeneral = New SplitContainer : pnlTipoNroFacturas = New Panel : tbcPestanias = New TabControl : tbpPrefacturas = New TabPage
        spcGeneralDeFacturas = New SplitContainer : spcFacturaDeProductos = New SplitContainer : spcFacturaDeGarantias = New SplitContainer
        gbxFacturaProductos = New GroupBox : gbxFacturaProductosLineas = New GroupBox : gbxFacturaGarantia = New GroupBox : gbxFacturaGarantiaLineas = New GroupBox
        dgvFacturaProductos = New DataGridView : dgvFacturaProductosLinea = New DataGridView : dgvFacturaGarantia = New DataGridView : dgvFacturaGarantiaLineas = New DataGridView
        ToolTip1 = New ToolTip(components) : erpWarning = New ErrorProvider(components)
        lblCompFactProd = New Label : Label5 = New Label : lblCompFactGarantia = New Label : Label2 = New Label : lblAdvertenciaIVADiferentes = New Label
        cbxTipoFactProd = New ComboBox : cbxPtoVtaFactProd = New ComboBox : txtNroFactProd = New TextBox
        cbxTipoFactGarantia = New ComboBox : cbxPtoVtaFactGarantia = New ComboBox : txtNroFactGarantia = New TextBox
        btnAceptar = New Button : btnCancelar = New Button
        colTipo = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn5 = New DataGridViewTextBoxColumn : colFacNro = New DataGridViewTextBoxColumn
        colCliente = New DataGridViewTextBoxColumn : totalDataGridView = New DataGridViewTextBoxColumn : colPago = New DataGridViewTextBoxColumn
        SucursalNombre = New DataGridViewTextBoxColumn : UsuarioNombre = New DataGridViewTextBoxColumn : observacion = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn6 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn7 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn11 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn12 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn13 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn14 = New DataGridViewTextBoxColumn
        Cantidad = New DataGridViewTextBoxColumn : codBarra = New DataGridViewTextBoxColumn : descripcion = New DataGridViewTextBoxColumn : colBultos = New DataGridViewTextBoxColumn
        Precio = New DataGridViewTextBoxColumn : bonificacion = New DataGridViewTextBoxColumn : colPrefacLinInteres = New DataGridViewTextBoxColumn : IVA = New DataGridViewTextBoxColumn
        SubTotal = New DataGridViewTextBoxColumn : producto_id = New DataGridViewTextBoxColumn : trabajo_orden_id = New DataGridViewTextBoxColumn
        promocion_linea_id = New DataGridViewTextBoxColumn : producto = New DataGridViewTextBoxColumn : colLinPrefacturaLinea = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn15 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn16 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn17 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn18 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn19 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn20 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn21 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn22 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn23 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn24 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn25 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn26 = New DataGridViewTextBoxColumn
        DataGridViewTextBoxColumn27 = New DataGridViewTextBoxColumn : DataGridViewTextBoxColumn28 = New DataGridViewTextBoxColumn

        ' Encabezados: factura de productos y factura de garantías.
        Columna(colTipo, "tipo", "Tipo") : Columna(colFacNro, "nro_factura", "Número") : Columna(colCliente, "AyNentidad", "Cliente")
        Columna(totalDataGridView, "v_TotalFactura", "Total", "C2") : Columna(observacion, "observacion", "Observaciones")
        Columna(DataGridViewTextBoxColumn1, "tipo", "Tipo") : Columna(DataGridViewTextBoxColumn2, "nro_factura", "Número") : Columna(DataGridViewTextBoxColumn3, "AyNentidad", "Cliente")
        Columna(DataGridViewTextBoxColumn6, "v_TotalFactura", "Total", "C2") : Columna(DataGridViewTextBoxColumn7, "observacion", "Observaciones")
        Grilla(dgvFacturaProductos, colTipo, colFacNro, colCliente, totalDataGridView, observacion)
        Grilla(dgvFacturaGarantia, DataGridViewTextBoxColumn1, DataGridViewTextBoxColumn2, DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn6, DataGridViewTextBoxColumn7)

        ' Líneas de cada factura.
        Columna(Cantidad, "cantidad", "Cant.", "N2") : Columna(codBarra, "cod_bar", "Código") : Columna(descripcion, "descripcion", "Descripción")
        Columna(Precio, "precio", "Precio", "C2") : Columna(bonificacion, "bonificacion", "Bonif.", "C2") : Columna(IVA, "iva", "IVA", "N2") : Columna(SubTotal, "v_Subtotal", "Subtotal", "C2")
        Columna(DataGridViewTextBoxColumn15, "cantidad", "Cant.", "N2") : Columna(DataGridViewTextBoxColumn16, "cod_bar", "Código") : Columna(DataGridViewTextBoxColumn17, "descripcion", "Descripción")
        Columna(DataGridViewTextBoxColumn18, "precio", "Precio", "C2") : Columna(DataGridViewTextBoxColumn19, "bonificacion", "Bonif.", "C2") : Columna(DataGridViewTextBoxColumn20, "iva", "IVA", "N2")
        Columna(DataGridViewTextBoxColumn21, "v_Subtotal", "Subtotal", "C2")
        Grilla(dgvFacturaProductosLinea, Cantidad, codBarra, descripcion, Precio, bonificacion, IVA, SubTotal)
        Grilla(dgvFacturaGarantiaLineas, DataGridViewTextBoxColumn15, DataGridViewTextBoxColumn16, DataGridViewTextBoxColumn17, DataGridViewTextBoxColumn18,
               DataGridViewTextBoxColumn19, DataGridViewTextBoxColumn20, DataGridViewTextBoxColumn21)

        gbxFacturaProductos.Text = "Factura de productos" : gbxFacturaProductos.Dock = DockStyle.Fill : gbxFacturaProductos.Controls.Add(dgvFacturaProductos)
        gbxFacturaProductosLineas.Text = "Líneas" : gbxFacturaProductosLineas.Dock = DockStyle.Fill : gbxFacturaProductosLineas.Controls.Add(dgvFacturaProductosLinea)
        gbxFacturaGarantia.Text = "Factura de garantías" : gbxFacturaGarantia.Dock = DockStyle.Fill : gbxFacturaGarantia.Controls.Add(dgvFacturaGarantia)
        gbxFacturaGarantiaLineas.Text = "Líneas" : gbxFacturaGarantiaLineas.Dock = DockStyle.Fill : gbxFacturaGarantiaLineas.Controls.Add(dgvFacturaGarantiaLineas)

        spcFacturaDeProductos.Dock = DockStyle.Fill : spcFacturaDeProductos.Orientation = Orientation.Horizontal
        spcFacturaDeProductos.Panel1.Controls.Add(gbxFacturaProductos) : spcFacturaDeProductos.Panel2.Controls.Add(gbxFacturaProductosLineas)
        spcFacturaDeGarantias.Dock = DockStyle.Fill : spcFacturaDeGarantias.Orientation = Orientation.Horizontal
        spcFacturaDeGarantias.Panel1.Controls.Add(gbxFacturaGarantia) : spcFacturaDeGarantias.Panel2.Controls.Add(gbxFacturaGarantiaLineas)
        spcGeneralDeFacturas.Dock = DockStyle.Fill
        spcGeneralDeFacturas.Panel1.Controls.Add(spcFacturaDeProductos) : spcGeneralDeFacturas.Panel2.Controls.Add(spcFacturaDeGarantias)

        tbpPrefacturas.Text = "Facturas" : tbpPrefacturas.Controls.Add(spcGeneralDeFacturas)
        tbcPestanias.Dock = DockStyle.Fill : tbcPestanias.TabPages.Add(tbpPrefacturas)

        lblCompFactProd.Text = "Productos:" : lblCompFactProd.Location = New Point(8, 12) : lblCompFactProd.AutoSize = True
        Combo(cbxTipoFactProd, 90, 8, 45) : Combo(cbxPtoVtaFactProd, 140, 8, 90)
        Label5.Text = "Nro:" : Label5.Location = New Point(236, 12) : Label5.AutoSize = True
        txtNroFactProd.Location = New Point(270, 8) : txtNroFactProd.Width = 90
        lblCompFactGarantia.Text = "Garantías:" : lblCompFactGarantia.Location = New Point(8, 42) : lblCompFactGarantia.AutoSize = True
        Combo(cbxTipoFactGarantia, 90, 38, 45) : Combo(cbxPtoVtaFactGarantia, 140, 38, 90)
        Label2.Text = "Nro:" : Label2.Location = New Point(236, 42) : Label2.AutoSize = True
        txtNroFactGarantia.Location = New Point(270, 38) : txtNroFactGarantia.Width = 90
        lblAdvertenciaIVADiferentes.Text = "Hay líneas con IVA cero en una factura conciliada." : lblAdvertenciaIVADiferentes.ForeColor = Color.DarkRed
        lblAdvertenciaIVADiferentes.Location = New Point(380, 12) : lblAdvertenciaIVADiferentes.AutoSize = True : lblAdvertenciaIVADiferentes.Visible = False
        btnAceptar.Text = "Aceptar" : btnAceptar.Location = New Point(380, 36)
        btnCancelar.Text = "Cancelar" : btnCancelar.Location = New Point(460, 36) : btnCancelar.DialogResult = DialogResult.Cancel
        pnlTipoNroFacturas.Dock = DockStyle.Fill
        pnlTipoNroFacturas.Controls.AddRange({lblCompFactProd, cbxTipoFactProd, cbxPtoVtaFactProd, Label5, txtNroFactProd,
                                              lblCompFactGarantia, cbxTipoFactGarantia, cbxPtoVtaFactGarantia, Label2, txtNroFactGarantia,
                                              lblAdvertenciaIVADiferentes, btnAceptar, btnCancelar})

        spcGeneral.Dock = DockStyle.Fill : spcGeneral.Orientation = Orientation.Horizontal : spcGeneral.FixedPanel = FixedPanel.Panel1
        spcGeneral.Panel1.Controls.Add(pnlTipoNroFacturas) : spcGeneral.Panel2.Controls.Add(tbcPestanias)

        ClientSize = New Size(1000, 600)
        Controls.Add(spcGeneral)
        spcGeneral.SplitterDistance = 70
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        StartPosition = FormStartPosition.CenterParent
        Name = "FrmFacturaConGarantiaSeparada"
        Text = "Facturar con garantía separada"
    End Sub

#End Region

End Class
