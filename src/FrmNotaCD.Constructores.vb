' Builds and opens a debit or credit note window for a customer, starting from a customer, an
' existing invoice, a pre-invoice, or an invoice whose payments alone are to be edited. Each
' constructor fills the shared Cls.Factura (and sometimes Cls.Prefactura) and sets flags such as
' PermiteCheques, soloPagos and NDMora. The Load handler then reads that state to apply styling,
' pick invoice letter A or B, bind payments, limit the date range, load vendors, invoice types and
' points of sale, and lock controls. Option Compare Text makes every "=" string comparison here
' case-insensitive, so a tipo_factura of "Nota de Credito" still matches "NOTA DE CREDITO".
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modComunicacion

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by every constructor and the Load handler: constructors put the note being built into
    ''' Cls.Factura, and Load reads it back to configure the window.
    ''' </summary>
    Protected Cls As New ClsFacturaVta
    Protected ClsCom As New ClsComunicacion

    ''' <summary>
    ''' Wraps Cls.Factura.lst_Pago once Load runs, so dgvPago shows the payment list through this
    ''' binding.
    ''' </summary>
    Protected bgsPagos As New BindingSource

    Protected detectoImpresoraFiscal As Boolean = False
    ''' <summary>
    ''' Set only by the payments-only constructor, which also moves the save button to
    ''' btnGuardarSoloPagos_Click.
    ''' </summary>
    Protected soloPagos As Boolean = False

    ''' <summary>
    ''' Read at the end of Load: the cheques toolbar is shown only when this is True and the note is
    ''' a debit note.
    ''' </summary>
    Protected PermiteCheques As Boolean = False
    ''' <summary>
    ''' Set to True in Load just before cbxTipo_SelectedIndexChanged is called by hand.
    ''' </summary>
    Protected refrescarPV As Boolean = False
    ''' <summary>
    ''' Set by the constructor that takes an existing invoice together with this flag.
    ''' </summary>
    Protected NDMora As Boolean = False
    Protected recalcularPagosCredito As Boolean = True

    Protected exito As Boolean = False
    ''' <summary>
    ''' Designer-only constructor; it sets no invoice data, so Load would find only the defaults in
    ''' Cls.Factura.
    ''' </summary>
    Protected Sub New()
        ' Llamada necesaria al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent(). 
    End Sub
