' Windows form for building or editing a budget (presupuesto) of work and product lines for a
' client. The constructors set up a shared ClsPresupuesto. Load binds its line list to the grid
' and fills in the number, date, client and payment methods. Each add, split, price, description
' or promotion action edits that list and then rebinds the grid to its lines not marked "D".
' Cls.PresupuestoLinea is the shared current line: SelectionChanged keeps it aligned with the
' binding position, and the context-menu actions read it. Saving validates the children, persists
' inside a transaction, prints new budgets, then closes a modal form or resets for another budget.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Public Class FrmPresupuesto
    ''' <summary>
    ''' Holds the budget being edited and its current line; every handler reads and writes through
    ''' this one instance, and ReiniciarPantalla replaces it.
    ''' </summary>
    Private Cls As New ClsPresupuesto

    ''' <summary>
    ''' Declared WithEvents so ListChanged can refresh the total; after Load, its DataSource is
    ''' replaced by filtered copies of the line list rather than the list itself.
    ''' </summary>
    Private WithEvents bgsLineas As New BindingSource
    ''' <summary>
    ''' When False, Load hides the amount columns, the total and the discount, surcharge and
    ''' promotion buttons.
    ''' </summary>
    Private mostrarCostos As Boolean = True

Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Starts a budget for a fixed client: the entity and its id are both set and the client button
    ''' is disabled, which also makes ReiniciarPantalla keep this client.
    ''' </summary>
    Public Sub New(Cliente As cliente)
        InitializeComponent()
        Cls.Presupuesto.Cliente = Cliente
        Cls.Presupuesto.entidad_id = Cliente.id
        btnBuscarCliente.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens an existing budget for editing (row state "U"). With duplicar set, it turns the budget
    ''' into a new one (row state "N") owned by the session user and branch.
    ''' </summary>
    Public Sub New(Presupuesto As presupuesto, mostrarCostos As Boolean, Optional ByVal duplicar As Boolean = False)
        InitializeComponent()
        Cls.Presupuesto = Presupuesto

        Cls.Presupuesto.EstadoFila = "U"
        Me.mostrarCostos = mostrarCostos

        ' Gives the editing instance a Name distinct from the designer default.
        Me.Name = "FrmPresupuestoVehiculoModif"

        If duplicar Then
            Cls.Presupuesto.EstadoFila = "N"
            With Cls.Presupuesto
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal

                ' Each line's price is refreshed from the current work price or the product's sale
                ' price, so a copy does not carry the old amounts; a line with neither id keeps
                ' its price.
                For Each pl As presupuesto_linea In .lstPresupuestoLinea
                    If pl.trabajo_precio_id <> 0 Then
                        pl.precio = pl.TrabajoPrecio.precio
                    ElseIf pl.producto_id <> 0 Then
                        pl.precio = pl.Producto.vPrecioVta
                    End If

                    ' Zeroing the ids and dropping the order links makes the copied lines save as
                    ' new rows with no work or product orders attached.
                    With pl
                        .id = 0
                        .lstOrdenTrabajo = Nothing
                        .lstOrdenProducto = Nothing
                    End With
                Next

                ' The budget itself also gets id 0, so Load treats it as new: it shows today's
                ' date, a fresh number and no "Modificación" title.
                .id = 0
                .lstOrdenEntrega = Nothing
            End With

        End If

    End Sub

    Private Sub FrmPresupuesto_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Styles and hotkeys are applied first. The grid is then bound to the full line list,
        ' using designer columns because auto-generation is turned off.
        Dim est As New modEstilos.ClsEstilo(Nothing)
        est.AplicarEstilo(Me, False)
        est.AddHotKey(Me, btnBuscarTrabajos, "BUSCAR", "Buscar trabajo")
        est.AddHotKey(Me, btnBuscarProductos, "BUSCAR2", "Buscar producto")

        Me.dgvPresupuestoLinea.AutoGenerateColumns = False
        Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea
        Me.dgvPresupuestoLinea.DataSource = Me.bgsLineas

        Me.Text = ""
        ' Example: an existing budget for client-vehicle "X" gets the title "Modificación de
        ' Presupuesto para X", while a new or duplicated one gets just "Presupuesto para X".
        If Cls.Presupuesto.id > 0 Then Me.Text = "Modificación de "
        Me.Text = Me.Text & "Presupuesto para " & Cls.Presupuesto.vClienteVehiculo

        ' CargarPresupuesto also fills the client panel and the payment methods through
        ' MostrarCliente.
        Call Me.CargarPresupuesto()

        Me.colImporte.Visible = mostrarCostos
        Me.colDescuento.Visible = mostrarCostos
        Me.colSubTotal.Visible = mostrarCostos
        Me.lblTitTotal.Visible = mostrarCostos
        Me.lblTotal.Visible = mostrarCostos
        Me.btnDescuento.Visible = mostrarCostos
        Me.btnRecargo.Visible = mostrarCostos
        Me.btnQuitarPromo.Visible = mostrarCostos

        ' The client can only be changed while no line is tied to an order (vOrden.id > 0); a
        ' button already disabled by the client constructor stays disabled.
        Me.btnBuscarCliente.Enabled = Me.btnBuscarCliente.Enabled AndAlso Not Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.vOrden.id > 0)

        ' A nonzero value for this parameter, whose default argument is 1, collapses the second
        ' panel of the add-line splitter.
        Me.spcAgregarLinea.Panel2Collapsed = CBool(parametro.GetValor("OCULTAR_PRESUPUESTO_TRABAJO", 1, "Determina si se hacen o no presupuesto a trabajos"))
        Me.txtProducto.Select()

    End Sub

    Private Sub CargarFormasPago()
        ' Read before binding, because assigning DataSource can raise SelectedIndexChanged, and
        ' its handler writes the combo's value into forma_pago_id.
        Dim SelectedItem As Integer = Cls.Presupuesto.forma_pago_id

        With Me.cbxFormaPago
            .ValueMember = "id"
            .DisplayMember = "nombre"
            ' A method is kept when it is linked to the session branch, passes hasAdicional for
            ' "comprobante"/"PRESUPUESTO", and is allowed for the client's operation type. And
            ' evaluates all three terms for every method.
            Dim lst As List(Of modEntities.forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.lst_forma_pago_sucursal.Exists(Function(y) y.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And x.hasAdicional("comprobante", "PRESUPUESTO") And Cls.Presupuesto.Cliente.get_OperaCon(x.tipo))

            .DataSource = lst

            ' The stored method is reselected only if it survived the filter; otherwise the combo
            ' keeps the item chosen during binding, whose id the change handler has stored.
            If SelectedItem > 0 Then
                If lst.Exists(Function(x) x.id = SelectedItem) Then
                    .SelectedValue = SelectedItem
                End If
            End If
        End With
    End Sub

    Private Sub CargarPresupuesto()
        With Cls.Presupuesto
            ' Saved budgets show their own date and number. New ones show today's date and a
            ' number built from the branch number and ReturnLastNro, each passed through CerosAIzq
            ' with widths 4 and 8 and joined by a hyphen.
            If .id > 0 Then
                lblFecha.Text = .fechahora.ToShortDateString
                lblNroPresup.Text = .nro_presupuesto
            Else
                lblFecha.Text = modEntities.ClsMain.FechaHoy
                lblNroPresup.Text = modFunciones.FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True) & "-" & modFunciones.FuncUtiles.CerosAIzq(Cls.Presupuesto.ReturnLastNro, 8, "0", True)
            End If

            txtObservaciones.Text = .observaciones

            MostrarCliente()
        End With
    End Sub

    Private Sub MostrarCliente()

        ' The client button doubles as search and remove: with a client it shows the delete image
        ' and clears the client on click; otherwise it opens the search dialog.
        If Cls.Presupuesto.Cliente.id > 0 Then
            Me.btnBuscarCliente.Image = My.Resources.Resources.borrar
            ToolTip1.SetToolTip(Me.btnBuscarCliente, "Quitar cliente")

            lblCliente.Text = Cls.Presupuesto.Cliente.ApeyNom
            lblCliente.Font = New Font(lblCliente.Font.FontFamily.Name, 8, FontStyle.Bold)

            lblTitDatosCliente.Visible = False

        Else
            Me.btnBuscarCliente.Image = My.Resources.Resources.buscar
            ToolTip1.SetToolTip(Me.btnBuscarCliente, "Buscar cliente")

            lblCliente.Text = "(Sin especificar)"
            lblCliente.Font = New Font(lblCliente.Font.FontFamily.Name, 8, FontStyle.Regular)

            lblTitDatosCliente.ForeColor = Color.Gray
            lblTitDatosCliente.Visible = True
        End If

        ' Disposing a control removes it from its parent's collection, so index 0 is the next
        ' child each time and the loop ends when the panel is empty; Clear then runs on an empty
        ' collection before the new table is added.
        While pnlDatosCliente.Controls.Count > 0
            pnlDatosCliente.Controls(0).Dispose()
        End While
        pnlDatosCliente.Controls.Clear()
        pnlDatosCliente.Controls.Add(modEntidad.ClsCliente.getTableDatosCliente(Cls.Presupuesto.Cliente, Nothing, False, 0))

        ' Payment methods depend on the client's operation types, so they are reloaded whenever
        ' the client is shown again.
        Call CargarFormasPago()
    End Sub

    Private Sub btnBuscarTrabajos_Click(sender As Object, e As EventArgs) Handles btnBuscarTrabajos.Click
        ' The search dialog is prefilled with the typed text and returns the chosen work price in
        ' its Tag.
        Dim frm As New modServicios.DlgTrabajos(Me.txtTrabajo.Text, True, True, Nothing, 0, Nothing)
        If frm.ShowDialog = DialogResult.OK Then
            Cls.AgregarLinea(CType(frm.Tag, modEntities.trabajo_precio), Nothing)

            ' FindAll builds a new list without lines marked "D", so logically removed rows vanish
            ' from the grid but stay in lstPresupuestoLinea for persistence. New lines must
            ' therefore be added to the budget list, not to this copy.
            Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")

            Me.bgsLineas.ResetBindings(False)
            ' Re-syncs Cls.PresupuestoLinea with the binding position after the rebind, since the
            ' grid may not raise SelectionChanged by itself.
            Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

            Me.txtTrabajo.SelectAll()
        End If
    End Sub

    Private Sub txtTrabajo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTrabajo.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter looks the text up directly; when nothing matches, the search dialog opens with
            ' the same text.
            Dim TrabPrec As trabajo_precio = Cls.getTrabajoPrecio(Me.txtTrabajo.Text)

            If TrabPrec IsNot Nothing Then
                Cls.AgregarLinea(TrabPrec, Nothing)

                Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                Me.bgsLineas.ResetBindings(False)

                Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                Me.txtTrabajo.SelectAll()


            Else
                Call Me.btnBuscarTrabajos_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnBuscarProductos_Click(sender As Object, e As EventArgs) Handles btnBuscarProductos.Click
        ' Products can only be added once a client is chosen, because the line needs that client's
        ' price list.
        If Cls.Presupuesto.Cliente.id > 0 Then
            Dim frm As New modStock.DlgProducto(ClsVariablesSesion.Instancia, "", Me.txtProducto.Text, Nothing, "", Nothing)
            If frm.ShowDialog = DialogResult.OK Then
                Dim est As producto = frm.Tag
                ' Setting listaPrecioId before AgregarLinea gives the product the client's price
                ' list.
                est.listaPrecioId = Cls.Presupuesto.Cliente.lista_precio_id

                Cls.AgregarLinea(Nothing, est)
                Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                Me.bgsLineas.ResetBindings(False)
                Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                Me.txtProducto.SelectAll()
            End If
        Else
            MessageBox.Show("Primero Seleccione un Cliente", "Seleccione Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub txtProducto_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProducto.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Same Enter-lookup pattern as txtTrabajo_KeyDown; a miss falls back to the product
            ' search, which applies the client check.
            Dim est As producto = Cls.getProducto(Me.txtProducto.Text)
            If est IsNot Nothing Then
                Cls.AgregarLinea(Nothing, est)
                Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                Me.bgsLineas.ResetBindings(False)
                Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                Me.txtProducto.SelectAll()
            Else
                Call Me.btnBuscarProductos_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub txtProducto_Enter(sender As Object, e As EventArgs) Handles txtProducto.Enter
        ' Shows the box's own tooltip as soon as it takes focus, instead of waiting for a hover.
        ToolTip1.Show(ToolTip1.GetToolTip(sender), sender)
    End Sub

    Private Sub dgvPresupuestoLinea_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestoLinea.DataBindingComplete
        For Each Row As DataGridViewRow In Me.dgvPresupuestoLinea.Rows
            ' Cls.PresupuestoLinea is used as a scratch variable for each row here, which is why
            ' SelectionChanged is called after the loop to point it back at the selected line.
            Cls.PresupuestoLinea = Row.DataBoundItem


            Row.Cells.Item(colDescripcion.Index).ToolTipText = Cls.PresupuestoLinea.descripcion

            ' Pending lines show an empty icon; lines already in an order show a lock and the
            ' order number in the tooltip.
            If Cls.PresupuestoLinea.vPendiente Then
                Row.Cells.Item(colOT.Index).Value = My.Resources.Resources.vacio
                Row.Cells.Item(colOT.Index).ToolTipText = ""
            Else
                Row.Cells.Item(colOT.Index).Value = My.Resources.Resources.lock
                Row.Cells.Item(colOT.Index).ToolTipText = "Orden de Trabajo Nro: " & Cls.PresupuestoLinea.vOrden.nro_orden
            End If

            ' The promotion tooltip depends on promocion_linea_id, so clearing that id in
            ' btnQuitarPromo also clears the tooltip.
            If Cls.PresupuestoLinea.promocion_linea_id > 0 Then
                Row.Cells.Item(colDescuento.Index).ToolTipText = Cls.PresupuestoLinea.PromocionLinea.vDescripcionLarga
            Else
                Row.Cells.Item(colDescuento.Index).ToolTipText = ""
            End If
        Next

        Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

        ' The order column is hidden for new budgets or when every line is still pending; nothing
        ' in this form makes it visible again.
        If Cls.Presupuesto.id = 0 OrElse Not Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) Not x.vPendiente) Then
            'Esto es para que no aparezca segun como está puesto (RowHeader Invisible)
            Me.colOT.Visible = False
        End If

        ' {0:c} formats the total as currency in the current culture.
        Me.lblTotal.Text = String.Format("{0:c}", Cls.Presupuesto.vPrecioTotal)
    End Sub

    ''' <summary>Cada vez que se vuelven a mostrar las líneas, el total del presupuesto.</summary>
    Private Sub bgsLineas_ListChanged(sender As Object, e As ListChangedEventArgs) Handles bgsLineas.ListChanged
        Me.lblTotal.Text = String.Format("{0:c}", Cls.Presupuesto.vPrecioTotal)
    End Sub

    ''' <summary>
    ''' Toggles: with a client it clears both the id and the entity; without one it opens the client
    ''' search.
    ''' </summary>
    Private Sub btnBuscarCliente_Click(sender As Object, e As EventArgs) Handles btnBuscarCliente.Click
        If Cls.Presupuesto.Cliente.id > 0 Then
            Cls.Presupuesto.entidad_id = 0
            Cls.Presupuesto.Cliente = Nothing
        Else
            Dim frm As New modEntidad.DlgCliente
            If frm.ShowDialog = DialogResult.OK Then
                Dim pCliente As New cliente
                pCliente = DirectCast(frm.Tag, cliente)
                ' The warning appears only when the vehicle is saved, has at least one associated
                ' client, and none of them is the chosen one; the message lists each associated
                ' client with name and document.
                If Cls.Presupuesto.Vehiculo.id > 0 AndAlso Cls.Presupuesto.Vehiculo.lstClienteVehiculo.Count > 0 AndAlso Cls.Presupuesto.Vehiculo.lstClienteVehiculo.Find(Function(x) x.cliente_id = pCliente.id) Is Nothing Then
                    Dim val As String = ""
                    val = "Vehículo: " & Cls.Presupuesto.Vehiculo.vChapaMarcaModelo & vbNewLine & vbNewLine & "Clientes asociados: " & vbNewLine
                    For Each rel As cliente_vehiculo In Cls.Presupuesto.Vehiculo.lstClienteVehiculo
                        val &= "         - " & rel.Cliente.ApeyNom & ", DNI: " & rel.Cliente.nro_documento & vbNewLine
                    Next
                    val &= vbNewLine & vbNewLine & "*Si Guarda el presupuesto con un cliente distinto, este se asociará al vehículo. " & _
                           vbNewLine & " Para más información vaya a la Gestión de Vehículos"
                    Dim fr As New modFunciones.FrmInfo("Advertencia", val, "¿Desea seleccionar el cliente de todas formas?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, False)
                    ' Answering No leaves the client unset, as it was before the search.
                    If fr.ShowDialog = DialogResult.Yes Then
                        Cls.Presupuesto.Cliente = pCliente
                        Me.txtTrabajo.Select()
                    End If

                Else
                    Cls.Presupuesto.Cliente = pCliente
                    Me.txtTrabajo.Select()

                End If

            End If
        End If

        ' Runs for every outcome, including a cancelled dialog, so the button image, panel and
        ' payment methods follow the current client.
        Call MostrarCliente()
    End Sub

    Private Sub dgvPresupuestoLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuestoLinea.SelectionChanged
        ' Position is -1 on an empty list; the upper check also covers a position left over from a
        ' longer list. Either case sets the current line to Nothing.
        If Me.bgsLineas.Position > -1 AndAlso Me.bgsLineas.Position < Me.bgsLineas.Count Then
            Cls.PresupuestoLinea = Me.bgsLineas.Item(Me.bgsLineas.Position)
        Else
            Cls.PresupuestoLinea = Nothing
        End If
    End Sub

    Private Sub cmsLineas_Opening(sender As Object, e As CancelEventArgs) Handles cmsLineas.Opening
        ' Without a current row the menu is not shown, so the code below can rely on
        ' Cls.PresupuestoLinea being set.
        If Me.dgvPresupuestoLinea.CurrentRow Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        With Cls.PresupuestoLinea
            Dim boolEsProductoModif As Boolean = .producto_id > 0 AndAlso ClsPresupuesto.ProductoModificable(.Producto)
            ' Description editing is offered only for lines not in an order whose work price marca
            ' contains "DESCRIPCION MODIFICABLE".
            Me.btnModificarDescripcion.Enabled = .vOrden.id = 0 AndAlso .trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("DESCRIPCION MODIFICABLE")
            ' AndAlso binds tighter than OrElse, so boolTieneOrden is true for a modifiable
            ' product or for a work price whose marca contains "PRECIO MODIFICABLE".
            Dim boolTieneOrden As Boolean = boolEsProductoModif OrElse Cls.PresupuestoLinea.trabajo_precio_id > 0 AndAlso Cls.PresupuestoLinea.TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE")

            Me.btnModificarPrecio.Visible = If(.vOrden.id = 0, boolTieneOrden, False)
            ' A line already in an order (vOrden.id <> 0) is locked against removal and promotion
            ' changes.
            Me.btnQuitarLinea.Enabled = .vOrden.id = 0
            Me.btnDescuento.Enabled = .vOrden.id = 0
            Me.btnRecargo.Enabled = .vOrden.id = 0
            Me.btnQuitarPromo.Enabled = .vOrden.id = 0

            ' The sign of descuento picks the action: 50 shows "Quitar Descuento" and -20 shows
            ' "Quitar Recargo". While a promotion is present, the discount and surcharge buttons
            ' are hidden, so only one applies at a time.
            If .descuento <> 0 Then
                Me.btnQuitarPromo.Visible = True

                Me.btnQuitarPromo.Text = "Quitar " & IIf(.descuento > 0, "Descuento", "Recargo")

                Me.btnRecargo.Visible = False
                Me.btnDescuento.Visible = False
            Else
                Me.btnQuitarPromo.Visible = False

                ' With no promotion, discount and surcharge are offered for every product line,
                ' and for work lines only when their price is not modifiable.
                Me.btnRecargo.Visible = .producto_id > 0 Or Not boolTieneOrden
                Me.btnDescuento.Visible = .producto_id > 0 Or Not boolTieneOrden
            End If
        End With
    End Sub

    Private Sub btnModificarDescripcion_Click(sender As Object, e As EventArgs) Handles btnModificarDescripcion.Click
        With Cls.PresupuestoLinea
            ' Rechecked here because a double-click reaches this handler without going through the
            ' context-menu enabling logic.
            If Cls.SePuedeModificarLinea() AndAlso .trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("DESCRIPCION MODIFICABLE") Then
                Dim frm As New FrmIngresar("Indique la nueva descripción para:  " & Cls.PresupuestoLinea.vDescripcionOriginal & ".", "Descripción", Cls.PresupuestoLinea.descripcion, "S"c, 0, True, True)


                modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)


                If frm.ShowDialog = DialogResult.OK Then
                    ' Splits the line: with cantidad 5 and an answer of 2, a clone with cantidad
                    ' 3, id 0 and state "N" keeps the old description, and the original becomes 2
                    ' units with the new one. Answering 5 changes the whole line; 0 or less does
                    ' nothing.
                    Dim intCantidad As Integer = ClsFacturaVta.getCantidad(.cantidad, "Indicar Descripción", "Indique a cuántas unidades de la línea desea indicar esta descripción")
                    If intCantidad > 0 Then
                        If intCantidad <> Cls.PresupuestoLinea.cantidad Then
                            Dim lin As presupuesto_linea = Cls.PresupuestoLinea.Clone
                            With lin
                                .cantidad -= intCantidad
                                .id = 0
                                .EstadoFila = "N"
                            End With

                            ' The clone goes into the budget's own list, since the binding source
                            ' holds only a filtered copy; the rebind below makes it visible.
                            Cls.Presupuesto.lstPresupuestoLinea.Add(lin)
                        End If

                        Cls.PresupuestoLinea.cantidad = intCantidad
                        Cls.PresupuestoLinea.descripcion = frm.Tag

                        Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                        Me.bgsLineas.ResetBindings(False)
                        Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                    End If

                End If

            End If
        End With

    End Sub

    Private Sub btnModificarPrecio_Click(sender As Object, e As EventArgs) Handles btnModificarPrecio.Click
        With Cls.PresupuestoLinea
            If Not Me.dgvPresupuestoLinea.CurrentRow Is Nothing Then
                Dim esProdModif As Boolean = .producto_id > 0 AndAlso ClsPresupuesto.ProductoModificable(.Producto)
                'September 2014: Se agrega el "Or" inmediatamente siguiente        
                If esProdModif OrElse .trabajo_precio_id > 0 AndAlso .TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE") Then
                    ' The prompt shows the current unit price rounded to 2 decimals, and the value
                    ' returned in Tag replaces precio.
                    Dim frm As New FrmIngresar(.descripcion, "Precio Unitario", Math.Round(.precio, 2), "D"c, 0, False, True)


                    modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)


                    If frm.ShowDialog = DialogResult.OK Then
                        ' Same split rule as the description edit: only the chosen units get the
                        ' new price, and the rest stay on a cloned new line at the old price.
                        Dim intCantidad As Integer = ClsFacturaVta.getCantidad(.cantidad, "Indicar Precio", "Indique a cuántas unidades de la línea desea asignar este precio")
                        If intCantidad > 0 Then
                            If intCantidad <> Cls.PresupuestoLinea.cantidad Then
                                Dim lin As presupuesto_linea = Cls.PresupuestoLinea.Clone
                                With lin
                                    .cantidad -= intCantidad
                                    .id = 0
                                    .EstadoFila = "N"
                                End With

                                Cls.Presupuesto.lstPresupuestoLinea.Add(lin)
                            End If

                            Cls.PresupuestoLinea.cantidad = intCantidad
                            Cls.PresupuestoLinea.precio = frm.Tag

                            Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                            Me.bgsLineas.ResetBindings(False)
                            Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                        End If

                    End If
                End If
            End If
        End With
    End Sub

    Private Sub dgvPresupuestoLinea_DoubleClick(sender As Object, e As EventArgs) Handles dgvPresupuestoLinea.DoubleClick
        If Not Me.dgvPresupuestoLinea.CurrentRow Is Nothing Then
            ' Double-click only offers the description edit; that handler applies its own checks.
            Me.btnModificarDescripcion_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnDescuento_Click(sender As Object, e As EventArgs) Handles btnDescuento.Click
        ' True means discount and False means surcharge; both go through the same routine.
        Call Me.AgregarPromocionLinea(True)
    End Sub

    Private Sub btnRecargo_Click(sender As Object, e As EventArgs) Handles btnRecargo.Click
        Call Me.AgregarPromocionLinea(False)
    End Sub

    Private Sub AgregarPromocionLinea(ByVal descuento As Boolean)
        If Cls.SePuedeModificarLinea() Then
            ' DlgPromocion receives the line's current unit discount, price, promotion, product
            ' and brand, plus the client's entity, and is loaded through the permissions helper.
            Dim frm As Form = modPermisos.ClsPermisos.loadForm(New DlgPromocion("FACTURA CLIENTE", Cls.PresupuestoLinea.vDescuentoUnitario, Cls.PresupuestoLinea.precio, Cls.PresupuestoLinea.PromocionLinea, descuento, Not descuento, Cls.PresupuestoLinea.Producto, Nothing, Cls.Presupuesto.Cliente.Entidad, New marca With {.id = Cls.PresupuestoLinea.Producto.marca_id}, True, Nothing, Nothing, False), False)
            ' Clearing MdiParent lets the form be shown with ShowDialog, which an MDI child form
            ' cannot be.
            frm.MdiParent = Nothing

            If frm.ShowDialog = DialogResult.OK Then
                Dim intCantidad As Integer = ClsFacturaVta.getCantidad(Cls.PresupuestoLinea.cantidad, "Indicar Promoción", "Indique a cuántas unidades de la línea desea indicar " & IIf(descuento, "el descuento", "el recargo"))
                If intCantidad > 0 Then
                    If intCantidad <> Cls.PresupuestoLinea.cantidad Then
                        Dim lin As presupuesto_linea = Cls.PresupuestoLinea.Clone
                        With lin
                            .cantidad -= intCantidad
                            .id = 0
                            .EstadoFila = "N"
                        End With

                        Cls.Presupuesto.lstPresupuestoLinea.Add(lin)
                    End If

                    ' cantidad is updated before the amount is computed, so the fixed-amount
                    ' branch charges only the split units.
                    With Cls.PresupuestoLinea
                        .cantidad = intCantidad

                        .PromocionLinea = frm.Tag
                        .promocion_linea_id = .PromocionLinea.id

                        ' A percentage applies to vTotalSinPromo, so 10 on 2000 gives 200. Any
                        ' other type is an amount per unit, so 15 on 3 units gives 45.
                        If .PromocionLinea.tipo.ToUpper = "PORCENTAJE" Then
                            .descuento = .PromocionLinea.descuento * .vTotalSinPromo / 100
                        Else
                            .descuento = .PromocionLinea.descuento * .cantidad
                        End If
                    End With

                    Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                    Me.bgsLineas.ResetBindings(False)
                    Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only descuento and promocion_linea_id are reset; the PromocionLinea object stays on the
    ''' line.
    ''' </summary>
    Private Sub btnQuitarPromo_Click(sender As Object, e As EventArgs) Handles btnQuitarPromo.Click
        With Cls.PresupuestoLinea
            If Not Me.dgvPresupuestoLinea.CurrentRow Is Nothing Then
                If .descuento <> 0 Then
                    .descuento = 0
                    .promocion_linea_id = 0

                    Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
                    Me.bgsLineas.ResetBindings(False)
                    Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

                End If
            End If
        End With
    End Sub

    Private Sub btnQuitarLinea_Click(sender As Object, e As EventArgs) Handles btnQuitarLinea.Click
        ' The grid is rebound only when QuitarLinea reports success.
        If Cls.QuitarLinea() Then
            Me.bgsLineas.DataSource = Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.EstadoFila <> "D")
            Me.bgsLineas.ResetBindings(False)

            Call Me.dgvPresupuestoLinea_SelectionChanged(Nothing, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Runs from ValidateChildren on save and requires at least one line not marked "D".
    ''' </summary>
    Private Sub dgvPresupuestoLinea_Validating(sender As Object, e As CancelEventArgs) Handles dgvPresupuestoLinea.Validating
        If Not Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.EstadoFila <> "D") Then
            ErrorProvider1.SetError(Me.dgvPresupuestoLinea, "Agregue al menos una línea")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(Me.dgvPresupuestoLinea, Nothing)
        End If
    End Sub

    Private Sub btnBuscarCliente_Validating(sender As Object, e As CancelEventArgs) Handles btnBuscarCliente.Validating
        ' A client is required unless the vehicle's data are loaded; And evaluates the vehicle
        ' check even when a client is set.
        If Cls.Presupuesto.Cliente.id = 0 And Not Cls.Presupuesto.Vehiculo.vDatosCargados Then
            ErrorProvider1.SetError(sender, "Indique el cliente")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(sender, Nothing)
        End If
    End Sub

Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Taken before saving, so printing depends on whether the budget was new when the button
        ' was pressed.
        Dim boolEsNuevo As Boolean = Cls.Presupuesto.id = 0

        If Me.ValidateChildren Then
            With Cls.Presupuesto
                ' The saved number is the one on screen, computed when the form loaded.
                .nro_presupuesto = Me.lblNroPresup.Text.Trim
                .observaciones = Me.txtObservaciones.Text
                .entidad_id = .Cliente.id
                ' The payment method entity and its id are both taken from the combo's selected
                ' item.
                .Forma_pago = Me.cbxFormaPago.SelectedItem
                .forma_pago_id = .Forma_pago.id
                .fechahora = modEntities.ClsMain.FechaHora
                If CDbl(parametro.GetValor("USA CLIENTE SUCURSAL", "0", "Si el sistema maneja sucursales para clientes")) = 1 Then
                    .cliente_sucursal_id = Cls.Presupuesto.cliente_sucursal_id
                End If

                Dim guardo As Boolean = False

                ' Persist and commit share the transaction opened by IniciarTrn. Any exception
                ' rolls it back and shows the error, leaving the form open with the data as
                ' entered.
                Cls.IniciarTrn()
                Try
                    Cls.PersistirPresupuesto()
                    Cls.gettrn.Commit()
                    guardo = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                ' The success steps run outside the Try, so an error while printing or closing is
                ' not handled by the rollback block.
                If guardo Then
                    MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR & vbNewLine & "Presupuesto Nro: " & .nro_presupuesto, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Only budgets that were new are printed; edits are not.
                    If boolEsNuevo Then Call Me.Cls.ImprimirPresupuesto(Me)
                    ' A non-modal form starts over with a fresh budget, while a modal caller
                    ' receives OK.
                    If Me.Modal = False Then
                        Call Me.ReiniciarPantalla()
                    Else
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    End If
                End If

            End With
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        If MessageBox.Show("¿Está seguro de que desea salir?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            Me.txtTrabajo.Select()
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' A fresh ClsPresupuesto followed by the Load logic rebinds the grid and recomputes the
    ''' number, date and client. While the client button is disabled, the client is kept.
    ''' </summary>
    Private Sub ReiniciarPantalla()
        Dim clienteActual = Cls.Presupuesto.Cliente
        ' bgsLineas still points at the old list until the Load handler rebinds it below.
        Cls = New ClsPresupuesto
        If Not Me.btnBuscarCliente.Enabled Then
            Cls.Presupuesto.Cliente = clienteActual
            Cls.Presupuesto.entidad_id = clienteActual.id
        End If

        ' Calling the Load handler directly also reapplies the style and hotkeys and recalculates
        ' the number and title.
        Me.FrmPresupuesto_Load(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' When a Validating handler cancels, FormClosing's Cancel also comes in set; forcing False
    ''' lets the form close even with no client or line entered.
    ''' </summary>
    Private Sub FrmPresupuesto_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Se quedo sin cerrar
        e.Cancel = False
    End Sub

    Private Sub cbxFormaPago_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxFormaPago.SelectedIndexChanged
        ' Keeps forma_pago_id in step with the combo, including the selection made while the list
        ' is being bound.
        Cls.Presupuesto.forma_pago_id = Me.cbxFormaPago.SelectedValue
    End Sub
End Class
