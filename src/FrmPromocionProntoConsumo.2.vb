' A form for "PRONTO CONSUMO" promotions: it searches them by validity date and by active or
' deactivated state, shows the lines of the selected promotion in groups, and lets the user create
' or edit a promotion header, change the discount of the selected line groups, or delete them. The
' handlers communicate through Cls. The promotions grid's selection handler sets Cls.Promocion,
' and the lines grid's selection handler sets Cls.Promocion_linea; the edit, delete and discount
' handlers read those values, so the selection must come first. Each save opens a transaction on
' Cls, persists the promotion, and then commits or rolls back. Every save path then ends by
' searching again, which rebinds both grids.
Option Compare Text

Imports modEntities
Imports modEstilos.ClsEstilo
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modPermisos.ClsPermisos
Imports modVentas.My.Resources
Imports modStock
Imports modVentas.ClsPromocion

Public Class FrmPromocionProntoConsumo
    ''' <summary>
    ''' Holds the current promotion, the current line, the product and the transaction. All
    ''' persistence in this form goes through this one instance.
    ''' </summary>
    Private Cls As New ClsPromocion

    Dim colAzul As Color
    Dim colRojo As Color

    'Variables para el filtro y la colección de las promociones
    Dim lstPromocion As New List(Of promocion)
    Dim lstPromocionLinea As New List(Of promocion_linea)
    Dim lstPromocinLineaTodas As New List(Of promocion_linea)
    ''' <summary>
    ''' Passed to FindPromocionesActuales on every search. Only the second constructor can set it to
    ''' True.
    ''' </summary>
    Dim soloProdSelecc As Boolean = False

    ''' <summary>
    ''' Set by SolicitarTipoYDescuento only when its dialog returns OK. btnModificarLinea_Click
    ''' reads it right after that call returns True.
    ''' </summary>
    Dim descuentoNuevo As Decimal
    Dim tipoNuevo As String

    Public Sub New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the product on Cls before Load runs, so later calls on Cls can see it.
    ''' </summary>
    Public Sub New(ByVal producto As producto, Optional ByVal soloProductoSeleccionado As Boolean = False)

        InitializeComponent()
        Cls.Producto = producto
        soloProdSelecc = soloProductoSeleccionado

    End Sub

    ''' <summary>
    ''' Runs the load handler directly. If the form is shown afterwards, Load fires again and the
    ''' setup and search run a second time.
    ''' </summary>
    Public Sub Iniciar()

        FrmPromocionProntoConsumo_Load(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Turning off column auto-generation keeps the grids to their designer columns. This matters
    ''' because the line rows are anonymous objects with many members. The finder is bound to the
    ''' lines grid, and the search runs only after CargarControles has filled the state filter.
    ''' </summary>
    Public Sub FrmPromocionProntoConsumo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        dgvPromociones.AutoGenerateColumns = False
        dgvPromocionLinea.AutoGenerateColumns = False
        GridFinder1.Grilla = dgvPromocionLinea

        CargarControles()

        btnBuscar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the state filter. Its ValueMember "id" supplies Nothing for all promotions, True for
    ''' deactivated and False for active; btnBuscar_Click reads it as a Nullable(Of Boolean).
    ''' </summary>
    Private Sub CargarControles()

        Dim lstBaja As New List(Of datoBooleano)
        lstBaja.Add(New datoBooleano(Nothing, "Todas"))
        lstBaja.Add(New datoBooleano(True, "Dadas de Baja"))
        lstBaja.Add(New datoBooleano(False, "Activas"))

        With cbxBusBaja
            .ValueMember = "id"
            .DisplayMember = "valor"
            .DataSource = lstBaja

            ' Selects "Activas" by matching the value False. This only works after DataSource is
            ' set, so the first search shows active promotions.
            .SelectedValue = False
        End With

    End Sub

    ''' <summary>
    ''' Every grid row stands for a whole group of lines, so the new discount applies to all of
    ''' them. For example, a row whose lists read "A | B" updates both underlying lines. The lines
    ''' are collected before the dialog opens.
    ''' </summary>
    Private Sub btnModificarLinea_Click(sender As Object, e As EventArgs) Handles btnModificarLinea.Click

        Dim lstPromLinea As List(Of promocion_linea) = getLineasSeleccionadas()
        If Not SolicitarTipoYDescuento() Then Return

        If MessageBox.Show("¿Está seguro que desea guardar los cambios?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            For Each pl In lstPromLinea
                ' Finds the line by id in the current promotion's own line list and edits it
                ' there.
                Dim plAct As promocion_linea = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = pl.id)
                plAct.descuento = descuentoNuevo
                plAct.tipo = tipoNuevo
                ' A line marked "N" keeps that mark so it stays a new line; any other line becomes
                ' "U". Under Option Compare Text these comparisons of the state letter ignore
                ' case.
                If plAct.EstadoFila <> "N" Then
                    plAct.EstadoFila = "U"
                End If
            Next

            ' blnSeGuardo ensures the sync call and the success message run only after a commit.
            ' Any exception from persisting or committing leads to a rollback and a warning
            ' instead.
            Dim blnSeGuardo As Boolean = False
            Cls.IniciarTrn()
            Try

                Cls.PersistirPromocion()
                Cls.gettrn.Commit()
                blnSeGuardo = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show(ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            If blnSeGuardo Then
                ' Nothing is passed as the list of lines to drop, and the edited lines are passed
                ' as the ones to update.
                ActualizarSimpleCommerce(Nothing, lstPromLinea)
                MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Searching again rebinds the promotions grid, whose selection handler then regroups
            ' the lines.
            btnBuscar_Click(Nothing, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Marks every line of each selected group "D" and saves. On success it syncs, then passes the
    ''' deleted lines to ClsProducto for their follow-up processing.
    ''' </summary>
    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click

        If MessageBox.Show("¿Está seguro que desea eliminar las líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            Dim lstPromLinea As List(Of promocion_linea) = getLineasSeleccionadas()
            For Each pl In lstPromLinea
                Dim plAct As promocion_linea = Cls.Promocion.lstPromocionLinea.Find(Function(x) x.id = pl.id)
                plAct.EstadoFila = "D"
            Next

            Dim blnSeGuardo As Boolean = False
            Cls.IniciarTrn()
            Try

                Cls.PersistirPromocion()
                Cls.gettrn.Commit()
                blnSeGuardo = True
            Catch ex As Exception
                Cls.gettrn.Rollback()

                ' String.Contains is a .NET method, so Option Compare Text does not apply to it.
                ' The match on "CONSTRAINT" is case-sensitive.
                If ex.Message.Contains("CONSTRAINT") Then
                    MessageBox.Show("No se pudo concretar la operación. Es posible que haya intentado eliminar alguna de sus líneas y tengan operaciones asociadas. Modifique la promoción con fecha de fin anterior a la fecha actual para darla de baja.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show(ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End Try

            If blnSeGuardo Then
                ActualizarSimpleCommerce(Nothing, lstPromLinea)
                MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' A progress window, with its maximum set to the number of deleted lines, stays
                ' open while ClsProducto processes those lines, and is closed afterwards. The form
                ' returned by FormularioProgreso replaces the one created here.
                Dim frm As New Form
                Dim pb As New ProgressBar
                Dim lblTexto As New Label
                lblTexto.Text = "Aguarde un momento..."
                frm = FuncUtiles.FormularioProgreso(pb, lblTexto)
                pb.Maximum = lstPromLinea.Count
                frm.Show()
                Dim ciProducto As New ClsProducto
                ciProducto.ProcesarBajaPromoProductosClones(lstPromLinea)
                frm.Close()
            End If

            btnBuscar_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Creates a promotion only if the user has permission for FrmNuevaPromocion and confirms its
    ''' dialog. It then runs the same save sequence as the line handlers.
    ''' </summary>
    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        Dim frm As New FrmNuevaPromocion
        If getPermisoForm(frm) Then
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim p As New promocion
                With p
                    .descripcion = frm.TextoIngresado
                    .fecha_inicio = FechaHoraDesdeInicio(frm.DtpDesdeValue)

                    If frm.SinFechaFin Then
                        ' With no end date, fecha_fin gets the default value that dbCOLUMNS gives
                        ' for the field's type.
                        .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType())
                    Else
                        .fecha_fin = FechaHoraHastaFin(frm.DtpHastaValue)
                    End If
                    .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                    .tipo = "PRONTO CONSUMO"
                    ' When orden is still 0, the promotion goes after every active promotion. For
                    ' example, active orders 1, 3 and 4 give 5; with no active promotions, it gets
                    ' 1.
                    If .orden = 0 Then
                        Dim lstProm As List(Of promocion) = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)
                        If lstProm.Any Then
                            .orden = lstProm.Max(Function(x) x.orden) + 1
                        Else
                            .orden = 1
                        End If
                    End If
                    Dim blnSeGuardo As Boolean = False
                    Cls.IniciarTrn()
                    Try
                        ' Looks for the marketing record by its trimmed, upper-cased description.
                        ' If none exists, one is inserted with the session's connection and
                        ' transaction, and its id is then copied onto the promotion.
                        Dim mMarketing As modEntities.marketing = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = "PROMOCIONES PARA PRONTO CONSUMO")

                        If mMarketing Is Nothing Then
                            mMarketing = New modEntities.marketing
                            mMarketing.descripcion = "PROMOCIONES PARA PRONTO CONSUMO"
                            mMarketing.fecha = ClsVariablesSesion.Instancia.FechaHoy
                            mMarketing.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If

                        p.marketing_id = mMarketing.id
                        ' Replaces the selected promotion on Cls, so PersistirPromocion works on
                        ' the new one until the search runs again.
                        Cls.Promocion = p
                        Cls.PersistirPromocion()
                        Cls.gettrn.Commit()
                        blnSeGuardo = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        MessageBox.Show(ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                    If blnSeGuardo Then
                        MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End With
                ' Runs after any OK from the dialog, whether the save succeeded or not.
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits the selected promotion in place, following the same steps as adding one. An existing
    ''' orden is kept; a new one is assigned only when it is 0. The sync call is given no line
    ''' lists.
    ''' </summary>
    Private Sub btnModificarPromo_Click(sender As Object, e As EventArgs) Handles btnModificarPromo.Click
        Dim frm As New FrmNuevaPromocion(Cls.Promocion)
        If getPermisoForm(frm) Then
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim p As promocion = Cls.Promocion
                With p
                    .descripcion = frm.TextoIngresado
                    .fecha_inicio = FechaHoraDesdeInicio(frm.DtpDesdeValue)

                    If frm.SinFechaFin Then
                        .fecha_fin = dbCOLUMNS.getDefaultValue(.fecha_fin.GetType())
                    Else
                        .fecha_fin = FechaHoraHastaFin(frm.DtpHastaValue)
                    End If
                    .empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                    .tipo = "PRONTO CONSUMO"
                    If .orden = 0 Then
                        Dim lstProm As List(Of promocion) = ClsEnumerados.Instancia.lstPromocion.FindAll(Function(x) x.vPromocionActiva)
                        If lstProm.Any Then
                            .orden = lstProm.Max(Function(x) x.orden) + 1
                        Else
                            .orden = 1
                        End If
                    End If
                    Dim blnSeGuardo As Boolean = False
                    Cls.IniciarTrn()
                    Try
                        Dim mMarketing As modEntities.marketing = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = "PROMOCIONES PARA PRONTO CONSUMO")

                        If mMarketing Is Nothing Then
                            mMarketing = New modEntities.marketing
                            mMarketing.descripcion = "PROMOCIONES PARA PRONTO CONSUMO"
                            mMarketing.fecha = ClsVariablesSesion.Instancia.FechaHoy
                            mMarketing.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If

                        p.marketing_id = mMarketing.id
                        Cls.Promocion = p
                        Cls.PersistirPromocion()
                        Cls.gettrn.Commit()
                        blnSeGuardo = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        MessageBox.Show(ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                    If blnSeGuardo Then
                        ActualizarSimpleCommerce(Nothing)
                        MessageBox.Show("La promoción se guardó correctamente en el sistema.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If
                End With
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults to "PORCENTAJE" and 0. When exactly one row is selected, the dialog is prefilled
    ''' with Cls.Promocion_linea, the first line of that row's group. With several rows selected,
    ''' the defaults apply. The entered text is assigned to a Decimal through implicit conversion.
    ''' </summary>
    Private Function SolicitarTipoYDescuento() As Boolean

        Dim strTipo As String = "PORCENTAJE"
        Dim valor As Decimal = 0
        If dgvPromocionLinea.SelectedRows.Count = 1 Then
            strTipo = Cls.Promocion_linea.tipo
            valor = Cls.Promocion_linea.descuento
        End If
        Dim lstTipo As New List(Of String)
        lstTipo.Add("IMPORTE")
        lstTipo.Add("PORCENTAJE")
        Dim frm As New FrmIngresarDoble("Indique el tipo y valor de descuento.", "Tipo", "Descuento", lstTipo, "", "", "D", strTipo, valor, 0D, True)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            descuentoNuevo = frm.TextoIngresado
            tipoNuevo = frm.SelectedValue
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns the lines of every selected row. With no selection it uses the current row, and with
    ''' neither it returns an empty list. Groups do not overlap, so two rows with 2 lines and 1 line
    ''' give 3.
    ''' </summary>
    Private Function getLineasSeleccionadas() As List(Of promocion_linea)

        Dim lst As New List(Of promocion_linea)

        If dgvPromocionLinea.SelectedRows.Count > 0 Then
            For Each fila As DataGridViewRow In dgvPromocionLinea.SelectedRows
                ' DataBoundItem is an anonymous type from the grouping query, so lst_prom_linea is
                ' resolved late-bound at run time. Renaming that member in the query breaks this
                ' line only when it runs, not when it compiles.
                lst.AddRange(CType(fila.DataBoundItem.lst_prom_linea, List(Of promocion_linea)))
            Next
        Else
            If dgvPromocionLinea.CurrentRow IsNot Nothing Then
                ' This is also a late-bound read of the anonymous row.
                lst.AddRange(CType(dgvPromocionLinea.CurrentRow.DataBoundItem.lst_prom_linea, List(Of promocion_linea)))
            End If
        End If

        Return lst

    End Function

    ''' <summary>
    ''' Forwards both lists with three fixed False flags, so every caller in this form syncs the
    ''' same way.
    ''' </summary>
    Private Sub ActualizarSimpleCommerce(lstLineasBaja As List(Of promocion_linea), Optional lstPLActualizar As List(Of promocion_linea) = Nothing)
        Cls.ActualizarSimpleCommerce(lstLineasBaja, False, False, False, lstPLActualizar)
    End Sub

    ''' <summary>
    ''' The date is read only while the box is checked, so the picker is enabled only then.
    ''' </summary>
    Private Sub chkVigentes_CheckedChanged(sender As Object, e As EventArgs) Handles chkVigentes.CheckedChanged
        dtpVigente.Enabled = chkVigentes.Checked
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        ' With the box unchecked, Nothing gives DateTime.MinValue for the date argument.
        Dim dtDesde As DateTime = Nothing
        If chkVigentes.Checked Then
            dtDesde = dtpVigente.Value
        End If
        ' The filter value converts to Nothing, True or False, according to the option chosen in
        ' CargarControles.
        Dim blnDadaDeBaja As Nullable(Of Boolean) = cbxBusBaja.SelectedValue

        lstPromocion = Cls.FindPromocionesActuales("", dtDesde, blnDadaDeBaja, True, False, 0, soloProdSelecc, "PRONTO CONSUMO")

        ' Rebinding fires the promotions grid's SelectionChanged event, which loads the lines of
        ' the new current promotion.
        dgvPromociones.DataSource = lstPromocion

    End Sub

    Private Sub btnBuscarEnStock_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' When a line row is current, shows a read-only projection of lstPromocinLineaTodas in a grid
    ''' dialog. The dialog's result is not used.
    ''' </summary>
    Private Sub lklInfo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            Dim lstDetalleAutomatica As List(Of promocion_linea) = lstPromocinLineaTodas
            Dim lstAMostrar = (From l As promocion_linea In lstDetalleAutomatica
                               Select New With {l.vDescripcionLarga, l.inicioPromo, l.v_finPromo, l.tipo, l.descuento, l.vPara, l.aplicable, l.vDetalleAutomatica, l.vNombreSucursal, l.vStrFechaBaja}).ToList

            Dim frm As New FrmGrillaConBuscador(lstAMostrar, "Detalle de la Promoción", False, False)
            AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            End If
        End If
    End Sub

    Private Sub dgvPromociones_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromociones.SelectionChanged

        If dgvPromociones.CurrentRow IsNot Nothing Then
            ' The row is converted implicitly to promocion. Setting the line grid's DataSource
            ' below fires its own SelectionChanged event, which refreshes Cls.Promocion_linea.
            Cls.Promocion = dgvPromociones.CurrentRow.DataBoundItem
        Else
            Cls.Promocion = Nothing
        End If

        If Cls.Promocion Is Nothing Then
            dgvPromocionLinea.DataSource = Nothing
            Return
        End If

        ' Lines marked "D" or already given a low are hidden. Lines that match on every grouped
        ' field (description, discount, cap, product, category, entity, brand, type,
        ' applicability, order, automatic detail) become one grid row. For example, two lines that
        ' differ only by price list show as one row whose listaAplica is "A | B". Each row exposes
        ' the group's first line as promoLinea, which the selection handler reads, and all its
        ' lines as lst_prom_linea, which the edit and delete handlers read.
        dgvPromocionLinea.DataSource = (From linea As promocion_linea In Cls.Promocion.lstPromocionLinea
                                        Where linea.EstadoFila <> "D" AndAlso Not linea.vDadaDeBaja
                                        Group linea By linea.descripcion,
                                                       descuento = linea.descuento,
                                                       tope = linea.tope,
                                                       producto_id = linea.producto_id,
                                                       rubro_id = linea.rubro_id,
                                                       entidad_id = linea.entidad_id,
                                                       promocion_id = linea.promocion_id,
                                                       marca_id = linea.marca_id,
                                                       tipo = linea.tipo,
                                                       aplicable = linea.aplicable,
                                                       orden = linea.orden,
                                                       vDetalleAutomatica = linea.vDetalleAutomatica
                                                       Into Group
                                        Order By Group.First.orden
                                        Select orden = Group.First.orden,
                                               descripcion = Group.First.descripcion,
                                               vDescripcionLarga = Group.First.vDescripcionLarga,
                                               inicioPromo = Group.First.inicioPromo,
                                               finPromo = Group.First.finPromo,
                                               aplicable = Group.First.aplicable,
                                               listaAplica = String.Join(" | ", (From x In Group.ToList Select x.v_ListaPrecioNombre)),
                                               tipo = Group.First.tipo,
                                               descuento = Group.First.descuento,
                                               vTope = Group.First.vTope,
                                               vTopeAut = Group.First.vTopeAut,
                                               vPara = Group.First.vPara,
                                               aplicaSeniaNCAdic = Group.First.vQuitaSeniaNCAdic,
                                               vDetalleAutomatica = Group.First.vDetalleAutomatica,
                                               vNombreSucursal = Group.First.vNombreSucursal,
                                               vStrFechaBaja = Group.First.vStrFechaBaja,
                                               combinaciones = Group.First.vEditarCombinacionesStr,
                                               combinaciones_str = Group.First.vCombinaciones,
                                               promoLinea = Group.First,
                                               lst_prom_linea = (From pl In Group.ToList Select pl).ToList,
                                               lst_listas = (From pl In Group.ToList Select pl.ListaPrecio).ToList).ToList

    End Sub

    ''' <summary>
    ''' Modifying a promotion needs Cls.Promocion, so the menu item is enabled only while a
    ''' promotion row is current.
    ''' </summary>
    Private Sub cmsPromocion_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPromocion.Opening

        If dgvPromociones.CurrentRow IsNot Nothing Then
            btnModificarPromo.Enabled = True
        Else
            btnModificarPromo.Enabled = False
        End If

    End Sub

    Private Sub dgvPromocionLinea_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPromocionLinea.SelectionChanged

        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            ' Reads promoLinea late-bound from the anonymous grouped row; it is the first line of
            ' the group. SolicitarTipoYDescuento uses it to prefill the dialog.
            Cls.Promocion_linea = CType(DirectCast(dgvPromocionLinea.CurrentRow, DataGridViewRow).DataBoundItem, Object).promoLinea
        Else
            Cls.Promocion_linea = Nothing
        End If

    End Sub

    Friend Sub FrmPromocionProntoConsumo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F4 reveals the finder that Load bound to the lines grid.
        If e.KeyCode = Keys.F4 Then
            GridFinder1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The discount change needs a line group, so its menu item is enabled only while a line row is
    ''' current.
    ''' </summary>
    Private Sub cmsLineas_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLineas.Opening

        If dgvPromocionLinea.CurrentRow IsNot Nothing Then
            btnModificarLinea.Enabled = True
        Else
            btnModificarLinea.Enabled = False
        End If

    End Sub
End Class
