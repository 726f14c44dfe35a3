' Option Compare Text makes the = and <> string comparisons in this file case-insensitive. The
' form edits one presupuesto held in Cls, which can be new, tied to a given client, an existing
' record, or a duplicate of one. Load binds the line grid through bgsLineas and fills the header,
' the client panel and the payment combo. Every action that changes lines works on
' Cls.PresupuestoLinea. It then rebinds bgsLineas to the lines not marked "D", resets the bindings
' and calls SelectionChanged, so the grid, the row decorations, the total and the selected line
' stay in step. Saving validates the child controls, copies the header fields, persists inside a
' transaction, prints new records, and then either resets the form or closes it.
Option Compare Text
Imports modEntities
Imports modFunciones
Imports modEstilos

Public Class FrmPresupuesto

    ''' <summary>
    ''' Holds the presupuesto being edited, the currently selected line (PresupuestoLinea) and the
    ''' transaction used on save. ReiniciarPantalla replaces the whole object, so no other field
    ''' keeps a reference to it.
    ''' </summary>
    Private Cls As New ClsPresupuesto
    ''' <summary>
    ''' Sits between the line list and the grid. After each edit its DataSource becomes a new
    ''' filtered copy, so rows marked "D" drop out of the grid but stay in lstPresupuestoLinea for
    ''' persistence.
    ''' </summary>
    Private bgsLineas As New System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Defaults to True, and only the editing constructor can change it. Load reads it to show or
    ''' hide the amount columns, the total and the promotion buttons.
    ''' </summary>
    Private mostrarCostos As Boolean = True

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Opens a presupuesto fixed to one client. The client button is disabled so the user can't
    ''' swap or remove that client, and ReiniciarPantalla checks this disabled state to carry the
    ''' client into the next presupuesto.
    ''' </summary>
    Public Sub New(ByVal Cliente As cliente)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls.Presupuesto.Cliente = Cliente
        Cls.Presupuesto.entidad_id = Cliente.id
        btnBuscarCliente.Enabled = False
    End Sub

    Public Sub New(ByVal Presupuesto As presupuesto, ByVal mostrarCostos As Boolean, Optional duplicar As Boolean = False)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls.Presupuesto = Presupuesto
        ' The loaded record is marked "U" so persistence treats it as an update, unless duplicar
        ' changes the mark just below.
        Cls.Presupuesto.EstadoFila = "U"c
        Me.mostrarCostos = mostrarCostos
        Name = "FrmPresupuestoVehiculoModif"
        ' Duplicating turns the record into a new one: it is marked "N", its id and its lines' ids
        ' are set to 0, it takes the session's user and branch, and it drops its links to orders
        ' and deliveries. Each line is repriced from its job price or from the product's current
        ' sale price.
        If duplicar Then
            Cls.Presupuesto.EstadoFila = "N"c
            With Cls.Presupuesto
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                For Each l In .lstPresupuestoLinea
                    ' When a line has both ids, the job price wins. A line with both ids at 0
                    ' keeps its old price.
                    If l.trabajo_precio_id <> 0 Then
                        l.precio = l.TrabajoPrecio.precio
                    ElseIf l.producto_id <> 0 Then
                        l.precio = l.Producto.vPrecioVta
                    End If
                    l.id = 0
                    l.lstOrdenTrabajo = Nothing
                    l.lstOrdenProducto = Nothing
                Next
                .id = 0
                .lstOrdenEntrega = Nothing
            End With
        End If
    End Sub

    Private Sub FrmPresupuesto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim estilo As New modEstilos.ClsEstilo(Nothing)
        estilo.AplicarEstilo(Me, False)
        estilo.AddHotKey(Me, btnBuscarTrabajos, "BUSCAR", "Buscar trabajo")
        estilo.AddHotKey(Me, btnBuscarProductos, "BUSCAR2", "Buscar producto")
        ' With auto-generation off, only the designer's columns appear.
        dgvPresupuestoLinea.AutoGenerateColumns = False
        ' The first binding uses the full list, including any lines marked "D". Later handlers
        ' bind filtered copies instead.
        bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea
        dgvPresupuestoLinea.DataSource = bgsLineas
        Text = ""
        ' Only a saved record (id > 0) gets the "Modificación de" prefix, so a duplicate, whose id
        ' is 0, reads as new.
        If Cls.Presupuesto.id > 0 Then
            Text = "Modificación de "
        End If
        Text = Text & "Presupuesto para " & Cls.Presupuesto.vClienteVehiculo
        CargarPresupuesto()

        colImporte.Visible = mostrarCostos
        colDescuento.Visible = mostrarCostos
        colSubTotal.Visible = mostrarCostos
        lblTitTotal.Visible = mostrarCostos
        lblTotal.Visible = mostrarCostos
        btnDescuento.Visible = mostrarCostos
        btnRecargo.Visible = mostrarCostos
        btnQuitarPromo.Visible = mostrarCostos

        ' The client can be changed only while the button is already enabled and no line is tied
        ' to an order. Nothing in this form enables the button again once it is off.
        btnBuscarCliente.Enabled = btnBuscarCliente.Enabled AndAlso Not Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.vOrden.id > 0)
        ' The second panel of spcAgregarLinea collapses or expands according to the
        ' OCULTAR_PRESUPUESTO_TRABAJO parameter, which defaults to 1.
        spcAgregarLinea.Panel2Collapsed = parametro.GetValor("OCULTAR_PRESUPUESTO_TRABAJO", 1, "Determina si se hacen o no presupuesto a trabajos")
        txtProducto.Select()
    End Sub

    Private Sub CargarFormasPago()
        ' The id is read before DataSource is assigned. Binding the list fires
        ' SelectedIndexChanged, and that handler overwrites forma_pago_id with the first item
        ' offered.
        Dim fpNom = Cls.Presupuesto.forma_pago_id
        With cbxFormaPago
            .ValueMember = "id"
            .DisplayMember = "nombre"
            ' A payment form is offered only when it is enabled for the session's branch, carries
            ' the additional comprobante = PRESUPUESTO, and the client accepts its tipo through
            ' OperaCon.
            Dim l = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.lst_forma_pago_sucursal.Exists(Function(y) y.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And x.hasAdicional("comprobante", "PRESUPUESTO") And Cls.Presupuesto.Cliente.OperaCon(x.tipo))
            .DataSource = l
            ' The earlier choice is restored only if it is still offered. Otherwise the combo
            ' keeps its first item, or none when the list is empty.
            If fpNom > 0 AndAlso l.Exists(Function(x) x.id = fpNom) Then
                .SelectedValue = fpNom
            End If
        End With
    End Sub
    Private Sub CargarPresupuesto()
        With Cls.Presupuesto
            ' A saved record shows its stored date and number. A new one shows today's date and a
            ' number built from the branch number and ReturnLastNro joined by a hyphen. That label
            ' text is what gets saved as nro_presupuesto.
            If .id > 0 Then
                lblFecha.Text = .fechahora.ToShortDateString
                lblNroPresup.Text = .nro_presupuesto
            Else
                lblFecha.Text = ClsMain.FechaHoy
                lblNroPresup.Text = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True) & "-" & FuncUtiles.CerosAIzq(Cls.Presupuesto.ReturnLastNro(), 8, "0", True)
            End If
            txtObservaciones.Text = .observaciones
            MostrarCliente()
        End With
    End Sub
    ''' <summary>
    ''' Switches the client button between remove mode and search mode depending on whether a client
    ''' is set. It then rebuilds the client panel and the payment list, because the forms offered
    ''' depend on the client.
    ''' </summary>
    Private Sub MostrarCliente()
        If Cls.Presupuesto.Cliente.id > 0 Then
            btnBuscarCliente.Image = My.Resources.borrar
            ToolTip1.SetToolTip(btnBuscarCliente, "Quitar cliente")
            lblCliente.Text = Cls.Presupuesto.Cliente.ApeyNom
            lblCliente.Font = New System.Drawing.Font(lblCliente.Font.FontFamily.Name, 8, System.Drawing.FontStyle.Bold)
            lblTitDatosCliente.Visible = False
        Else
            btnBuscarCliente.Image = My.Resources.buscar
            ToolTip1.SetToolTip(btnBuscarCliente, "Buscar cliente")
            lblCliente.Text = "(Sin especificar)"
            lblCliente.Font = New System.Drawing.Font(lblCliente.Font.FontFamily.Name, 8, System.Drawing.FontStyle.Regular)
            lblTitDatosCliente.ForeColor = Color.Gray
            lblTitDatosCliente.Visible = True
        End If
        ' Disposing a child also removes it from the panel, so the loop ends when the collection
        ' is empty and the old table's resources are freed before the new one is added.
        While pnlDatosCliente.Controls.Count > 0
            pnlDatosCliente.Controls(0).Dispose()
        End While
        pnlDatosCliente.Controls.Clear()
        ' The panel is rebuilt even when no client is set (id 0).
        pnlDatosCliente.Controls.Add(modEntidad.ClsCliente.getTableDatosCliente(Cls.Presupuesto.Cliente, Nothing, False, 0))
        CargarFormasPago()
    End Sub

    Private Sub btnBuscarTrabajos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscarTrabajos.Click
        ' The dialog starts from the text typed in txtTrabajo. On OK it returns the chosen
        ' trabajo_precio in its Tag.
        Dim DlgTrabajo As New modServicios.DlgTrabajos(txtTrabajo.Text, True, True, Nothing, 0, Nothing)
        If CType(DlgTrabajo, Form).ShowDialog = Windows.Forms.DialogResult.OK Then
            Cls.AgregarLinea(CType(DlgTrabajo.Tag, trabajo_precio), Nothing)
            ' This is the refresh pattern used after every change: bind a filtered copy, reset the
            ' bindings, then call SelectionChanged directly so Cls.PresupuestoLinea matches the
            ' grid even if the event did not fire.
            bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
            bgsLineas.ResetBindings(False)
            dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
            txtTrabajo.SelectAll()
        End If
    End Sub

    Private Sub txtTrabajo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTrabajo.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter first tries a direct lookup of the typed text. When that finds nothing, it
            ' falls back to the search dialog, which starts from the same text.
            Dim tp As trabajo_precio = Cls.getTrabajoPrecio(txtTrabajo.Text)
            If tp Is Nothing Then
                btnBuscarTrabajos_Click(Nothing, Nothing)
            Else
                Cls.AgregarLinea(tp, Nothing)
                bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                bgsLineas.ResetBindings(False)
                dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                txtTrabajo.SelectAll()
            End If
        End If
    End Sub

    Private Sub btnBuscarProductos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscarProductos.Click
        ' A client is required before a product can be added, because the client's lista_precio_id
        ' is stamped on the product before the line is built.
        If Cls.Presupuesto.Cliente.id > 0 Then
            Dim DlgProductos As New modStock.DlgProducto(ClsVariablesSesion.Instancia, "", txtProducto.Text, Nothing, "", Nothing)
            If CType(DlgProductos, Form).ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim prod As producto = DlgProductos.Tag
                prod.listaPrecioId = Cls.Presupuesto.Cliente.lista_precio_id
                Cls.AgregarLinea(Nothing, prod)
                bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                bgsLineas.ResetBindings(False)
                dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                txtProducto.SelectAll()
            End If
        Else
            MessageBox.Show("Primero Seleccione un Cliente", "Seleccione Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub txtProducto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProducto.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' When getProducto finds nothing, this falls back to the dialog handler, which also
            ' enforces the client requirement.
            Dim prod As producto = Cls.getProducto(txtProducto.Text)
            If prod Is Nothing Then
                btnBuscarProductos_Click(Nothing, Nothing)
            Else
                Cls.AgregarLinea(Nothing, prod)
                bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                bgsLineas.ResetBindings(False)
                dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                txtProducto.SelectAll()
            End If
        End If
    End Sub

    Private Sub txtProducto_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProducto.Enter
        ' The tooltip is shown when focus arrives, not only when the pointer hovers over the box.
        ToolTip1.Show(ToolTip1.GetToolTip(sender), sender)
    End Sub

    ''' <summary>
    ''' Runs after every rebinding and decorates each row: a tooltip with the description, a lock
    ''' icon with the order number for lines that are no longer pending, and the promotion text on
    ''' the discount cell.
    ''' </summary>
    Private Sub dgvPresupuestoLinea_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestoLinea.DataBindingComplete
        For Each dr As DataGridViewRow In dgvPresupuestoLinea.Rows
            ' Cls.PresupuestoLinea serves as the loop variable here, which is why SelectionChanged
            ' runs after the loop to point it back at the grid's current row.
            Cls.PresupuestoLinea = dr.DataBoundItem
            dr.Cells(colDescripcion.Index).ToolTipText = Cls.PresupuestoLinea.descripcion
            If Cls.PresupuestoLinea.vPendiente Then
                dr.Cells(colOT.Index).Value = My.Resources.vacio
                dr.Cells(colOT.Index).ToolTipText = ""
            Else
                dr.Cells(colOT.Index).Value = My.Resources.lock
                dr.Cells(colOT.Index).ToolTipText = "Orden de Trabajo Nro: " & Cls.PresupuestoLinea.vOrden.nro_orden
            End If
            If Cls.PresupuestoLinea.promocion_linea_id > 0 Then dr.Cells(colDescuento.Index).ToolTipText = Cls.PresupuestoLinea.PromocionLinea.vDescripcionLarga Else dr.Cells(colDescuento.Index).ToolTipText = ""
        Next
        dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
        ' The OT column is hidden unless the record is saved and has at least one line that is no
        ' longer pending. Nothing here makes the column visible again.
        If Not (Cls.Presupuesto.id <> 0 AndAlso Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(p) Not p.vPendiente)) Then colOT.Visible = False
        ' Because the total is recomputed here, any change that rebinds bgsLineas also refreshes
        ' it. The "{0:c}" format uses the current culture's currency.
        lblTotal.Text = String.Format("{0:c}", Cls.Presupuesto.vPrecioTotal)
    End Sub

    Private Sub btnBuscarCliente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscarCliente.Click
        ' This button toggles: with a client set, a click removes it, and without one, it opens
        ' the search dialog.
        If Cls.Presupuesto.Cliente.id > 0 Then
            Cls.Presupuesto.entidad_id = 0
            Cls.Presupuesto.Cliente = Nothing
        Else
            Dim DlgCliente As New modEntidad.DlgCliente
            If CType(DlgCliente, Form).ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim cli As New cliente
                cli = DlgCliente.Tag
                ' The warning appears only when the vehicle is saved, has associated clients, and
                ' the chosen client is not among them. If the user declines, the client stays
                ' unset.
                If Cls.Presupuesto.Vehiculo.id > 0 AndAlso Cls.Presupuesto.Vehiculo.lstClienteVehiculo.Count > 0 AndAlso Cls.Presupuesto.Vehiculo.lstClienteVehiculo.Find(Function(x) x.cliente_id = cli.id) Is Nothing Then
                    Dim m = ""
                    m = "Vehículo: " & Cls.Presupuesto.Vehiculo.vChapaMarcaModelo & vbNewLine & vbNewLine & "Clientes asociados: " & vbNewLine
                    For Each cv In Cls.Presupuesto.Vehiculo.lstClienteVehiculo
                        m = m & "         - " & cv.Cliente.ApeyNom & ", DNI: " & cv.Cliente.nro_documento & vbNewLine
                    Next
                    m = m & vbNewLine & vbNewLine & "*Si Guarda el presupuesto con un cliente distinto, este se asociará al vehículo. " & vbNewLine & " Para más información vaya a la Gestión de Vehículos"
                    Dim fInf = New FrmInfo("Advertencia", m, "¿Desea seleccionar el cliente de todas formas?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, False)
                    If CType(fInf, Form).ShowDialog = Windows.Forms.DialogResult.Yes Then
                        Cls.Presupuesto.Cliente = cli
                        txtTrabajo.Select()
                    End If
                Else
                    Cls.Presupuesto.Cliente = cli
                    txtTrabajo.Select()
                End If
            End If
        End If
        ' The display is refreshed even when the dialog was cancelled.
        MostrarCliente()
    End Sub

    Private Sub dgvPresupuestoLinea_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPresupuestoLinea.SelectionChanged
        ' Position is -1 when the list is empty, and the selected line then becomes Nothing. Every
        ' line action depends on this field matching the grid.
        If bgsLineas.Position > -1 Then
            Cls.PresupuestoLinea = bgsLineas.Item(bgsLineas.Position)
        Else
            Cls.PresupuestoLinea = Nothing
        End If
    End Sub

    Private Sub cmsLineas_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsLineas.Opening
        ' The menu does not open without a current row, since every item acts on
        ' Cls.PresupuestoLinea.
        If dgvPresupuestoLinea.CurrentRow Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If
        With Cls.PresupuestoLinea
            ' A product line's price is editable when ProductoModificable accepts the product. A
            ' job line's price is editable when its marca contains "PRECIO MODIFICABLE".
            Dim prodRub = (.producto_id > 0 AndAlso ClsPresupuesto.ProductoModificable(.Producto))
            btnModificarDescripcion.Enabled = .vOrden.id = 0 AndAlso .trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("DESCRIPCION MODIFICABLE")
            Dim precMod As Boolean = prodRub OrElse (Cls.PresupuestoLinea.trabajo_precio_id > 0 AndAlso Cls.PresupuestoLinea.TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE"))
            btnModificarPrecio.Visible = If(.vOrden.id <> 0, False, precMod)
            ' A line tied to an order (vOrden.id <> 0) can't be removed and can't get promotions
            ' or edits.
            btnQuitarLinea.Enabled = .vOrden.id = 0
            btnDescuento.Enabled = .vOrden.id = 0
            btnRecargo.Enabled = .vOrden.id = 0
            btnQuitarPromo.Enabled = .vOrden.id = 0
            ' A line holds at most one promotion, so with one applied only removal is offered. The
            ' label follows the sign: a positive descuento is a discount and a negative one is a
            ' surcharge.
            If .descuento <> 0 Then
                btnQuitarPromo.Visible = True
                btnQuitarPromo.Text = "Quitar " & IIf(.descuento > 0, "Descuento", "Recargo")
                btnRecargo.Visible = False
                btnDescuento.Visible = False
            Else
                btnQuitarPromo.Visible = False
                ' Without a promotion, discount and surcharge are offered for products and for job
                ' lines whose price is not editable.
                btnRecargo.Visible = (.producto_id > 0 Or Not precMod)
                btnDescuento.Visible = (.producto_id > 0 Or Not precMod)
            End If
        End With
    End Sub

    Private Sub btnModificarDescripcion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarDescripcion.Click
        With Cls.PresupuestoLinea
            ' These conditions are checked again here because a double-click reaches this handler
            ' without going through the menu.
            If Cls.SePuedeModificarLinea AndAlso .trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("DESCRIPCION MODIFICABLE") Then
                Dim fIngresar As New FrmIngresar("Indique la nueva descripción para:  " & Cls.PresupuestoLinea.vDescripcionOriginal & ".", "Descripción", Cls.PresupuestoLinea.descripcion, "S", 0, True, True)
                ClsEstilo.AplicarEstilo(fIngresar, ClsVariablesSesion.Instancia)
                If CType(fIngresar, Form).ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' This splits the line by quantity. If the line has 5 units and the user
                    ' chooses 2, a clone keeps the other 3 with the old description as a new row
                    ' ("N", id 0), and the selected line becomes 2 units with the new description.
                    ' An answer of 0 changes nothing.
                    Dim cantidad = ClsFacturaVta.getCantidad(Cls.PresupuestoLinea.cantidad, "Indicar Descripción", "Indique a cuántas unidades de la línea desea indicar esta descripción")
                    If cantidad > 0 Then
                        If cantidad <> Cls.PresupuestoLinea.cantidad Then
                            Dim pl = Cls.PresupuestoLinea.Clone
                            pl.cantidad -= cantidad
                            pl.id = 0
                            pl.EstadoFila = "N"c
                            Cls.Presupuesto.lstPresupuestoLinea.Add(pl)
                        End If
                        Cls.PresupuestoLinea.cantidad = cantidad
                        Cls.PresupuestoLinea.descripcion = fIngresar.Tag
                        bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                        bgsLineas.ResetBindings(False)
                        dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub btnModificarPrecio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarPrecio.Click
        With Cls.PresupuestoLinea
            ' These are the same price conditions the menu uses, checked again before the price
            ' dialog opens.
            If (dgvPresupuestoLinea.CurrentRow IsNot Nothing) AndAlso ((.producto_id > 0 AndAlso ClsPresupuesto.ProductoModificable(.Producto)) OrElse (.trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE"))) Then
                ' The dialog starts from the current unit price rounded to 2 decimals. Its Tag
                ' becomes the new precio.
                Dim fIngresar As New FrmIngresar(.descripcion, "Precio Unitario", Math.Round(.precio, 2), "D", 0, False, True)
                ClsEstilo.AplicarEstilo(fIngresar, ClsVariablesSesion.Instancia)
                If CType(fIngresar, Form).ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The quantity split works as it does for descriptions: the units not chosen
                    ' stay on a cloned new row at the old price.
                    Dim cantidad = ClsFacturaVta.getCantidad(Cls.PresupuestoLinea.cantidad, "Indicar Precio", "Indique a cuántas unidades de la línea desea asignar este precio")
                    If cantidad > 0 Then
                        If cantidad <> Cls.PresupuestoLinea.cantidad Then
                            Dim pl = Cls.PresupuestoLinea.Clone
                            pl.cantidad -= cantidad
                            pl.id = 0
                            pl.EstadoFila = "N"c
                            Cls.Presupuesto.lstPresupuestoLinea.Add(pl)
                        End If
                        Cls.PresupuestoLinea.cantidad = cantidad
                        Cls.PresupuestoLinea.precio = fIngresar.Tag
                        bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                        bgsLineas.ResetBindings(False)
                        dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub dgvPresupuestoLinea_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPresupuestoLinea.DoubleClick
        If dgvPresupuestoLinea.CurrentRow IsNot Nothing Then
            ' A double-click goes to the description edit, which runs its own checks, so a line
            ' that can't be edited is left unchanged.
            btnModificarDescripcion_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnDescuento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDescuento.Click
        AgregarPromocionLinea(True)
    End Sub

    Private Sub btnRecargo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecargo.Click
        AgregarPromocionLinea(False)
    End Sub

    ''' <summary>
    ''' Shared by discount (True) and surcharge (False). The dialog receives the line's current unit
    ''' discount, price, promotion and product, along with the client's entity.
    ''' </summary>
    Private Sub AgregarPromocionLinea(ByVal descuento As Boolean)
        If Cls.SePuedeModificarLinea Then
            Dim fProm = modPermisos.ClsPermisos.loadForm(New DlgPromocion("FACTURA CLIENTE", Cls.PresupuestoLinea.vDescuentoUnitario, Cls.PresupuestoLinea.precio, Cls.PresupuestoLinea.PromocionLinea, descuento, Not descuento, Cls.PresupuestoLinea.Producto, Nothing, Cls.Presupuesto.Cliente.Entidad, Cls.PresupuestoLinea.Producto.MarKa, True, Nothing, Nothing, False), False)
            ' An MDI child can't be shown with ShowDialog, so MdiParent is cleared first.
            fProm.MdiParent = Nothing
            If fProm.ShowDialog = DialogResult.OK Then
                Dim cantidad = ClsFacturaVta.getCantidad(Cls.PresupuestoLinea.cantidad, "Indicar Promoción", "Indique a cuántas unidades de la línea desea indicar " & If(descuento, "el descuento", "el recargo"))
                If cantidad > 0 Then
                    If cantidad <> Cls.PresupuestoLinea.cantidad Then
                        Dim pl = Cls.PresupuestoLinea.Clone
                        pl.cantidad -= cantidad
                        pl.id = 0
                        pl.EstadoFila = "N"c
                        Cls.Presupuesto.lstPresupuestoLinea.Add(pl)
                    End If
                    With Cls.PresupuestoLinea
                        .cantidad = cantidad
                        .PromocionLinea = fProm.Tag
                        .promocion_linea_id = .PromocionLinea.id
                        ' The amount is worked out after the quantity split so it covers only the
                        ' chosen units. A percentage applies to vTotalSinPromo, so 10 on 2,000
                        ' gives 200. Any other type is a fixed amount per unit, so 50 on 3 units
                        ' gives 150.
                        If .PromocionLinea.tipo.ToUpper = "PORCENTAJE" Then
                            .descuento = .PromocionLinea.descuento * .vTotalSinPromo / 100
                        Else
                            .descuento = .PromocionLinea.descuento * .cantidad
                        End If
                    End With
                    bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                    bgsLineas.ResetBindings(False)
                    dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub btnQuitarPromo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitarPromo.Click
        With Cls.PresupuestoLinea
            If dgvPresupuestoLinea.CurrentRow IsNot Nothing AndAlso .descuento <> 0 Then
                ' Clearing the id as well means DataBindingComplete removes the promotion tooltip
                ' and the menu offers discount and surcharge again.
                .descuento = 0
                .promocion_linea_id = 0
                bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                bgsLineas.ResetBindings(False)
                dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
            End If
        End With
    End Sub

    Private Sub btnQuitarLinea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitarLinea.Click
        ' The grid is refreshed only when QuitarLinea reports that it acted.
        If Cls.QuitarLinea Then
            bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
            bgsLineas.ResetBindings(False)
            dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgvPresupuestoLinea_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dgvPresupuestoLinea.Validating
        ' Run by ValidateChildren on save. At least one line not marked "D" is required.
        If Not Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.EstadoFila <> "D") Then
            ErrorProvider1.SetError(dgvPresupuestoLinea, "Agregue al menos una línea")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(dgvPresupuestoLinea, Nothing)
        End If
    End Sub

    Private Sub btnBuscarCliente_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles btnBuscarCliente.Validating
        ' A client is required unless the vehicle reports vDatosCargados.
        If Cls.Presupuesto.Cliente.id = 0 And Not Cls.Presupuesto.Vehiculo.vDatosCargados Then
            ErrorProvider1.SetError(sender, "Indique el cliente")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub btnConfirmar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Captured before persisting, to decide later whether to print.
        Dim insertando = Cls.Presupuesto.id = 0

        ' The grid and client-button Validating handlers can cancel here, and the save then stops
        ' before anything is changed.
        If Me.ValidateChildren = False Then Exit Sub

        With Cls.Presupuesto
            .nro_presupuesto = lblNroPresup.Text.Trim
            .observaciones = txtObservaciones.Text
            .entidad_id = .Cliente.id
            ' The selected item supplies both the payment object and its id.
            .Forma_pago = CType(cbxFormaPago.SelectedItem, forma_pago)
            .forma_pago_id = .Forma_pago.id
            ' The timestamp is overwritten on every save, including edits.
            .fechahora = ClsMain.FechaHora

            If CDbl(parametro.GetValor("USA CLIENTE SUCURSAL", "0", "Si el sistema maneja sucursales para clientes")) = 1 Then
                .cliente_sucursal_id = Cls.Presupuesto.cliente_sucursal_id
            End If

            Dim ok As Boolean = False
            ' Persisting runs inside the transaction from IniciarTrn. On failure it rolls back and
            ' shows the exception text, and the form stays open with its data.
            Cls.IniciarTrn()
            Try
                Cls.PersistirPresupuesto()
                Cls.gettrn.Commit()
                ok = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show(My.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            If ok Then 'Se hizo todo OK:
                MessageBox.Show(My.Resources.EXITO_GUARDAR & vbNewLine & "Presupuesto Nro: " & .nro_presupuesto, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Only records saved for the first time are printed, and duplicates count as first
                ' saves.
                If insertando Then Cls.ImprimirPresupuesto(Me)
                ' A modeless form resets for the next presupuesto. A modal one returns OK to its
                ' caller.
                If Not Me.Modal Then
                    ReiniciarPantalla()
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        End With
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        If MessageBox.Show("¿Está seguro de que desea salir?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            txtTrabajo.Select()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only Cls is replaced, keeping the client while the client button is disabled. mostrarCostos
    ''' and the client button's enabled state carry over.
    ''' </summary>
    Private Sub ReiniciarPantalla()
        Dim clienteActual = Cls.Presupuesto.Cliente
        Cls = New ClsPresupuesto
        If Not btnBuscarCliente.Enabled Then
            Cls.Presupuesto.Cliente = clienteActual
            Cls.Presupuesto.entidad_id = clienteActual.id
        End If
        ' Load runs again so the grid binds to the new Cls's lines and the header, client panel
        ' and payment list are refreshed.
        FrmPresupuesto_Load(Me, New System.EventArgs)
    End Sub


    Private Sub FrmPresupuesto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing always goes ahead even if a Validating handler cancelled, so the empty-lines and
        ' missing-client checks never trap the user in the form.
        e.Cancel = False
    End Sub

    Private Sub cbxFormaPago_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxFormaPago.SelectedIndexChanged
        ' This also fires while the combo is being bound. With no item selected, CInt(Nothing)
        ' stores 0.
        Cls.Presupuesto.forma_pago_id = CInt(cbxFormaPago.SelectedValue)
    End Sub
End Class
