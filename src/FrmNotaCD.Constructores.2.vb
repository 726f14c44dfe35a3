' Builds the form for entering a customer credit or debit note and prepares it for editing. The
' note can start from scratch, from an existing invoice, from a pre-invoice, or in payment-only or
' late-interest mode. Each constructor runs InitializeComponent and then seeds Cls.Factura (or
' Cls.Prefactura), directly or through Cls.NotaFromFactura or Cls.CargarFacturaFromPrefactura. The
' Load handler then reads that prepared Cls.Factura to choose letter A or B, bind payments, limit
' the date range and fill the seller, type and point-of-sale combos. Option Compare Text makes
' string comparisons here, such as tipo_factura = "NOTA DE CREDITO", case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports modComunicacion
Imports modVentas.ClsFacturaVta
Imports modFiscal
Imports System.Globalization
Imports modEstilos
Imports modEcom
Imports modServicios
Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only builds the designer controls and leaves Cls.Factura as Cls provides it.
    ''' </summary>
    Protected Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Chains to the four-argument constructor, then stores the flag that Load combines with the
    ''' note type to show the cheque toolbar.
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, Optional comunicacion As comunicacion = Nothing, Optional permitirDevolCheques As Boolean = False)
        Me.New(tipoNota, entidad, conciliado, comunicacion)
        PermiteCheques = permitirDevolCheques
    End Sub
    ''' <summary>
    ''' Seeds a new note header for an entity, taking branch and user from the current shared
    ''' session instance, so that instance's Sucursal and Usuario must already be set.
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, Optional comunicacion As comunicacion = Nothing)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        With Cls.Factura
            ' Los siguientes se hace para que no se desarmen estos lazy eager.
            .Entidad = entidad
            .entidad_id = entidad.id

            ' For example, tipoNota "credito" yields "NOTA DE CREDITO", the value Load and the
            ' other methods compare against.
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id

            ' Without a communication, the note's existing Comunicacion is flagged "N"; a passed
            ' one is linked by id and flagged "U".
            If comunicacion Is Nothing Then
                .Comunicacion_linea.Comunicacion.EstadoFila = "N"
            Else
                .Comunicacion_linea.Comunicacion = comunicacion
                .Comunicacion_linea.comunicacion_id = comunicacion.id
                .Comunicacion_linea.Comunicacion.EstadoFila = "U"
            End If
        End With

    End Sub
    ''' <summary>
    ''' Same header setup as the four-argument constructor, but it first replaces the shared session
    ''' instance, so branch and user come from ClsVarSes and every later read of
    ''' ClsVariablesSesion.Instancia sees it.
    ''' </summary>
    Public Sub New(tipoNota As String, entidad As entidad, conciliado As Boolean, ClsVarSes As ClsVariablesSesion, Optional comunicacion As comunicacion = Nothing)
        ClsVariablesSesion.Instancia = ClsVarSes
        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        With Cls.Factura
            ' Los siguientes se hace para que no se desarmen estos lazy eager.
            .Entidad = entidad
            .entidad_id = entidad.id

            .tipo_factura = "NOTA DE " & tipoNota.ToUpper
            .conciliado = conciliado
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id

            If comunicacion Is Nothing Then
                .Comunicacion_linea.Comunicacion.EstadoFila = "N"
            Else
                .Comunicacion_linea.Comunicacion = comunicacion
                .Comunicacion_linea.comunicacion_id = comunicacion.id
                .Comunicacion_linea.Comunicacion.EstadoFila = "U"
            End If
        End With

    End Sub

    ''' <summary>
    ''' Builds a note from an existing invoice after swapping in the given session; a null
    ''' conciliado is passed through unchanged to NotaFromFactura.
    ''' </summary>
    Public Sub New(tipoNota As String, factura As factura, conciliado As Boolean?, clsVarSes As ClsVariablesSesion, Optional permitirDevolCheques As Boolean = False)
        ClsVariablesSesion.Instancia = clsVarSes
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        PermiteCheques = permitirDevolCheques
        ' The CONCEPTO additional is set before NotaFromFactura runs, so it is already on the
        ' header when the note is derived from the invoice.
        If tipoNota.ToUpper = "CREDITO" Then
            Cls.Factura.setAdicional(factura.vNombreAdicTipoNota, "CONCEPTO")
        End If
        ' The last argument is True here, unlike the two-argument constructor, which passes False.
        Cls.NotaFromFactura(tipoNota, factura, conciliado, True)

    End Sub
    ''' <summary>
    ''' Debit note from an invoice with the cheque toolbar enabled and cheque returns allowed; it
    ''' keeps the current session instance.
    ''' </summary>
    Public Sub New(factura As factura, conciliado As Boolean?)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Cls.NotaFromFactura("DEBITO", factura, conciliado, False)
        tsCheques.Enabled = True
        PermiteCheques = True
    End Sub

    ''' <summary>
    ''' Loads the note from a pre-invoice; Cls.Prefactura must be assigned before
    ''' CargarFacturaFromPrefactura reads it.
    ''' </summary>
    Public Sub New(prefac As prefactura, conciliado As Boolean)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        Cls.Prefactura = prefac
        If prefac.tipo_factura = "NOTA DE CREDITO" Then
            Cls.Factura.setAdicional(factura.vNombreAdicTipoNota, "CONCEPTO")
        End If
        Cls.CargarFacturaFromPrefactura(conciliado, Nothing, False, "")


    End Sub

    ''' <summary>
    ''' Payment-only mode: the invoice is shown as is, header, services, cheques and the line
    ''' context menu are disabled, and Save is rewired.
    ''' </summary>
    Public Sub New(factura As factura)
        InitializeComponent()
        soloPagos = True
        Cls.Factura = factura
        gbxDatosFactura.Enabled = False
        btnServicioFactura.Enabled = False
        tsCheques.Enabled = False
        dgvFacturaLineas.ContextMenuStrip = Nothing
        ' Removing the normal Save handler before adding the payment-only one makes a click run
        ' btnGuardarSoloPagos_Click instead of btnGuardar_Click.
        RemoveHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnGuardar.Click, AddressOf btnGuardarSoloPagos_Click
    End Sub

    ''' <summary>
    ''' Loads an existing invoice with the NDMora flag set and the header, services and cheque
    ''' controls disabled.
    ''' </summary>
    Public Sub New(factura As factura, NDMora As Boolean)
        InitializeComponent()
        Cls.Factura = factura
        Me.NDMora = NDMora
        gbxDatosFactura.Enabled = False
        btnServicioFactura.Enabled = False
        tsCheques.Enabled = False
    End Sub
    ' En  esta pestaña SIEMPRE debe usar Cls.Factura y NUNCA Cls.prefactura
    Dim ClsCom As New modComunicacion.ClsComunicacion

    ''' <summary>
    ''' Runs after a constructor has prepared Cls.Factura: it styles the form, checks the cash
    ''' register, then binds data and picks defaults from the header.
    ''' </summary>
    Private Sub FrmNotaCreditoDebito_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ClsEstilo.AplicarPropiedad(lblTitulo, "ForeColor", "ColorResaltado2")
        ClsEstilo.AplicarPropiedad(lblTotalFactura, "ForeColor", "ColorResaltado")
        btnGuardar.ForeColor = Label7.ForeColor
        btnSalir.ForeColor = Label7.ForeColor
        btnDevolverCheque.Image = My.Resources.buscar
        btnAgregarPago.Image = My.Resources.add
        btnEliminarPago.Image = My.Resources.borrar
        btnVuelto.Image = My.Resources.gastos
        erpInfo.Icon = My.Resources.info
        ' An invalid cash register closes the form and exits before any data is bound.
        If ClsVariablesSesion.Instancia.Usuario.CajaValida(True) = False Then
            Close()
            Exit Sub
        End If
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Cls.Factura.setAdicional(factura.vNombreAdicTipoNota, "CONCEPTO")
        Else
            erpInfo.SetError(lblTotalPago, Nothing)
        End If
        Text = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura) & " Cliente: " & Cls.Factura.Entidad.AyN

        ' Letter A applies only to reconciled notes for a Responsable Inscripto customer; every
        ' other case gets B.
        If Cls.Factura.conciliado = True And Cls.Factura.Entidad.condicion_iva_id = condicion_iva.CondicionIVAResponsableInscripto Then
            Cls.Factura.tipo = "A"
        Else
            Cls.Factura.tipo = "B"
        End If
        lblTitulo.Text = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura)
        dgvPago.AutoGenerateColumns = False
        dgvFacturaLineas.AutoGenerateColumns = False
        ' The payments grid edits Cls.Factura.lst_Pago through bgsPagos.
        bgsPagos.DataSource = Cls.Factura.lst_Pago
        dgvPago.DataSource = bgsPagos
        PrincipalPanel.Enabled = True
        ' Save starts disabled and is enabled elsewhere.
        btnGuardar.Enabled = False

        Dim DiasLimiteCliente = parametro.GetValor("DIAS LIMITE PARA COMPROBANTE CLIENTE", 0, "Cantidad de días hacia atrás que se permite cargar una factura o recibo del cliente")

        ' An empty parameter value is treated as zero days back.
        If DiasLimiteCliente = "" Then DiasLimiteCliente = 0

        ' For example, a limit of 5 allows dates from five days before today up to today; with 0,
        ' MinDate equals MaxDate and the picker is disabled.
        dtpFecha.MinDate = ClsMain.FechaHoy.AddDays(-DiasLimiteCliente)
        dtpFecha.Value = ClsMain.FechaHoy
        dtpFecha.MaxDate = ClsMain.FechaHoy
        If dtpFecha.MinDate = dtpFecha.MaxDate Then
            dtpFecha.Enabled = False
        End If

        ' If the available lines cannot be computed, the user sees the exception message and the
        ' form is closed.
        Try
            Cls.LineasDisponiblesParaFacturar()
        Catch ex As Exception
            MessageBox.Show("No se puede realizar la operación." & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End Try

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos
            ' When the note's user is not among the branch's active users, it is appended with
            ' Union so SelectedValue can still select it.
            If ClsEnumerados.Instancia.lst_UsuariosSucursalActivos.Exists(Function(x) x.id = Cls.Factura.usuario_id) = False Then
                .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos.Union(New usuario() {Cls.Factura.Usuario}).ToList
            End If
            .SelectedValue = Cls.Factura.usuario_id
            FuncUtiles.cbxAjustaAncho(cbxVendedor)
        End With
        ' A note linked to a saved pre-invoice takes its seller from that pre-invoice and shows
        ' the note's observation.
        If Cls.Factura.Prefactura.id > 0 Then
            cbxVendedor.SelectedValue = Cls.Factura.Prefactura.usuario_id
            txtObservacion.Text = Cls.Factura.observacion
        End If

        If Cls.Factura.conciliado = False Then
            colSuntuario.Visible = False
        End If
        actualizarLineas()

        ' Reconciled notes get the letters allowed by company and customer VAT; unreconciled ones
        ' can only be B.
        If Cls.Factura.conciliado Then
            cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Cls.Factura.Entidad.iva, Not Cls.Factura.tipo_factura.Contains("NOTA"), False, True, True)
        Else
            cbxTipo.DataSource = Nothing
            cbxTipo.Items.Add("B")
            cbxTipo.Text = "B"
        End If
        With cbxFiscal
            .ValueMember = "id"
            .DisplayMember = "nombre"
        End With
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"

            ' Points of sale are ordered by orden and kept only if they match the note's
            ' reconciled state and carry the COMPROBANTE additional "NOTA DE DEBITO".
            Dim lstPtoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden) _
                         .Where(Function(pt) pt.conciliado = Cls.Factura.conciliado _
                                            And pt.hasAdicional("COMPROBANTE", "NOTA DE DEBITO")).ToList

            .DataSource = lstPtoVta

            ' With a single point of sale there is nothing to choose, so the combo is locked.
            If .DataSource.Count = 1 Then .Enabled = False


            FuncUtiles.cbxAjustaAncho(cbxPtoVta)


            If Cls.Factura.conciliado Then

                ' The default prefers the first reconciled fiscal point whose fiscal device
                ' ControlarSiTieneFiscal confirms, falling back to the first reconciled non-fiscal
                ' one.
                Dim ptoPorDefecto = lstPtoVta.OrderBy(Function(pt) pt.orden) _
        .ToList.Find(Function(pt) pt.conciliado AndAlso pt.fiscal AndAlso Cls.iFiscal.ControlarSiTieneFiscal(pt.PtoVtaFiscal))
                If Not ptoPorDefecto Is Nothing AndAlso ptoPorDefecto.id > 0 Then
                    .SelectedValue = ptoPorDefecto.id
                Else

                    ptoPorDefecto = lstPtoVta.OrderBy(Function(pt) pt.orden) _
            .ToList.Find(Function(pt) pt.conciliado AndAlso pt.fiscal = False)


                    If Not ptoPorDefecto Is Nothing AndAlso ptoPorDefecto.id > 0 Then
                        .SelectedValue = ptoPorDefecto.id
                    End If

                End If
            End If

            ' refrescarPV is set before the type handler is invoked by hand, with cbxPtoVta as
            ' sender, to apply the chosen point of sale.
            refrescarPV = True
            cbxTipo_SelectedIndexChanged(cbxPtoVta, Nothing)
        End With

        ' The cheque toolbar appears only on debit notes whose constructor allowed cheque returns.
        tsCheques.Visible = Cls.Factura.tipo_factura = "NOTA DE DEBITO" And PermiteCheques
        BloquearNroFactura(True)
        InhabilitarModificacionPrefactura()
    End Sub

    ''' <summary>
    ''' When the note comes from a saved pre-invoice, its seller, services, cheques and line-editing
    ''' menu entries are locked or removed so the loaded lines stay as they are.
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
    ''' With no selected row, Cls.FacturaLinea is cleared so no stale line remains current.
    ''' </summary>
    Private Sub dgvFacturaLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvFacturaLineas.SelectionChanged
        If dgvFacturaLineas.SelectedRows.Count > 0 Then
            SeleccionarLinea()
        Else
            Cls.FacturaLinea = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Letter A is refused and focus kept when the client's CUIT fails FuncUtiles.CuitValido;
    ''' Cliente is cast to entidad to read cuil.
    ''' </summary>
    Private Sub cbxTipo_Validating(sender As Object, e As CancelEventArgs) Handles cbxTipo.Validating
        If cbxTipo.Text = "A" Then
            If FuncUtiles.CuitValido(CType(Cls.Factura.Cliente, entidad).cuil) = False Then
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
    ''' Compares dates only, so any time of day today is accepted.
    ''' </summary>
    Private Sub dtpFecha_Validating(sender As Object, e As CancelEventArgs) Handles dtpFecha.Validating
        If dtpFecha.Value.Date > ClsMain.FechaHoy.Date Then
            erpError.SetError(dtpFecha, "La fecha del comprobante no puede ser superior a hoy")
            e.Cancel = True
        Else
            erpError.SetError(dtpFecha, Nothing)
        End If
    End Sub


    Private Sub txtNroFact_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroFact.KeyPress
        ' Each keystroke is passed through FuncUtiles.contDecimal, which returns the character to
        ' keep.
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, True, 2)
    End Sub

    Private Sub txtNroFact_Leave(sender As Object, e As EventArgs) Handles txtNroFact.Leave
        ' On leaving, the number is normalised by CerosAIzq with width 8 and fill "0".
        txtNroFact.Text = FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0", True)
    End Sub

End Class
