' Lists promotions of type "PRONTO CONSUMO" and lets the user create or edit a promotion header
' and change the discount of its lines or delete them. A search through
' Cls.FindPromocionesActuales fills dgvPromociones, and selecting a promotion there makes it
' Cls.Promocion and fills dgvPromocionLinea with one row per line group. Selecting a row in the
' lines grid sets Cls.Promocion_linea. Every change marks EstadoFila on the entities, then runs
' Cls.IniciarTrn, Cls.PersistirPromocion and a commit or rollback, and on success calls
' ActualizarSimpleCommerce. Every action ends by running the search again, so both grids are
' rebuilt from the new result. Option Compare Text makes every string comparison in the file
' ignore case, including the EstadoFila checks.
Option Compare Text

Imports Telerik.WinControls
Imports modEntities
Imports modFunciones
Imports modStock
Imports modEstilos
Imports modPermisos

''' <summary>
''' Cls is the shared state of the form: the current promotion, the current line and the open
''' transaction all live on it, and the handlers below expect it to match the grid selection.
''' </summary>
Public Class FrmPromocionProntoConsumo
    ''' <summary>
    ''' Every read and save goes through this one instance, so whichever promotion it holds when a
    ''' button is pressed is the one that gets persisted.
    ''' </summary>
    Private Cls As New ClsPromocion
    Private colAzul, colRojo As Color
    ''' <summary>
    ''' Holds the last search result and serves as the DataSource of dgvPromociones.
    ''' </summary>
    Dim lstPromocion As New List(Of promocion)
    Dim lstPromocionLinea As New List(Of promocion_linea)
    Dim lstPromocinLineaTodas As New List(Of promocion_linea)
    ''' <summary>
    ''' Set only by the constructor and forwarded to every search in btnBuscar_Click.
    ''' </summary>
    Dim soloProdSelecc As Boolean = False
    ''' <summary>
    ''' descuentoNuevo and tipoNuevo carry the values entered in SolicitarTipoYDescuento to
    ''' btnModificarLinea_Click, and are valid only after that function returned True.
    ''' </summary>
    Dim descuentoNuevo As Decimal
    Dim tipoNuevo As String

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the product on Cls before Load runs, so the first search already has it.
    ''' </summary>
    Public Sub New(ByVal producto As producto, Optional soloProductoSeleccionado As Boolean = False)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls.Producto = producto
        soloProdSelecc = soloProductoSeleccionado
    End Sub

    ''' <summary>
    ''' Runs the Load setup on demand; if the form is shown later, the Load event runs the same
    ''' setup again.
    ''' </summary>
    Public Sub Iniciar()
        Me.FrmPromocionProntoConsumo_Load(Me, Nothing)
    End Sub

    Public Sub FrmPromocionProntoConsumo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' The columns are defined in the designer; without this the grids would add a column for
        ' every property of the bound objects, including the anonymous row objects of the lines
        ' grid.
        Me.dgvPromociones.AutoGenerateColumns = False
        Me.dgvPromocionLinea.AutoGenerateColumns = False
        ' GridFinder1 searches inside the lines grid and is made visible with F4 in the KeyDown
        ' handler.
        GridFinder1.Grilla = dgvPromocionLinea

        ' The combo must be filled before the search, because btnBuscar_Click reads
        ' cbxBusBaja.SelectedValue as its filter for dropped promotions.
        CargarControles()

        btnBuscar_Click(Nothing, Nothing)
    End Sub

    Private Sub CargarControles()
        ' The three options map onto a Nullable(Of Boolean) filter: Nothing means all promotions,
        ' True means those dropped and False means the active ones.
        Dim lstBooleano As New List(Of FuncUtiles.datoBooleano)
        lstBooleano.Add(New FuncUtiles.datoBooleano(Nothing, "Todas"))
        lstBooleano.Add(New FuncUtiles.datoBooleano(True, "Dadas de Baja"))
        lstBooleano.Add(New FuncUtiles.datoBooleano(False, "Activas"))

        With cbxBusBaja
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lstBooleano
            ' Makes "Activas" the default filter, so the first search only returns promotions that
            ' are not dropped.
            .SelectedValue = False
        End With
    End Sub

    Private Sub btnModificarLinea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarLinea.Click
        ' The selection is read before the dialog opens, so it reflects the rows chosen when the
        ' menu item was clicked.
        Dim lstPl As List(Of promocion_linea) = getLineasSeleccionadas()

        If SolicitarTipoYDescuento() Then
            If MessageBox.Show("¿Está seguro que desea guardar los cambios?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ''Precarga del descuento
                For Each pl_selecc In lstPl
                    ' Each grid row carries only the first line of its group as promoLinea; Find
                    ' looks it up by id in Cls.Promocion.lstPromocionLinea so the change lands on
                    ' the instance that PersistirPromocion saves.
                    Dim pl_act = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = pl_selecc.id)
                    pl_act.descuento = descuentoNuevo
                    pl_act.tipo = tipoNuevo
                    ' Lines still marked "N" keep that mark so they are saved as new rows; any
                    ' other line becomes "U" so it is saved as an update.
                    If pl_act.EstadoFila <> "N" Then
                        pl_act.EstadoFila = "U"
                    End If
                Next

                Dim exito As Boolean = False

                ' The transaction is opened by Cls and used by PersistirPromocion; exito becomes
                ' True only after Commit, so the follow-up steps below run only for a committed
                ' save.
                Cls.IniciarTrn()
                Try
                    Cls.PersistirPromocion()
                    Cls.gettrn.Commit()
                    exito = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                If exito Then
                    ' The changed lines go in as the list to update, and no list of lines to drop
                    ' is passed.
                    ActualizarSimpleCommerce(Nothing, lstPl)
                    MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ' Runs whether the save succeeded or not, rebinding both grids from a new search
                ' result instead of the edited objects.
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnEliminarLinea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEliminarLinea.Click
        If MessageBox.Show("¿Está seguro que desea eliminar las líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' Taken after the confirmation; with no current row the list is empty and only the
            ' save and search run.
            Dim lstPl As List(Of promocion_linea) = getLineasSeleccionadas()

            For Each pl_selecc In lstPl
                ' Marking "D" leaves the line in the list, and PersistirPromocion handles the
                ' removal; the lines grid already hides "D" rows when it is rebuilt.
                Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = pl_selecc.id).EstadoFila = "D"
            Next

            Dim exito As Boolean = False
            Cls.IniciarTrn()
            Try
                Cls.PersistirPromocion()
                Cls.gettrn.Commit()
                exito = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                ' A message containing "CONSTRAINT" is read as a line that other records still
                ' point to, so the user is told to end the promotion by date instead of deleting
                ' lines.
                If ex.Message.Contains("CONSTRAINT") Then
                    MessageBox.Show("No se pudo concretar la operación. Es posible que haya intentado eliminar alguna de sus líneas y tengan operaciones asociadas. Modifique la promoción con fecha de fin anterior a la fecha actual para darla de baja.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End Try

            If exito Then
                ' As in the modify handler, the deleted lines are passed as the list to update
                ' rather than as the list to drop.
                ActualizarSimpleCommerce(Nothing, lstPl)
                MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim FormularioProgreso As New Form
                Dim barraProgreso As New ProgressBar
                Dim lblProgreso As New Label
                lblProgreso.Text = "Aguarde un momento..."
                ' FuncUtiles.FormularioProgreso builds the window around the bar and label created
                ' here, and the bar gets one step per deleted line, e.g. 3 lines give Maximum 3.
                FormularioProgreso = FuncUtiles.FormularioProgreso(barraProgreso, lblProgreso)
                barraProgreso.Maximum = lstPl.Count
                FormularioProgreso.Show()
                Dim clsPro As New modStock.ClsProducto
                ' Runs after the commit, so processing of the cloned products for the removed
                ' lines happens outside the promotion transaction.
                clsPro.ProcesarBajaPromoProductosClones(lstPl)
                FormularioProgreso.Close()
            End If

            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnAgregar_Click(sender As System.Object, e As System.EventArgs) Handles btnAgregar.Click
        Dim frm As New FrmNuevaPromocion
        ' The permission check runs against the dialog form; without permission nothing is shown
        ' or saved.
        If ClsPermisos.getPermisoForm(frm) Then
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim promo As New promocion
                With promo
                    .descripcion = frm.TextoIngresado
                    .fecha_inicio = FuncUtiles.FechaHoraDesdeInicio(frm.dtpDesdeValue)
                    ' With no end date, fecha_fin gets the default value that dbCOLUMNS gives for
                    ' its type instead of a date from the dialog.
                    If frm.SinFechaFin Then
                        .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType)
                    Else
                        .fecha_fin = FuncUtiles.FechaHoraHastaFin(frm.dtpHastaValue)
                    End If
                    .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                    .tipo = "PRONTO CONSUMO"

                    ' A new promotion goes after all active cached promotions: active orders 1, 4
                    ' and 2 give 5, and no active promotion gives 1.
                    If .orden = 0 Then
                        Dim lstPromocionActivas As List(Of promocion) = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)
                        If lstPromocionActivas.Any Then
                            .orden = lstPromocionActivas.Max(Function(x) x.orden) + 1
                        Else
                            .orden = 1
                        End If
                    End If

                End With

                Dim exito As Boolean = False
                Cls.IniciarTrn()
                Dim trn = Cls.gettrn
                Try
                    ' The promotion must belong to a marketing campaign with this description; the
                    ' lookup trims and upper-cases it, and the campaign is created on first use.
                    Dim mkt = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = "PROMOCIONES PARA PRONTO CONSUMO")

                    If mkt Is Nothing Then
                        mkt = New marketing
                        mkt.descripcion = "PROMOCIONES PARA PRONTO CONSUMO"
                        mkt.fecha = ClsVariablesSesion.Instancia.FechaHoy
                        ' The campaign is inserted with the session connection and transaction
                        ' from ClsVariablesSesion, not through Cls.
                        mkt.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        ' The cached list is read again, so the next promotion finds this campaign.
                        ClsEnumerados.Instancia.lst_marketing = Nothing
                    End If

                    promo.marketing_id = mkt.id
                    ' The new promotion replaces the selected one on Cls, because
                    ' PersistirPromocion saves whatever Cls.Promocion holds.
                    Cls.Promocion = promo

                    Cls.PersistirPromocion()
                    Cls.gettrn.Commit()
                    exito = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                ' The promotion cache is cleared only after a commit; a rollback leaves the cached
                ' list as it was.
                If exito Then
                    ' The cached promotions are read again, so the next one goes after this one.
                    ClsEnumerados.Instancia.lstPromocion = Nothing
                    MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                promo = Nothing

                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnModificarPromo_Click(sender As System.Object, e As System.EventArgs) Handles btnModificarPromo.Click
        ' The dialog opens filled with the current promotion, which the context menu requires to
        ' exist before this item is enabled.
        Dim frm As New FrmNuevaPromocion(Cls.Promocion)
        If ClsPermisos.getPermisoForm(frm) Then
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The dialog values are written straight onto Cls.Promocion before saving; after a
                ' failed save the object keeps them until the search at the end rebinds the grid.
                With Cls.Promocion
                    .descripcion = frm.TextoIngresado
                    .fecha_inicio = FuncUtiles.FechaHoraDesdeInicio(frm.dtpDesdeValue)
                    If frm.SinFechaFin Then
                        .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType)
                    Else
                        .fecha_fin = FuncUtiles.FechaHoraHastaFin(frm.dtpHastaValue)
                    End If
                    .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                    .tipo = "PRONTO CONSUMO"
                    ' An existing non-zero order is kept; only a promotion with order 0 is moved
                    ' after the active ones, using the same rule as in btnAgregar_Click.
                    If .orden = 0 Then
                        Dim lstPromocionActivas As List(Of promocion) = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)
                        If lstPromocionActivas.Any Then
                            .orden = lstPromocionActivas.Max(Function(x) x.orden) + 1
                        Else
                            .orden = 1
                        End If
                    End If
                End With

                Dim exito As Boolean = False
                Cls.IniciarTrn()
                Dim trn = Cls.gettrn
                Try
                    Dim mkt = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = "PROMOCIONES PARA PRONTO CONSUMO")

                    If mkt Is Nothing Then
                        mkt = New marketing
                        mkt.descripcion = "PROMOCIONES PARA PRONTO CONSUMO"
                        mkt.fecha = ClsVariablesSesion.Instancia.FechaHoy
                        mkt.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        ' The cached list is read again, so the next promotion finds this campaign.
                        ClsEnumerados.Instancia.lst_marketing = Nothing
                    End If

                    ' Re-links the promotion to the campaign on every edit, so a promotion without
                    ' it gets it here.
                    Cls.Promocion.marketing_id = mkt.id

                    Cls.PersistirPromocion()
                    Cls.gettrn.Commit()
                    exito = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                If exito Then
                    ' A header change passes no line lists to the update.
                    ActualizarSimpleCommerce(Nothing, Nothing)
                    MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the type and value dialog and returns True only when it is confirmed, leaving the
    ''' chosen values in tipoNuevo and descuentoNuevo.
    ''' </summary>
    Private Function SolicitarTipoYDescuento() As Boolean
        Dim tipo As String = "PORCENTAJE"
        Dim descuento As Decimal = 0
        ' With exactly one row selected, the dialog starts from that line's current values, which
        ' come from Cls.Promocion_linea as set by dgvPromocionLinea_SelectionChanged; with several
        ' rows it starts from PORCENTAJE and 0.
        If dgvPromocionLinea.SelectedRows.Count = 1 Then
            tipo = Cls.Promocion_linea.tipo
            descuento = Cls.Promocion_linea.descuento
        End If
        Dim lstTipos As New List(Of String)
        lstTipos.Add("IMPORTE")
        lstTipos.Add("PORCENTAJE")
        Dim frm = New FrmIngresarDoble("Indique el tipo y valor de descuento.", "Tipo", "Descuento", lstTipos, "", "", "D", tipo, CStr(descuento), 0, True)
        If frm.ShowDialog = DialogResult.OK Then
            ' CDec converts the entered text using the current culture and throws
            ' InvalidCastException if the text is not numeric.
            descuentoNuevo = CDec(frm.TextoIngresado)
            tipoNuevo = frm.SelectedValue
            Return True
        End If
        ' On cancel the fields keep their earlier values and the caller saves nothing.
        Return False
    End Function

    ''' <summary>
    ''' Returns the promoLinea of each selected row, or of the current row if no full row is
    ''' selected, and an empty list when the grid has no current row.
    ''' </summary>
    Private Function getLineasSeleccionadas() As List(Of promocion_linea)
        Dim lstPl As New List(Of promocion_linea)
        If dgvPromocionLinea.SelectedRows.Count > 0 Then
            For Each dt As DataGridViewRow In dgvPromocionLinea.SelectedRows
                ' DataBoundItem is an Object holding an anonymous type, so promoLinea is resolved
                ' by late binding at run time.
                lstPl.Add(dt.DataBoundItem.promoLinea)
            Next
        ElseIf dgvPromocionLinea.CurrentRow IsNot Nothing Then
            lstPl.Add(dgvPromocionLinea.CurrentRow.DataBoundItem.promoLinea)
        End If
        Return lstPl
    End Function

    ''' <summary>
    ''' Passes the three fixed False flags to Cls.ActualizarSimpleCommerce; by its parameter names,
    ''' the first list holds the lines that were dropped and the second the lines to update.
    ''' </summary>
    Private Sub ActualizarSimpleCommerce(lstLineasBaja As List(Of promocion_linea), Optional lstPLActualizar As List(Of promocion_linea) = Nothing)
        Cls.ActualizarSimpleCommerce(lstLineasBaja, False, False, False, lstPLActualizar)
    End Sub

    Private Sub chkVigentes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVigentes.CheckedChanged
        ' The date picker is only usable while the "vigentes" filter is checked, matching the
        ' check in btnBuscar_Click.
        dtpVigente.Enabled = chkVigentes.Checked
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        ' A Date set to Nothing is Date.MinValue, so with the check off the search receives that
        ' value instead of a picked date.
        Dim fechaVigente As Date = Nothing
        If chkVigentes.Checked Then
            fechaVigente = dtpVigente.Value
        End If

        ' SelectedValue is an Object; the "Todas" option holds Nothing and gives an empty
        ' Nullable, while the other two give True or False.
        Dim dadoDeBaja As Nullable(Of Boolean) = cbxBusBaja.SelectedValue

        lstPromocion = Cls.FindPromocionesActuales("", fechaVigente, dadoDeBaja, True, False, 0, soloProdSelecc, "PRONTO CONSUMO")
        ' Rebinding raises SelectionChanged on dgvPromociones, which rebuilds the lines grid for
        ' the new current row.
        dgvPromociones.DataSource = lstPromocion
    End Sub

    Private Sub btnBuscarEnStock_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub lklInfo_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            ' Projects lstPromocinLineaTodas onto display names so FrmGrillaConBuscador shows one
            ' column per property, and does nothing when the lines grid has no current row.
            Dim lstDatos = (From l In lstPromocinLineaTodas _
                           Select New With {.Descripcion = l.vDescripcionLarga, .Desde = l.inicioPromo, .Hasta = l.v_finPromo,
                                             .Tipo = l.tipo, .Valor = l.descuento, .Para = l.vPara,
                                             .Aplicable = l.aplicable, .Automatico = l.vDetalleAutomatica, .Sucursal = l.vNombreSucursal, .Baja = l.vStrFechaBaja}).ToList
            Dim frm As Form = New FrmGrillaConBuscador(lstDatos, "Detalle de la Promoción", False, False)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            frm.ShowDialog()
        End If
    End Sub

    Private Sub dgvPromociones_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPromociones.SelectionChanged
        If dgvPromociones.CurrentRow IsNot Nothing Then
            ' Cls.Promocion follows the current row, so the modify and save handlers always work
            ' on the promotion the user last selected.
            Cls.Promocion = dgvPromociones.CurrentRow.DataBoundItem
        Else
            Cls.Promocion = Nothing
        End If
        ' Hides lines marked "D" or already dropped and groups the rest on their descriptive
        ' fields. Rows are ordered by the orden of each group's first line, and each row shows
        ' that first line's values. The price list names of the whole group are joined with " | ",
        ' so names A and B give "A | B". promoLinea keeps the first line for the edit handlers,
        ' and lstPromoLinea keeps the whole group.
        dgvPromocionLinea.DataSource = Cls.Promocion.lstPromocionLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso Not l.vDadaDeBaja). _
                                                                     GroupBy(Function(g) New With {.descripcion = g.descripcion,
                                                                                                                    .descuento = g.descuento,
                                                                                                                    .tope = g.tope,
                                                                                                                    .producto_id = g.producto_id,
                                                                                                                    .rubro_id = g.rubro_id,
                                                                                                                    .entidad_id = g.entidad_id,
                                                                                                                    .promocion_id = g.promocion_id,
                                                                                                                    .marca_id = g.marca_id,
                                                                                                                    .tipo = g.tipo,
                                                                                                                    .aplicable = g.aplicable,
                                                                                                                    .orden = g.orden,
                                                                                     .vDetalleAutomatica = g.vDetalleAutomatica}, Function(key, grupo) New With {.descripcion = key.descripcion,
                                                                                                                    .descuento = key.descuento,
                                                                                                                    .tope = key.tope,
                                                                                                                    .producto_id = key.producto_id,
                                                                                                                    .rubro_id = key.rubro_id,
                                                                                                                    .entidad_id = key.entidad_id,
                                                                                                                    .promocion_id = key.promocion_id,
                                                                                                                    .marca_id = key.marca_id,
                                                                                                                    .tipo = key.tipo,
                                                                                                                    .aplicable = key.aplicable,
                                                                                                                    .orden = key.orden,
                                                                                     .vDetalleAutomatica = key.vDetalleAutomatica,
                                                                                                                    .Group = grupo}).OrderBy(Function(o) o.Group.First.orden).
                                                                 Select(Function(gr) New With {.orden = gr.Group.First.orden,
                                                                                              .descripcion = gr.Group.First.descripcion,
                                                                                              .vDescripcionLarga = gr.Group.First.vDescripcionLarga,
                                                                                              .inicioPromo = gr.Group.First.inicioPromo,
                                                                                              .finPromo = gr.Group.First.finPromo,
                                                                                              .aplicable = gr.Group.First.aplicable,
                                                                                              .v_ListaPrecioNombre = String.Join(" | ", gr.Group.ToList.Select(Function(x) x.v_ListaPrecioNombre)),
                                                                                              .tipo = gr.Group.First.tipo,
                                                                                              .descuento = gr.Group.First.descuento,
                                                                                              .vTope = gr.Group.First.vTope,
                                                                                              .vTopeAut = gr.Group.First.vTopeAut,
                                                                                              .vPara = gr.Group.First.vPara,
                                                                                              .vQuitaSeniaNCAdic = gr.Group.First.vQuitaSeniaNCAdic,
                                                                                              .vDetalleAutomatica = gr.Group.First.vDetalleAutomatica,
                                                                                              .vNombreSucursal = gr.Group.First.vNombreSucursal,
                                                                                              .vStrFechaBaja = gr.Group.First.vStrFechaBaja,
                                                                                              .vEditarCombinacionesStr = gr.Group.First.vEditarCombinacionesStr,
                                                                                              .vCombinaciones = gr.Group.First.vCombinaciones,
                                                                                              .promoLinea = gr.Group.First,
                                                                                              .lstPromoLinea = gr.Group.ToList.Select(Function(pl) pl).ToList,
                                                                                              .lstListaPrecio = gr.Group.ToList.Select(Function(pl) pl.ListaPrecio).ToList}).ToList
    End Sub

    Private Sub cmsPromocion_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPromocion.Opening
        ' The modify item is enabled only while a promotion row is current, so its dialog opens
        ' with a promotion to edit.
        If dgvPromociones.CurrentRow IsNot Nothing Then
            btnModificarPromo.Enabled = True
        Else
            btnModificarPromo.Enabled = False
        End If
    End Sub

    Private Sub dgvPromocionLinea_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvPromocionLinea.SelectionChanged
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            ' Keeps Cls.Promocion_linea on the group's first line, which SolicitarTipoYDescuento
            ' reads to pre-fill the dialog.
            Cls.Promocion_linea = dgvPromocionLinea.CurrentRow.DataBoundItem.promoLinea
        Else
            Cls.Promocion_linea = Nothing
        End If
    End Sub

    Friend Sub FrmPromocionProntoConsumo_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The form sees keys pressed inside its controls only when KeyPreview is on; F4 shows the
        ' finder and never hides it.
        If e.KeyCode = Keys.F4 Then
            Me.GridFinder1.Visible = True
        End If
    End Sub

    Private Sub cmsLineas_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLineas.Opening
        ' Only the modify item depends on a current line; the delete item is not changed here.
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            btnModificarLinea.Enabled = True
        Else
            btnModificarLinea.Enabled = False
        End If
    End Sub
End Class
