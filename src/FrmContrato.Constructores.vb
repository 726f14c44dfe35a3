' Shows contracts in a grid, optionally for a single client, and filters them with two link labels
' that act as on/off toggles. Each constructor runs InitializeComponent and then either stores a
' client on Cls or stores a list of contracts. The Load handler does the following in order: it
' applies styling, binds the grids to their BindingSources, removes optional tabs according to
' parameters, and then clicks the "vigentes" toggle so filtering starts on that view.
' UbicarContrato reuses the search button handler and then selects one row.
Imports modProduccion
Imports modEntities
Imports modEstilos

Partial Public Class FrmContrato
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' btnContrBuscar_Click clears Cls.Cliente.lst_Contrato before it filters.
    ''' </summary>
    Private Cls As New ClsContrato()
    Private clsEst As New ClsEstilo(Nothing)
    ''' <summary>
    ''' Typed to contrato, so the grid columns bind to contrato members even while the source is
    ''' empty.
    ''' </summary>
    Private bgsContratos As New BindingSource(GetType(contrato), "")
    Private bgsContratoServicio As New BindingSource()
    Private bgsDomEntrega As New BindingSource()
    ''' <summary>
    ''' Bold marks an active filter link and regular marks an inactive one.
    ''' </summary>
    Private fuenteSel As New Font("Verdana", 9.0F, FontStyle.Bold)
    Private fuenteNoSel As New Font("Verdana", 9.0F, FontStyle.Regular)
    Private pnlFacturaOcultar As Boolean = False

    Public Sub New(ByVal Cliente As cliente)

        InitializeComponent()
        Cls.Cliente = Cliente

    End Sub

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Sub New(ListaContrato As List(Of contrato))

        InitializeComponent()
        lstContratoAMostrar = ListaContrato

    End Sub

    ''' <summary>
    ''' Calls the Load handler directly with a Nothing event argument, so the whole setup can run
    ''' again on demand.
    ''' </summary>
    Public Sub Iniciar()

        FrmContrato_Load(Me, Nothing)

    End Sub

    ' Busca el contrato en la grilla y lo hace seleccionarse. Se cambian las fechas para que se vea
    Public Sub UbicarContrato(ByVal unContrato As contrato)
        ' Both ends of the range get the start date, so the search covers that single day.
        dtpDesde.Value = unContrato.fecha_inicio
        dtpHasta.Value = unContrato.fecha_inicio
        btnContrBuscar_Click(Nothing, Nothing)
        ' Clears the current selection so that only the located contract ends up selected.
        For Each fila As DataGridViewRow In dgvContratos.SelectedRows
            fila.Selected = False
        Next
        For Each fila As DataGridViewRow In dgvContratos.Rows
            ' Matches by id rather than by reference, so an equal contract loaded by the new
            ' search still matches. Exit For stops at the first match.
            If CType(fila.DataBoundItem, contrato).id = unContrato.id Then
                fila.Selected = True
                Exit For
            End If
        Next
    End Sub

    Private Sub FrmContrato_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        clsEst.AplicarEstilo(Me, False)
        colorProximoAVencer = Color.Gold
        colorCuotasImpagas = Color.OrangeRed
        txtCuotasImp.BackColor = colorCuotasImpagas
        txtProxAVencer.BackColor = colorProximoAVencer
        InicializarControles()

        ' Esconder los paneles opcionales y eliminar solapas segun el proyecto
        Dim usaContrProd As Boolean = parametro.GetValor("CONTRATOS DE PRODUCTOS", "0", "Si se permite cargar productos en un contrato o no.")
        ' GetValor defaults to "0", which converts to False, so the tab is removed unless the
        ' parameter is set.
        If Not usaContrProd Then TabControl3.TabPages.Remove(tbpProductos)
        Dim usaEntrega As Boolean = parametro.GetValor("USA ENTREGA EN CONTRATO", "0", "Si usa entrega en un contrato o no.")
        If Not usaEntrega Then TabControl3.TabPages.Remove(tbpEntrega)
        If Not cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES Then TabControl3.TabPages.Remove(tbpEntidades)
        ' Mono leaves hidden the page that takes the place of a removed selected page.
        If TabControl3.TabCount > 0 Then TabControl3.SelectedTab.Show()

        colBack = dgvContratos.DefaultCellStyle.BackColor
        colSelBack = dgvContratos.DefaultCellStyle.SelectionBackColor

        ' Si no es Remises, no se ve el panel de vencimiento.
        pnlFiltrosVencimiento.Visible = Not ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.proy_Remises

        ' An id of 0 counts as having no client, so the client name column is shown.
        If Cls.Cliente Is Nothing OrElse Cls.Cliente.id = 0 Then
            colClienteApeyNom.Visible = True
        Else
            colClienteApeyNom.Visible = False
        End If

        ' Tomamos esta opcion por defecto
        lklVigentes.LinkVisited = False
        ' LinkVisited is forced to False first, so the toggle handler switches "vigentes" on: bold
        ' font, date panel hidden, then filtered.
        lklVigentes_LinkClicked(lklVigentes, Nothing)
        spcTodo.Panel2Collapsed = True

    End Sub

    Private Sub InicializarControles()
        ' With auto-generation off, only the columns defined in the designer appear.
        dgvContratos.AutoGenerateColumns = False
        dgvContratoServicios.AutoGenerateColumns = False
        dgvDomEntrega.AutoGenerateColumns = False

        dgvContratos.DataSource = bgsContratos
        dgvContratoServicios.DataSource = bgsContratoServicio
        dgvDomEntrega.DataSource = bgsDomEntrega
    End Sub

    Public ReadOnly Property Pestaña As TabPage
        Get
            Return Me.tbpContratos
        End Get
    End Property

    ''' <summary>
    ''' The date panel is visible only when "no vigentes" is on and "vigentes" is off. For example,
    ''' turning "vigentes" off while "no vigentes" is on shows the panel.
    ''' </summary>
    Private Sub lklVigentes_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklVigentes.LinkClicked
        Dim lbl As LinkLabel = sender
        If lbl.LinkVisited Then
            lbl.Font = fuenteNoSel
            lbl.LinkVisited = False
            If Not lklNoVigentes.LinkVisited Then
                pnlFechas.Visible = False
            Else
                pnlFechas.Visible = True
            End If
        Else
            lbl.Font = fuenteSel
            lbl.LinkVisited = True
            pnlFechas.Visible = False
        End If
        lbl = Nothing
        FiltrarContratos()
    End Sub

    ''' <summary>
    ''' This mirrors the "vigentes" handler. For example, turning this on while "vigentes" is
    ''' already on leaves the panel hidden.
    ''' </summary>
    Private Sub lklNoVigentes_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklNoVigentes.LinkClicked
        Dim lbl As LinkLabel = sender
        If lbl.LinkVisited Then
            lbl.Font = fuenteNoSel
            lbl.LinkVisited = False
            pnlFechas.Visible = False
        Else
            lbl.Font = fuenteSel
            lbl.LinkVisited = True
            If Not lklVigentes.LinkVisited Then
                pnlFechas.Visible = True
            Else
                pnlFechas.Visible = False
            End If

        End If
        lbl = Nothing
        FiltrarContratos()
    End Sub

    Private Sub btnContrBuscar_Click(sender As System.Object, e As System.EventArgs) Handles btnContrBuscar.Click
        Cls.Cliente.lst_Contrato = Nothing
        FiltrarContratos()
    End Sub

End Class
