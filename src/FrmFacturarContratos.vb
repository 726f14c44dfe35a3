' Builds a batch of contract invoices for a chosen issue date and billing period, lets the user
' review and prune them in a grid, and saves them in one database transaction. Load fills the
' point-of-sale, invoice-type and seller combos. Any change of point of sale or type runs the
' shared selection handler, which checks the fiscal device and then calls BuscarNumeroFc to
' propose the next invoice number. btnBuscar hands the form values to cls to build cls.lstFactura,
' which ActualizarGrilla binds and totals; removal and confirmation both work on that same list,
' so the search has to run before either. Option Compare Text makes the string "=" comparisons
' here ignore case.
Option Compare Text

Imports modEntities
Imports modFunciones.FuncUtiles

Public Class FrmFacturarContratos
#Region "Declaraciones"
    ''' <summary>
    ''' cls holds both the invoice being numbered (cls.Factura) and the generated batch
    ''' (cls.lstFactura); every handler reads or replaces these.
    ''' </summary>
    Private cls As New ClsFacturaVta ' Variable para manejar las operaciones sobre la base de datos
    Private Comprobante As String = "FACTURA"
    ''' <summary>
    ''' Set while the handler moves away from an unreachable fiscal point of sale.
    ''' </summary>
    Private CambiandoPtoVta As Boolean = False
#End Region

#Region "Metodos iniciales"
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The given type replaces the default "FACTURA" and filters the points of sale in Load by
    ''' their COMPROBANTE extra.
    ''' </summary>
    Public Sub New(tipoComprobante As String)
        InitializeComponent()
        Comprobante = tipoComprobante
    End Sub
#End Region

#Region "Metodos generales"
    Private Sub FrmFacturarContratos_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim ClsEstilo1 As New modEstilos.ClsEstilo(Nothing)
        ClsEstilo1.AplicarEstilo(Me, False)

        'Cargar imagenes en botones
        QuitarToolStripMenuItem.Image = My.Resources.Resources.cancel
        ExcelToolStripMenuItem.Image = My.Resources.Resources.excel
        '---------------------------

        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.
                          Where(Function(pt) pt.getAdicionales("COMPROBANTE").Contains(Comprobante)).ToList.ToList
            ' With a single eligible point of sale there is nothing to choose, so the combo is
            ' locked.
            If .DataSource.Count = 1 Then .Enabled = False
        End With

        '//Si la factura es Conciliado se buscan los Pto de Venta Conciliado, si hay mas de uno no se hace la busqueda porque cambia el TIPO Manual.
        If cls.Factura.conciliado Then
            Dim vListaPtVtaConciliado = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(
                Function(pt) pt.conciliado = True And pt.fiscal = True)
            ' For a conciliado invoice, the first point of sale that is both conciliado and fiscal
            ' is preselected.
            If vListaPtVtaConciliado.Count > 0 Then
                cbxPtoVta.SelectedValue = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(
                     Function(pt) pt.conciliado = True And pt.fiscal = True).First.id
            End If
        End If


        ' For example, on the 15th of a month the period runs from the 1st to the last day of that
        ' month.
        dtpFecha.Value = ClsMain.FechaHoy
        dtpPeriodoDesde.Value = getPrimerDiaDelMes(ClsMain.FechaHoy)
        dtpPeriodoHasta.Value = getUltimoDiaDelMes(ClsMain.FechaHoy)

        ' Cargar los tipos de factura permitidos
        Dim ltipoFc = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, cls.Factura.Entidad.iva, False, False, True, True, False)
        ' Conciliado invoices get the whole allowed list. Others receive a single letter, B
        ' preferred over C, so the combo offers no choice.
        If cls.Factura.conciliado Then
            cbxTipo.DataSource = ltipoFc
            ' Types containing NOTA keep whatever binding selected; otherwise A is chosen when
            ' listed, else T.
            If Not cls.Factura.tipo_factura.Contains("NOTA") Then
                If cbxTipo.Items.Contains("A") Then cbxTipo.Text = "A" Else cbxTipo.Text = "T"
            End If
        Else
            If ltipoFc.Contains("B") Then
                cbxTipo.Items.Add("B")
                cbxTipo.Text = "B"
            ElseIf ltipoFc.Contains("C") Then
                cbxTipo.Items.Add("C")
                cbxTipo.Text = "C"

            End If
        End If

        ' Carga el vendedor
        ' El vendedor solo sera editable para el usuario logueado cuando este
        ' tenga el rol VENDEDOR, en este caso no podra cambiar el nombre
        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            ' The seller starts as the logged-in user and is replaced by the user of the first
            ' line linked to an order. For other than a credit note with a user, the client's
            ' seller below may replace it again.
            Dim user As usuario = ClsVariablesSesion.Instancia.Usuario
            Dim lusers = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos

            If cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then
                user = cls.Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0).Orden.v_Usuario
            End If

            If cls.Factura.tipo_factura = "NOTA DE CREDITO" And cls.Factura.usuario_id > 0 Then
                user = cls.Factura.Usuario
            Else

                ' Buscar el vendedor que corresponde al cliente
                If Not String.IsNullOrEmpty(parametro.GetValor("PERMISOS ROLES CON CLIENTES", "", "Conjunto de nombres de PERMISOS que permiten vincular a un usuario con un cliente. Ej: VENDEDOR,COBRADOR, etc.", ClsEnumerados.Acceso.Administrador, "SISTEMA")) Then
                    lusers = ClsEnumerados.Instancia.lst_Usuario.Where(Function(u) u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And u.lst_UsuarioRol.Exists(Function(x) x.Rol.hasAdicional("PERMISOS", "VENDEDOR")) And u.activo).ToList

                    ' A client seller for this company and branch wins. One registered with
                    ' sucursal_id 0 is only a fallback, and inactive users are skipped in both
                    ' searches.
                    Dim usClientEsp = cls.Factura.Cliente.lst_ClienteUsuarioSucursal.Find(Function(x) x.get_vTienePermisoRol("VENDEDOR") And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id And x.Usuario.activo)
                    If usClientEsp IsNot Nothing Then
                        user = usClientEsp.Usuario
                    Else
                        Dim usClientGen = cls.Factura.Cliente.lst_ClienteUsuarioSucursal.Find(Function(x) x.get_vTienePermisoRol("VENDEDOR") And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.sucursal_id = 0 And x.Usuario.activo)
                        If usClientGen IsNot Nothing Then
                            user = usClientGen.Usuario
                        End If
                    End If
                End If

            End If

            ' Agrega el usuario a la lista para que se muestre, no debe ser editable si no tiene el permiso
            If Not lusers.Exists(Function(x) x.id = user.id) Then lusers.Add(user)
            .DataSource = lusers.OrderBy(Function(x) x.ApeyNom).ToList
            ' SelectedValue is set only when the seller is among the bound items.
            If .Items.Cast(Of Object).Select(Function(i) CType(i, usuario)).Where(Function(i) i.id = user.id).Count > 0 Then .SelectedValue = user.id
        End With

    End Sub

    ''' <summary>
    ''' Type and point of sale are copied into cls.Factura first because both numerators read them
    ''' from the invoice. Branch and conciliado come from the point of sale.
    ''' </summary>
    Private Sub BuscarNumeroFc() 'No existe evento change en text
        cls.Factura.tipo = cbxTipo.Text
        cls.Factura.Pto_vta = CType(cbxPtoVta.SelectedItem, pto_vta)
        cls.Factura.sucursal_id = cls.Factura.Pto_vta.sucursal_id
        cls.Factura.conciliado = cls.Factura.Pto_vta.conciliado

        With cls.Factura.Pto_vta
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                'Si tiene pto vta fiscal debo buscar el ultimo numero consultando al numerador fiscal y sumarle 1
                txtNroFact.Text = CerosAIzq(cls.iFiscal.getUltimoNroFactura(cls.Factura) + 1, 8, "0", True)
                txtNroFact.Enabled = False
            Else
                ' Without a fiscal device the number stays editable. ReturnLastNro's result is
                ' shown without adding one.
                txtNroFact.Enabled = True
                txtNroFact.Text = CerosAIzq(cls.Factura.ReturnLastNro(cls.Factura.sucursal_id, cbxTipo.Text, cls.Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)
            End If
        End With
    End Sub

    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged, cbxPtoVta.SelectedIndexChanged
        ' Load picks the point of sale before the invoice types are listed: there is no type to number yet.
        If cbxPtoVta.SelectedItem Is Nothing OrElse cbxTipo.Text = "" Then Exit Sub
        With CType(cbxPtoVta.SelectedItem, pto_vta)
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                ' Controlar si tiene conexion con la controladora
                If Not cls.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal) Then
                    MessageBox.Show("No se pudo establecer la comunicacion con la impresora Fiscal" & _
                                    vbCrLf & cls.iFiscal.oFiscalElectronica.Errmensaje,
                                    "Error Comunicacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    If cbxPtoVta.Items.Count > 1 AndAlso Not CambiandoPtoVta Then
                        ' Changing SelectedIndex raises this handler again. The flag stops that
                        ' nested call from moving a second time if the neighbour also fails, and
                        ' Finally clears it even when the nested call throws.
                        CambiandoPtoVta = True
                        Try
                            If cbxPtoVta.SelectedIndex = 0 Then
                                cbxPtoVta.SelectedIndex += 1
                            Else
                                cbxPtoVta.SelectedIndex -= 1
                            End If
                        Finally
                            CambiandoPtoVta = False
                        End Try
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                Else
                    ' With a reachable fiscal point of sale, T is not kept and the adjacent type
                    ' is selected. That re-enters this handler, and the outer call then numbers
                    ' again with the new text.
                    If cbxTipo.Text = "T" And cbxTipo.Items.Count > 1 Then
                        If cbxTipo.SelectedIndex = 0 Then
                            cbxTipo.SelectedIndex += 1
                        Else
                            cbxTipo.SelectedIndex -= 1
                        End If
                    End If
                End If
            End If
        End With

        BuscarNumeroFc()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' The previous batch is discarded before a new one is generated from the form values; CInt
        ' throws if the number field is not numeric.
        cls.lstFactura = Nothing
        cls.FacturasContratos(dtpFecha.Value, dtpPeriodoDesde.Value, dtpPeriodoHasta.Value, DirectCast(cbxPtoVta.SelectedItem, pto_vta), cbxTipo.Text, txtObservacion.Text, CType(cbxVendedor.SelectedItem, usuario), CInt(txtNroFact.Text))
        BuscarNumeroFc()
        ActualizarGrilla()
    End Sub

    Private Sub QuitarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitarToolStripMenuItem.Click
        If dgvFacturas.SelectedRows.Count > 0 Then
            ' Each selected row is matched back to cls.lstFactura by nro_factura, so with repeated
            ' numbers Find removes the first invoice carrying it.
            For Each x In dgvFacturas.SelectedRows
                Dim fact As factura = x.databounditem
                Dim OBJfact = cls.lstFactura.Find(Function(i) i.nro_factura = fact.nro_factura)
                cls.lstFactura.Remove(OBJfact)
            Next
            ActualizarGrilla()
        End If

    End Sub

    Private Sub ActualizarGrilla()
        ' Select(...).ToList gives the grid a new list instance each time, so reassigning
        ' DataSource rebinds after removals.
        dgvFacturas.DataSource = cls.lstFactura.Select(Function(f) f).ToList

        lblTotalFacturas.Text = String.Format("Son {0} facturas por un total de {1}", cls.lstFactura.Count, cls.lstFactura.Sum(Function(x) x.v_TotalFactura).ToString("c"))

    End Sub

    Private Sub ExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelToolStripMenuItem.Click
        DataGridView2Excel(dgvFacturas)
    End Sub

    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        If cls.lstFactura.Any Then

            If (MessageBox.Show(String.Format("¿Esta seguro que desea generar las {0} facturas?", cls.lstFactura.Count) & vbCrLf,
                           "Confirmar Venta", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes) Then

                Dim resultado As Boolean = False
                ' All invoices share one transaction: each is checked for a repeated number,
                ' persisted, then passed to the fiscal/electronic check. Any exception rolls back
                ' every invoice saved before it.
                cls.IniciarTrn()

                Try
                    For Each f In cls.lstFactura

                        ' The persistence calls work on cls.Factura, so it is pointed at each
                        ' invoice in turn.
                        cls.Factura = f

                        If Not cls.Factura.get_nroRepetido(0) Then

                            cls.PersistirFacturaVenta(False, False, "", False, True)
                            cls.ControlarPtoVentaFiscalFacturaElectronica(cls.Factura)
                        Else

                            ' A repeated number aborts the whole batch through the Catch below
                            ' rather than skipping that invoice.
                            Throw New Exception(String.Format("El número de factura {0} ya se encuentra guardado en la base de datos. Debe seleccionar otro número", cls.Factura.nro_factura))
                        End If
                    Next

                    cls.gettrn.Commit()
                    resultado = True

                Catch ex As Exception
                    cls.gettrn.Rollback()
                    MessageBox.Show(String.Format("Ha ocurrido un error al intentar guardar los datos.{0}{1}", vbCrLf, ex.Message))
                End Try

                ' These steps run only after Commit; on failure lstFactura is kept and the grid
                ' still shows it.
                If (resultado) Then
                    cls.lstFactura = Nothing
                    ' El número propuesto pasa al siguiente de las facturas guardadas.
                    cls.Factura = Nothing
                    BuscarNumeroFc()
                    MessageBox.Show("¡Alta exitosa!" & vbCrLf & "Los datos fueron dados de alta con exito", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ActualizarGrilla()
                End If
            End If
        End If
    End Sub

#End Region

End Class
