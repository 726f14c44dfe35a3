' Sets up the sales invoice administration form. The constructors put an optional customer or cash
' register session into the shared ClsFV object. The Load handler then applies styles, fills the
' branch combo, applies the register filter, runs the first search and hides menu items, buttons
' and columns according to configuration, parameters and permissions. Iniciar lets a caller run
' that same load logic directly, optionally after setting the date range. UbicarFactura sets both
' dates to one invoice's date, locks the filter panel, searches all branches and selects that
' invoice's row.
Option Compare Text
Option Strict Off
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsEnumerados.EnumeradoFacturas
Imports modFunciones
Imports modFunciones.FuncMsg
Imports modFunciones.FuncStrings
Imports modEntities.ClsEnumerados.EnumeradoComprobantes

Imports modFunciones.FuncUtiles
Imports modReportes.FuncReportes
Imports lm = modVentas.My.Resources

Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form


    Sub New()

        InitializeComponent()

        desde = ClsMain.FechaHoy
        hasta = ClsMain.FechaHoy

    End Sub

    Sub New(ByVal Cliente As cliente)
        InitializeComponent()
        ClsFV.Cliente = Cliente

        desde = ClsMain.FechaHoy
        hasta = ClsMain.FechaHoy
    End Sub

    ''' <summary>
    ''' Unlike the other constructors, this one leaves desde and hasta alone; the date pickers are
    ''' instead taken from the register's opening and closing times in MostrarInfoCajaOperacion.
    ''' </summary>
    Public Sub New(ByVal CajaOperacion As caja_operacion)
        InitializeComponent()
        ClsFV.CajaOperacionFiltro = CajaOperacion
    End Sub
    ''' <summary>
    ''' setFechas runs first so the date pickers already hold the requested range when the load
    ''' logic performs its initial search.
    ''' </summary>
    Public Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
        setFechas(desde, hasta)
        FrmAdmFacturasVta_Load(Me, Nothing)
    End Sub
    Public Sub Iniciar()
        FrmAdmFacturasVta_Load(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the tbpFacturas tab page of this form.
    ''' </summary>
    Public ReadOnly Property Pestaña() As TabPage
        Get
            Pestaña = tbpFacturas
        End Get
    End Property

    Dim ClsFV As New ClsFacturaVta
    Dim ClsEst As New modEstilos.ClsEstilo
    Dim esHeredada As Boolean = False
    Dim usaProductoCalculo As Boolean = False
    Dim usaProductoStock As Boolean = False
    Dim filtrarPorFechaCreacion As Boolean = False
    Dim omitirBusquedaAlSeleccionarPestania As Boolean = False
    Dim colFore As Color, colBack As Color, colSelFore As Color, colSelBack As Color
    ''' <summary>
    ''' Evaluated once, when the form instance is created, against the active greeting templates.
    ''' </summary>
    Dim existePlantillaMail As Boolean = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")
    Private Sub FrmAdmFacturasVta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdecuarEstilos()
        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.get_lst_SucursalesSesionTodas(False)
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        End With
        FuncUtiles.cbxAjustaAncho(cbxSucursal)
        MostrarInfoCajaOperacion()
        ' The perception detail panel is shown only when the configuration marks the company as a
        ' perception agent.
        spcDetalleLineas.Panel2Collapsed = Not cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION

        ' Option Compare Text makes this comparison case-insensitive, so "si" also keeps decimals;
        ' any other value formats quantities as whole numbers.
        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvFacturaLineas.Columns(Cantidad.Index).DefaultCellStyle.Format = "N0"
        End If
        ' The initial search runs before the flag below is set and before AdecuarControles removes
        ' items and hides columns.
        btnBuscarVentas_Click(Nothing, Nothing)
        omitirBusquedaAlSeleccionarPestania = True
        AdecuarControles()
    End Sub
    Private Sub FrmAdmFactuasVta_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Calls the tab selection handler with the tab control as sender, as if the invoices tab
        ' had just been selected.
        tbcPestanias_SelectedIndexChanged(tbpFacturas.Parent, New System.EventArgs)
    End Sub

    Private Sub AdecuarEstilos()
        Dim tmp As Form = Me
        ClsEst.AplicarEstilo(tmp, False)
        ColocarHotKeys(False)

        btnEnviarMailFactura.Image = lm.Resources.lock
        btnConciliarPrueba.Image = lm.Resources.lock
        btnAnularFactura.Image = lm.Resources.lock
        btnEliminarFactura.Image = lm.Resources.lock
        btnDevolverChequeRechazado.Image = lm.Resources.lock

        btnModificarNro.Image = lm.Resources.lock
        btnModifFormaPago.Image = lm.Resources.lock
        btnModificarVencimiento.Image = lm.Resources.lock
        btnModificarObservacion.Image = lm.Resources.lock
        btnFacModificarVendedor.Image = lm.Resources.lock

        btnFacModificarVendedor.Image = lm.Resources.lock

        btnEnviarFiscal.Image = lm.Resources.lock

        chkFoto.BackColor = chkFoto.Parent.BackColor

        ' Read after AplicarEstilo, so these hold the grid's styled default and selection colours
        ' rather than the designer values.
        colFore = dgvFacturas.DefaultCellStyle.ForeColor
        colBack = dgvFacturas.DefaultCellStyle.BackColor
        colSelFore = dgvFacturas.DefaultCellStyle.SelectionForeColor
        colSelBack = dgvFacturas.DefaultCellStyle.SelectionBackColor


    End Sub

    Private Sub MostrarInfoCajaOperacion()
        Dim unaCaja As caja_operacion
        unaCaja = ClsFV.CajaOperacionFiltro
        ' An id above zero means the form was opened for a register session; dates and branch come
        ' from that session and are locked so the user cannot widen the search.
        If unaCaja.id > 0 Then

            ''''''Cargo el Filtro''''''
            dtpDesde.Value = unaCaja.apertura
            dtpDesde.Enabled = False
            dtpHasta.Enabled = False
            cbxSucursal.Enabled = False

            With cbxSucursal
                .SelectedValue = unaCaja.Caja.sucursal_id
            End With

            ' A closed session ends at its closing time; an open one uses today as the end of the
            ' range.
            If unaCaja.vCerrada Then
                dtpHasta.Value = unaCaja.cierre
            Else
                dtpHasta.Value = ClsMain.FechaHoy
            End If

            gbxFacturas.Text = String.Format("Facturas de la Caja {0} abierta el {1} por {2}", unaCaja.Caja.nombre, unaCaja.apertura.ToString("g"), CType(unaCaja.Usuario, entidad).ApeyNom)
            tsFactura.Visible = False
        End If

        unaCaja = Nothing

    End Sub

    Private Sub AdecuarControles()
        pbxFoto.Visible = False
        If Not ClsVentaAgilProdCant.UsaTipoComanda Then
            cmsFacturas.Items.Remove(btnImprimirComanda)
        End If
        ' An id of 0 means no customer was given. Otherwise the customer column is hidden.
        If CType(ClsFV.Cliente, entidad).id = 0 Then
            tsFactura.Items.Remove(btnDevolverChequeRechazado) 'Solo dev ed entes pq hay ptoVta prefac solo para clientes
            tsFactura.Items.Remove(tsSeparadorCheques)
        Else
            colCliente.Visible = False
        End If

        btnFacturaAzul.Visible = modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "GENERAR FACTURA VENTA FICTICIA", False, "", "Creado dinamicamente, agregar descripcion")

        If ClsFV.UsaVentaAgil Then
            tsdFactura.DropDownItems.Remove(btnFacturaPrueba)
        End If

        ' The parameter defaults to "1", so images are shown unless the stored value is something
        ' other than "1".
        chkFoto.Checked = ("1" = parametro.GetValor("MOSTRAR IMAGEN EN FACTURA", "1", "Valor POR DEFECTO para indicar si se muestran o no las imágenes de productos en una Prefactura/Factura, o Gestión Cliente.", ClsEnumerados.Acceso.USUARIO, "VENTA"))

        If Not ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE") Then cmsFacturas.Items.Remove(btnEnviarMailFactura)
        ' The comanda print item needs both the comanda type (checked above) and an observation
        ' characteristic mentioning TEXTO COMANDA; failing either removes it.
        If Not ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) (x.tipo = "FACTURA CLIENTE.OBSERVACION") And x.descripcion.ToUpper.Contains("TEXTO COMANDA")) Then
            cmsFacturas.Items.Remove(btnImprimirComanda)
        End If

        If "1" <> parametro.GetValor("USA ORDEN ENTREGA", "0", "1=Si el sistema utiliza Ordenes de Entrega. 0=No utiliza.", ClsEnumerados.Acceso.SISTEMA, "SISTEMA") Then
            cmsFacturas.Items.Remove(tsSepOrdenEntrega)
            cmsFacturas.Items.Remove(btnGenerarOrdenEntrega)
        End If
        ' The CAE column stays visible only if some point of sale of the session's company has the
        ' TIPO_FACTURA additional value "E".
        If Not ClsEnumerados.Instancia.lstPtoVta.Exists(Function(x) (x.Sucursal.empresa_id = ClsVariablesSesion.Instancia.Empresa.id) AndAlso x.hasAdicional("TIPO_FACTURA", "E")) Then
            colCae.Visible = False
        End If
        If Not cfg_Configuracion.Param_USA_NOTA_CREDITO_CONCEPTO_DIRECTA Then
            btnNotaDeCreditoPrueba.Visible = False
        End If


    End Sub
    Public Sub setFechas(ByVal desde As Date, ByVal hasta As Date)
        dtpDesde.Value = desde
        dtpHasta.Value = hasta
    End Sub

    Public Sub UbicarFactura(ByVal unaFactura As factura)

        dtpDesde.Value = unaFactura.Proceso.fechahora
        dtpHasta.Value = unaFactura.Proceso.fechahora

        spcInfoFacturas.Panel1Collapsed = False

        lblTextoInformativo.Text = String.Format("Solo se muestra la Factura Nro. {0} buscada. Para volver a activar los filtros haga clic en 'Activar Filtros'.", unaFactura.vNroComprobanteContable)
        lblTextoInformativo.ForeColor = Color.Red
        chbActivarFiltros.Visible = True
        ' Set before the search so that this search runs with the flag already on.
        filtrarPorFechaCreacion = True

        ' The filter panel stays locked until the user reactivates it through chbActivarFiltros.
        pnlFiltros.Enabled = False
        cbxSucursal.SelectedValue = 0 'Para que busque en todas las Sucursales
        btnBuscarVentas_Click(Nothing, Nothing)

        ' Clears the previous selection so that only the located invoice ends up selected.
        For Each unaFila As DataGridViewRow In dgvFacturas.SelectedRows
            unaFila.Selected = False
        Next

        For Each unaFilaFac As DataGridViewRow In dgvFacturas.Rows

            ' Assumes every row is bound to a factura; rows are matched by id, not by number.
            If DirectCast(unaFilaFac.DataBoundItem, factura).id = unaFactura.id Then 'compara el ID de la factura almacenada en la fila con el ID de la factura buscada
                unaFilaFac.Selected = True
                ' Setting CurrentCell moves the grid's current position to the found row.
                dgvFacturas.CurrentCell = unaFilaFac.Cells(colFacNro.Index)
                Exit For ' corta el loop ya que se encontró la factura buscada
            End If

        Next

        ' Called explicitly after the selection changes so that the selection logic runs once for
        ' the final state, including when no row matched.
        dgvFacturas_SelectionChanged(Nothing, Nothing)

    End Sub


End Class
