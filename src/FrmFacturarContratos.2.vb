' Generates a batch of contract invoices for a period and saves them together. Load fills the
' point-of-sale, invoice-type and seller combos from the session and from the invoice held in cls.
' Changing either combo refreshes the proposed invoice number. Buscar has cls build the invoices
' into cls.lstFactura, which the grid shows and where rows can be removed or exported. Confirmar
' saves the whole list in one transaction. Option Compare Text makes the "=" string tests below
' case-insensitive, such as the check for "NOTA DE CREDITO" or "T".
Option Compare Text

Imports modEntities
Imports modFunciones

Public Class FrmFacturarContratos
    ''' <summary>
    ''' Shared by every handler: it holds the current invoice (Factura), the generated list
    ''' (lstFactura), the transaction and the fiscal interface.
    ''' </summary>
    Private cls As New ClsFacturaVta
    ''' <summary>
    ''' Points of sale are offered only when their "COMPROBANTE" additional contains this text; the
    ''' second constructor can replace the default.
    ''' </summary>
    Private Comprobante As String = "FACTURA"

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Public Sub New(ByVal tipoComprobante As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Set before Load runs, so the point-of-sale filter in Load sees the value passed in.
        Comprobante = tipoComprobante
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub FrmFacturarContratos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim estilo As New modEstilos.ClsEstilo(Nothing)
        estilo.AplicarEstilo(Me, False)
        QuitarToolStripMenuItem.Image = My.Resources.cancel
        ExcelToolStripMenuItem.Image = My.Resources.excel
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            ' If the filter leaves exactly one point of sale, the combo is locked on it.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.getAdicionales("COMPROBANTE").Contains(Comprobante)).ToList.ToList
            If .DataSource.Count = 1 Then .Enabled = False

            ' For a conciliado invoice, preselects the first point of sale in the branch list that
            ' is both conciliado and fiscal.
            If cls.Factura.conciliado AndAlso ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.conciliado And pt.fiscal).Count > 0 Then .SelectedValue = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.conciliado And pt.fiscal).First.id
        End With

        dtpFecha.Value = ClsMain.FechaHoy

        ' The default period is the whole current month, from its first day to its last.
        dtpPeriodoDesde.Value = FuncUtiles.getPrimerDiaDelMes(ClsMain.FechaHoy)

        dtpPeriodoHasta.Value = FuncUtiles.getUltimoDiaDelMes(ClsMain.FechaHoy)

        Dim arrTiposDeFactura As List(Of String) = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, cls.Factura.Entidad.iva, False, False, True, True)

        ' A conciliado invoice gets every allowed type and prefers "A", then "T", unless it is a
        ' note. Otherwise only one type is offered: "B" if allowed, else "C".
        If cls.Factura.conciliado Then
            cbxTipo.DataSource = arrTiposDeFactura
            If Not cls.Factura.tipo_factura.Contains("NOTA") Then
                If cbxTipo.Items.Contains("A") Then
                    cbxTipo.Text = "A"
                Else
                    cbxTipo.Text = "T"
                End If
            End If
        Else
            If arrTiposDeFactura.Contains("B") Then
                cbxTipo.Items.Add("B")
                cbxTipo.Text = "B"
            ElseIf arrTiposDeFactura.Contains("C") Then
                cbxTipo.Items.Add("C")
                cbxTipo.Text = "C"
            End If
        End If

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            Dim user As usuario = ClsVariablesSesion.Instancia.Usuario
            Dim lstusuarios As List(Of usuario) = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos

            ' The default seller starts as the session user and is replaced by the user of the
            ' first line that has an order.
            If cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then user = cls.Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0).Orden.v_Usuario

            ' A credit note that already has a user keeps it. Otherwise, when the roles parameter
            ' is set, the list narrows to active branch users whose role has the VENDEDOR
            ' permission. The client's seller for this company and branch is then preferred,
            ' falling back to one with sucursal_id 0.
            If cls.Factura.tipo_factura = "NOTA DE CREDITO" And cls.Factura.usuario_id > 0 Then
                user = cls.Factura.Usuario
            Else
                Dim permisoRoles As String = parametro.GetValor("PERMISOS ROLES CON CLIENTES", "", "Conjunto de nombres de PERMISOS que permiten vincular a un usuario con un cliente. Ej: VENDEDOR,COBRADOR, etc.", ClsEnumerados.Acceso.Funcional, "SISTEMA")
                If String.IsNullOrEmpty(permisoRoles) Then
                Else
                    lstusuarios = ClsEnumerados.Instancia.lst_Usuario.Where(Function(u) u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And
                                                                    u.lst_UsuarioRol.Exists(Function(x) x.Rol.hasAdicional("PERMISOS", "VENDEDOR")) And u.activo).ToList
                    Dim ClientesUsuarioSucursal As cliente_usuario_sucursal = cls.Factura.Cliente.lst_ClienteUsuarioSucursal.Find(Function(x) x.Usuario.activo And x.vTienePermisoRol("VENDEDOR") And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
                    If ClientesUsuarioSucursal IsNot Nothing Then
                        user = ClientesUsuarioSucursal.Usuario
                    Else
                        Dim ClientesUsuarioPorEmpresa As cliente_usuario_sucursal = cls.Factura.Cliente.lst_ClienteUsuarioSucursal.Find(Function(x) x.Usuario.activo And x.vTienePermisoRol("VENDEDOR") And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.sucursal_id = 0)
                        If ClientesUsuarioPorEmpresa IsNot Nothing Then user = ClientesUsuarioPorEmpresa.Usuario
                    End If
                End If
            End If

            ' Adds the chosen user when the list lacks it, so the selection below can still find
            ' it.
            If Not lstusuarios.Exists(Function(x) x.id = user.id) Then lstusuarios.Add(user)
            .DataSource = lstusuarios.OrderBy(Function(x) x.ApeyNom).ToList

            If (From i As usuario In .Items Where i.id = user.id).Count > 0 Then .SelectedValue = user.id
        End With

    End Sub

    ''' <summary>
    ''' Copies type and point of sale onto cls.Factura and takes the branch and conciliado flag from
    ''' that point of sale before the number is looked up.
    ''' </summary>
    Private Sub BuscarNumeroFc()
        cls.Factura.tipo = cbxTipo.Text
        cls.Factura.Pto_vta = cbxPtoVta.SelectedItem
        cls.Factura.sucursal_id = cls.Factura.Pto_vta.sucursal_id
        cls.Factura.conciliado = cls.Factura.Pto_vta.conciliado
        With cls.Factura.Pto_vta
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                ' The fiscal device's last number plus one is padded to 8 digits, so a last number
                ' of 41 shows "00000042". The field is read-only because the device sets the
                ' number.
                txtNroFact.Text = FuncUtiles.CerosAIzq(cls.iFiscal.getUltimoNroFactura(cls.Factura) + 1, 8, "0", True)
                txtNroFact.Enabled = False
            Else
                txtNroFact.Enabled = True
                ' On a non-fiscal point of sale the padded number comes from the database and the
                ' user may edit it.
                txtNroFact.Text = FuncUtiles.CerosAIzq(cls.Factura.ReturnLastNro(cls.Factura.sucursal_id, cbxTipo.Text, cls.Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles both combos. Setting SelectedIndex inside this handler raises it again for the new
    ''' selection.
    ''' </summary>
    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged, cbxTipo.SelectedIndexChanged
        If cbxPtoVta.SelectedItem IsNot Nothing Then
            With CType(cbxPtoVta.SelectedItem, pto_vta)
                If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                    If Not cls.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal) Then
                        MessageBox.Show("No se pudo establecer la comunicacion con la impresora Fiscal" & vbCrLf &
                                        cls.iFiscal.oFiscalElectronica.Errmensaje, "Error Comunicacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' When the fiscal device can't be reached, the selection moves to a
                        ' neighbouring point of sale (index 0 moves to 1, any other index to the
                        ' one before) and the number is not refreshed for the failed one.
                        If cbxPtoVta.Items.Count > 1 Then
                            If cbxPtoVta.SelectedIndex = 0 Then
                                cbxPtoVta.SelectedIndex += 1
                            Else
                                cbxPtoVta.SelectedIndex -= 1
                            End If
                        End If

                        Exit Sub
                    Else
                        ' A reachable fiscal point of sale does not keep type "T"; the type moves
                        ' to its neighbour in the list.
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
        End If


    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Drops the previous batch before asking cls to generate a new one from the form's values,
        ' then recomputes the number shown.
        cls.lstFactura = Nothing
        cls.FacturasContratos(dtpFecha.Value, dtpPeriodoDesde.Value, dtpPeriodoHasta.Value, CType(cbxPtoVta.SelectedItem, pto_vta), cbxTipo.Text, txtObservacion.Text, cbxVendedor.SelectedItem, txtNroFact.Text)
        BuscarNumeroFc()
        ActualizarGrilla()

    End Sub

    Private Sub QuitarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitarToolStripMenuItem.Click
        If dgvFacturas.SelectedRows.Count > 0 Then
            For Each row In dgvFacturas.SelectedRows
                Dim f = CType(row.databounditem, factura)
                ' Matches by nro_factura, so with duplicate numbers Find removes the first list
                ' entry that has it.
                Dim fcAux = cls.lstFactura.Find(Function(x) x.nro_factura = f.nro_factura)
                cls.lstFactura.Remove(fcAux)
            Next
            ActualizarGrilla()
        End If
    End Sub
    Private Sub ActualizarGrilla()
        ' Binds a new list so the grid rebinds after items are removed; the label shows the count
        ' and the sum of v_TotalFactura in the current culture's currency format.
        dgvFacturas.DataSource = cls.lstFactura.Select(Function(f) f).ToList
        lblTotalFacturas.Text = String.Format("Son {0} facturas por un total de {1}", cls.lstFactura.Count, cls.lstFactura.Sum(Function(x) x.v_TotalFactura).ToString("c"))
    End Sub
    Private Sub ExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcelToolStripMenuItem.Click
        FuncUtiles.DataGridView2Excel(dgvFacturas)
    End Sub

    ''' <summary>
    ''' All invoices are saved in one transaction. The first repeated number throws, the rollback
    ''' discards every invoice already persisted, and the list stays loaded so the user can fix it
    ''' and retry.
    ''' </summary>
    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        If cls.lstFactura.Any Then
            If MessageBox.Show(String.Format("¿Esta seguro que desea generar las {0} facturas?", cls.lstFactura.Count) & vbCrLf,
           "Confirmar Venta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Dim resultado As Boolean
                cls.IniciarTrn()
                Try
                    For Each FacturaLn As factura In cls.lstFactura
                        ' PersistirFacturaVenta works on cls.Factura, so each list item is made
                        ' current before it is checked and saved.
                        cls.Factura = FacturaLn
                        If Not cls.Factura.nroRepetido(0) Then
                            cls.PersistirFacturaVenta()
                        Else
                            Throw New Exception("El número de factura " & cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número")
                        End If
                    Next
                    cls.gettrn.Commit()
                    resultado = True
                Catch ex As Exception
                    cls.gettrn.Rollback()

                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message)
                End Try
                ' resultado is set only after Commit, so the list is cleared only when every
                ' invoice was saved.
                If resultado Then
                    cls.lstFactura = Nothing
                    MessageBox.Show("¡Alta exitosa!" & vbCrLf & "Los datos fueron dados de alta con exito", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ActualizarGrilla()
                End If
            End If
        End If
    End Sub


End Class