#Region "Constructores"
    ''' <summary>
    ''' Delegates all invoice setup to the overload below and only adds the cheque-return permission
    ''' afterwards.
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, Optional comunicacion As comunicacion = Nothing, Optional permitirDevolCheques As Boolean = False)
        Me.New(tipoNota, entidad, conciliado, comunicacion)
        Me.PermiteCheques = permitirDevolCheques
    End Sub

    ''' <summary>
    ''' Copies the customer and the current session's branch and user into the note, storing both
    ''' each object and its id. Without a communication, the invoice's own communication is marked
    ''' "N" (new); with one, it is attached and marked "U" (update).
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, Optional comunicacion As comunicacion = Nothing)
        ' Llamada necesaria al Diseñador.

        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        With Cls.Factura
            .Entidad = entidad
            .entidad_id = entidad.id
            ' The type text is "NOTA DE " plus the upper-cased argument, e.g. "credito" gives
            ' "NOTA DE CREDITO", the exact text Load compares against.
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper()
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            If comunicacion Is Nothing Then
                .Comunicacion_linea.Comunicacion.EstadoFila = "N"c
            Else
                .Comunicacion_linea.Comunicacion = comunicacion
                .Comunicacion_linea.comunicacion_id = comunicacion.id
                .Comunicacion_linea.Comunicacion.EstadoFila = "U"c
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same as the overload above, but first replaces the shared session instance, so the branch
    ''' and user read below come from ClsVarSes.
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, ClsVarSes As ClsVariablesSesion, Optional comunicacion As comunicacion = Nothing)
        ' Llamada necesaria al Diseñador.
        ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        With Cls.Factura
            .Entidad = entidad
            .entidad_id = entidad.id
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper()
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            If comunicacion Is Nothing Then
                .Comunicacion_linea.Comunicacion.EstadoFila = "N"c
            Else
                .Comunicacion_linea.Comunicacion = comunicacion
                .Comunicacion_linea.comunicacion_id = comunicacion.id
                .Comunicacion_linea.Comunicacion.EstadoFila = "U"c
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds the note from an existing invoice through Cls.NotaFromFactura after installing the
    ''' given session. The concept extra is set for credit notes only, and the type test ignores
    ''' case.
    ''' </summary>
    Public Sub New(tipoNota As String, factura As factura, conciliado As Nullable(Of Boolean), clsVarSes As ClsVariablesSesion, Optional permitirDevolCheques As Boolean = False)
        ' Llamada necesaria al Diseñador.
        ClsVariablesSesion.Instancia = clsVarSes
        InitializeComponent()
        Me.PermiteCheques = permitirDevolCheques
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        If tipoNota.ToUpper = "CREDITO" Then Cls.Factura.setAdicional(factura.vNombreAdicTipoNota, "CONCEPTO")

        Cls.NotaFromFactura(tipoNota, factura, conciliado, True)
    End Sub

    ''' <summary>
    ''' Always a debit note built from the invoice, with cheque return enabled and its toolbar
    ''' turned on.
    ''' </summary>
    Public Sub New(factura As factura, conciliado As Boolean?)
        ' Llamada necesaria al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls.NotaFromFactura("DEBITO", factura, conciliado, False)
        tsCheques.Enabled = True
        Me.PermiteCheques = True
    End Sub
    Public Sub New(prefac As prefactura, conciliado As Boolean)
        ' Llamada necesaria al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        Cls.Prefactura = prefac
        ' Only a credit-note pre-invoice gets the concept extra before the invoice is loaded from
        ' it.
        If prefac.tipo_factura = "NOTA DE CREDITO" Then Cls.Factura.setAdicional(factura.vNombreAdicTipoNota, "CONCEPTO")
        Cls.CargarFacturaFromPrefactura(conciliado, Nothing, False, "")

    End Sub

    ''' <summary>
    ''' Edits payments only: the invoice data group, service button, cheques and line context menu
    ''' are disabled, and save is rerouted to the payments-only handler.
    ''' </summary>
    Public Sub New(factura As factura)
        ' Llamada necesaria al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        soloPagos = True
        Me.Cls.Factura = factura

        'SOLO SI NECESITA CAMBIAR PAGOS
        gbxDatosFactura.Enabled = False
        btnServicioFactura.Enabled = False
        tsCheques.Enabled = False

        dgvFacturaLineas.ContextMenuStrip = Nothing

        ' The handler is removed before the new one is added so a click does not also run the
        ' normal save.
        RemoveHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnGuardar.Click, AddressOf btnGuardarSoloPagos_Click

    End Sub
    ''' <summary>
    ''' Loads an existing invoice with the data group, service button and cheques locked. Unlike the
    ''' payments-only constructor, it keeps the normal save handler.
    ''' </summary>
    Public Sub New(factura As factura, NDMora As Boolean)
        ' Llamada necesaria al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Cls.Factura = factura
        Me.NDMora = NDMora

        gbxDatosFactura.Enabled = False
        btnServicioFactura.Enabled = False
        tsCheques.Enabled = False
    End Sub
#End Region

    Private Sub FrmNotaCreditoDebito_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ClsEstilo.AplicarPropiedad(lblTitulo, "ForeColor", "ColorResaltado2")
        ClsEstilo.AplicarPropiedad(lblTotalFactura, "ForeColor", "ColorResaltado")

        btnGuardar.ForeColor = Label7.ForeColor
        btnSalir.ForeColor = Label7.ForeColor

        btnDevolverCheque.Image = My.Resources.Resources.buscar
        btnAgregarPago.Image = My.Resources.Resources.add
        btnEliminarPago.Image = My.Resources.Resources.borrar
        btnVuelto.Image = My.Resources.Resources.gastos
        erpInfo.Icon = My.Resources.Resources.info

        ' Stops loading when the session user has no valid cash register.
        If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then
            Me.Close()
            Exit Sub
        End If

        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Cls.Factura.setAdicional(Cls.Factura.vNombreAdicTipoNota, "CONCEPTO")
        Else
            erpInfo.SetError(lblTotalPago, Nothing)
        End If
        Me.Text = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura) & " Cliente: " & Cls.Factura.Entidad.AyN

        ' Letter "A" needs both a reconciled note and a customer registered as Responsable
        ' Inscripto; for example, a reconciled note for any other VAT condition becomes "B".
        If Cls.Factura.conciliado = True And Cls.Factura.Entidad.condicion_iva_id = condicion_iva.CondicionIVAResponsableInscripto Then
            Cls.Factura.tipo = "A"
        Else
            Cls.Factura.tipo = "B"
        End If
        lblTitulo.Text = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura)

        dgvPago.AutoGenerateColumns = False
        dgvFacturaLineas.AutoGenerateColumns = False

        bgsPagos.DataSource = Cls.Factura.lst_Pago
        dgvPago.DataSource = bgsPagos

        'habilito y cargo controles
        PrincipalPanel.Enabled = True
        ' Save starts disabled; other handlers of the form decide when to enable it.
        btnGuardar.Enabled = False

        Dim CF As String
        ' Reads the allowed number of days into the past, with a default of 0. An empty result is
        ' treated as 0.
        CF = parametro.GetValor("DIAS LIMITE PARA COMPROBANTE CLIENTE", 0, "Cantidad de días hacia atrás que se permite cargar una factura o recibo del cliente")
        If CF = "" Then CF = 0

        ' With a value of "5", the earliest date is five days before today. The latest date is
        ' today, and the picker starts on today.
        dtpFecha.MinDate = ClsMain.FechaHoy.AddDays(-CF)
        dtpFecha.Value = ClsMain.FechaHoy
        dtpFecha.MaxDate = ClsMain.FechaHoy

        ' When the allowed range is zero days, the date cannot be changed at all.
        If dtpFecha.MinDate = dtpFecha.MaxDate Then dtpFecha.Enabled = False

        Try
            ' A failure here shows the message and closes the form.
            Cls.LineasDisponiblesParaFacturar()
        Catch ex As Exception
            MessageBox.Show("No se puede realizar la operación." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End Try

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos
            ' If the note's user is not an active user of the branch, it is added to a copy of the
            ' list, so that SelectedValue below can still find it.
            If Not ClsEnumerados.Instancia.lst_UsuariosSucursalActivos.Exists(Function(x) x.id = Cls.Factura.usuario_id) Then
                Dim nlst = New List(Of usuario)(ClsEnumerados.Instancia.lst_UsuariosSucursalActivos.Union(New List(Of usuario)({Cls.Factura.Usuario})))
                .DataSource = nlst
            End If

            .SelectedValue = Cls.Factura.usuario_id
        End With
        modFunciones.FuncUtiles.cbxAjustaAncho(cbxVendedor)

        ' A note coming from a pre-invoice takes the vendor of the pre-invoice instead of the
        ' invoice's own user.
        If Cls.Factura.Prefactura.id > 0 Then
            cbxVendedor.SelectedValue = Cls.Factura.Prefactura.usuario_id
            txtObservacion.Text = Cls.Factura.observacion
        End If

        If Cls.Factura.conciliado = False Then
            colSuntuario.Visible = False
        End If

        Call actualizarLineas()

        ' Reconciled notes get the invoice types allowed for the company and customer VAT
        ' conditions. Unreconciled notes are fixed to "B".
        If Cls.Factura.conciliado = True Then
            cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                                                          Cls.Factura.Entidad.iva, Not Cls.Factura.tipo_factura.Contains("NOTA"),
                                                          False, True, True, True)
        Else
            cbxTipo.DataSource = Nothing
            cbxTipo.Items.Add("B")
            cbxTipo.Text = "B"
        End If

        spcFiscalPagos.Panel1Collapsed = True
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"

            ' Points of sale of the branch, ordered by orden, that match the note's reconciled
            ' state and have the "COMPROBANTE" extra set to "NOTA DE DEBITO".
            Dim ltPV = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).ToList.FindAll(Function(pt) pt.conciliado = Cls.Factura.conciliado And pt.hasAdicional("COMPROBANTE", "NOTA DE DEBITO"))

            .DataSource = ltPV
            ' With only one point of sale there is nothing to choose, so the combo is locked.
            If .DataSource.Count = 1 Then : .Enabled = False : End If
            Call modFunciones.FuncUtiles.cbxAjustaAncho(cbxPtoVta)

            If Cls.Factura.conciliado = True Then
                ' For reconciled notes, the first fiscal point of sale whose fiscal device is
                ' reported present is preferred. The fallback at the next step is the first
                ' non-fiscal one, and if neither exists the default selection is kept.
                Dim objEstado As pto_vta = ltPV.OrderBy(Function(pt) pt.orden).ToList.Find(Function(pt)
                                                                                               Return pt.conciliado AndAlso pt.fiscal _
                   AndAlso Cls.iFiscal.ControlarSiTieneFiscal(pt.PtoVtaFiscal)
                                                                                           End Function)

                If Not objEstado Is Nothing AndAlso objEstado.id > 0 Then
                    .SelectedValue = objEstado.id
                Else 'no encontro punto fiscal disponible
                    'Busco punto de venta no fiscal de la sucursal
                    objEstado = ltPV.OrderBy(Function(pt) pt.orden).ToList.Find(Function(pt) pt.conciliado AndAlso Not pt.fiscal)
                    If Not objEstado Is Nothing AndAlso objEstado.id > 0 Then
                        .SelectedValue = objEstado.id
                    End If
                End If
            End If

            refrescarPV = True

            ' Runs the type handler once by hand after the points of sale are bound and
            ' refrescarPV is set.
            Call cbxTipo_SelectedIndexChanged(cbxPtoVta, Nothing)
        End With

        ' The cheques toolbar appears only for a debit note that allows cheque return.
        Me.tsCheques.Visible = Cls.Factura.tipo_factura = "NOTA DE DEBITO" And Me.PermiteCheques

        BloquearNroFactura(True)

        InhabilitarModificacionPrefactura()

    End Sub

    ''' <summary>
    ''' For notes from a pre-invoice, the vendor, services, cheques and the menu items that edit or
    ''' delete lines are removed, so the lines stay as the pre-invoice set them.
    ''' </summary>
    Private Sub InhabilitarModificacionPrefactura()
        If Cls.Factura.Prefactura.id > 0 Then
            cbxVendedor.Enabled = False
            btnServicioFactura.Enabled = False
            tsCheques.Enabled = False

            cmsLinea.Items.Remove(btnModificarConcepto)
            cmsLinea.Items.Remove(btnModificarImporte)
            cmsLinea.Items.Remove(btnModificarDescripcion)
            cmsLinea.Items.Remove(btnEliminarLinea)

        End If
    End Sub

    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        Cls.Factura.fecha = dtpFecha.Value
    End Sub

    ''' <summary>
    ''' Keeps Cls.FacturaLinea in step with the grid, and clears it when no row is selected.
    ''' </summary>
    Private Sub dgvFacturaLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvFacturaLineas.SelectionChanged
        If dgvFacturaLineas.SelectedRows.Count > 0 Then
            Call SeleccionarLinea()
        Else
            Cls.FacturaLinea = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Letter "A" requires a valid customer CUIT, and focus cannot leave the combo until it is
    ''' valid. Any other letter clears the error.
    ''' </summary>
    Private Sub cbxTipo_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxTipo.Validating
        If cbxTipo.Text = "A" Then
            If Not modFunciones.FuncUtiles.CuitValido(Cls.Factura.Cliente.cuil) Then
                erpError.SetError(cbxTipo, "El cliente tiene un CUIT no valido")
                e.Cancel = True
            Else
                erpError.SetError(cbxTipo, Nothing)
            End If
        Else
            erpError.SetError(cbxTipo, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rejects dates after today. Only the date part is compared, so any time on the current day is
    ''' accepted.
    ''' </summary>
    Private Sub dtpFecha_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dtpFecha.Validating
        If dtpFecha.Value.Date > ClsMain.FechaHoy.Date Then
            erpError.SetError(dtpFecha, "La fecha del comprobante no puede ser superior a hoy")
            e.Cancel = True
        Else
            erpError.SetError(dtpFecha, Nothing)
        End If
    End Sub

    Private Sub txtNroFact_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroFact.KeyPress
        ' Every keystroke is filtered through contDecimal before it reaches the box.
        e.KeyChar = modFunciones.FuncUtiles.contDecimal(sender, e.KeyChar, True, 2)
    End Sub

    Private Sub txtNroFact_Leave(sender As Object, e As EventArgs) Handles txtNroFact.Leave
        ' When focus leaves, the number is reformatted through CerosAIzq with width 8 and fill
        ' "0".
        txtNroFact.Text = modFunciones.FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0", True)
    End Sub

End Class
