' Drives the contract actions of this form: invoicing or pre-invoicing an installment or a
' guarantee through a modal dialog, creating or clearing a Paypertic adhesion stored as client
' additional values, showing the receipts panel, and enabling context-menu items from the selected
' contract's state. Every handler works on the shared Cls.Contrato and Cls.Cliente objects. After
' a dialog returns OK, the client's contract list is cleared and the contract and service grids
' are reloaded. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports modEstilos
Imports modEntities
Imports modPermisos
Imports modFiscal
Imports modEntidad
Imports modWebServices
Imports Newtonsoft.Json

Partial Public Class FrmContrato
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves both buttons, and the sender picks "FACTURA" or "PREFACTURA". It differs
    ''' from the guarantee handler only in the order of the last two boolean flags passed to
    ''' FrmFacturaExistencia.
    ''' </summary>
    Private Sub btnFacturarCuota_Click(sender As Object, e As EventArgs) Handles btnFacturarCuota.Click, btnPreCuota.Click
        Dim letra As String = ""
        If sender Is btnFacturarCuota Then
            letra = "FACTURA"
        Else
            letra = "PREFACTURA"
        End If

        Dim frm As Form = ClsPermisos.loadForm(New FrmFacturaExistencia(Cls.Contrato, Cls.Contrato.conciliado, letra, True, False, True, 0), False)
        ' WinForms refuses to show an MDI child modally, so the parent is removed before
        ' ShowDialog.
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            ' The client's contract list is reset before re-filtering, so the grids are rebuilt
            ' after the new receipt.
            Cls.Cliente.lst_Contrato = Nothing
            FiltrarContratos()
            actualizarGrillaServicios()
        End If
    End Sub
    Private Sub btnFacturarGarantia_Click(sender As Object, e As EventArgs) Handles btnFacturarGarantia.Click, btnPreGarantia.Click
        Dim letra As String = ""
        If sender Is btnFacturarGarantia Then
            letra = "FACTURA"
        Else
            letra = "PREFACTURA"
        End If

        Dim frm As Form = ClsPermisos.loadForm(New FrmFacturaExistencia(Cls.Contrato, Cls.Contrato.conciliado, letra, True, True, False, 0), False)
        frm.MdiParent = Nothing

        If frm.ShowDialog = DialogResult.OK Then
            Cls.Cliente.lst_Contrato = Nothing
            FiltrarContratos()
            actualizarGrillaServicios()
        End If
    End Sub

#Region "Paypertic"
    Private Sub GenerarSuscripcionPayperticToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenerarSuscripcionPayperticToolStripMenuItem.Click
        ' Position is -1 when the binding source has no current contract, and in that case nothing
        ' happens.
        If bgsContratos.Position > -1 Then
            Dim adh As String = Cls.Contrato.Cliente.getAdicional("PAYPERTIC_ADHESION")
            ' A missing or empty stored adhesion means a new one is requested. Otherwise the
            ' stored JSON is reused.
            If adh Is Nothing OrElse adh.Length = 0 Then
                Dim ppc As New paypertic
                Dim r = ppc.AdhesionSuscripcion(Cls.Contrato)
                Dim adJ = JsonConvert.DeserializeObject(Of payperticJson)(r)
                ' A response without form_url counts as a failure. The raw text is shown and
                ' nothing is saved.
                If adJ Is Nothing OrElse String.IsNullOrEmpty(adJ.form_url) Then
                    MessageBox.Show(CStr(r))
                    Exit Sub
                End If
                ' The whole raw response and its id are both set before the single Update call
                ' that persists the client.
                Cls.Contrato.Cliente.setAdicional("PAYPERTIC_ADHESION", r)
                Cls.Contrato.Cliente.setAdicional("PAYPERTIC_ADHESION_ID", adJ.id)
                Cls.Contrato.Cliente.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
                MessageBox.Show(CStr(r))
                My.Computer.Clipboard.SetText(adJ.form_url)
            Else
                ' The stored JSON is parsed again only to copy its form_url link to the clipboard.
                Dim adJ = JsonConvert.DeserializeObject(Of payperticJson)(adh)
                MessageBox.Show(String.Format("Ya se encuentra generada la adhesion. Se copio el link {0} {1}", vbCrLf, adh))
                My.Computer.Clipboard.SetText(adJ.form_url)
            End If
        End If
    End Sub

    Private Sub EliminarSuscripcionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EliminarSuscripcionToolStripMenuItem.Click
        If MessageBox.Show("¿Esta seguro que desea limpiar la adhesion?", "Atención", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            ' Empty values are what the generate handler reads as "no adhesion", so the next
            ' generation creates a new one.
            Cls.Contrato.Cliente.setAdicional("PAYPERTIC_ADHESION", String.Empty)
            Cls.Contrato.Cliente.setAdicional("PAYPERTIC_ADHESION_ID", String.Empty)
            Cls.Contrato.Cliente.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        End If
    End Sub
#End Region

    Private Sub btnVerComprobantes_Click(sender As Object, e As EventArgs) Handles btnVerComprobantes.Click
        Dim btn As Button = sender
        ' pnlFacturaOcultar being True means the panel is currently visible. The invoice grid is
        ' refreshed only when the panel is being shown.
        If pnlFacturaOcultar = True Then
            btn.Text = "Ver Comprobantes"
            spcTodo.Panel2Collapsed = True
            pnlFacturaOcultar = False
        Else
            btn.Text = "Ocultar Comprobantes"
            spcTodo.Panel2Collapsed = False
            pnlFacturaOcultar = True

            actualizarGrillaFacturas()
        End If

        btn = Nothing

    End Sub

    ''' <summary>
    ''' These two fonts are built once, on the first binding, and reused for every row afterward.
    ''' </summary>
    Private fntFacturaAnulada As Font
    Private fntFacturaNormal As Font

    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        If fntFacturaAnulada Is Nothing Then
            ' Both fonts copy the grid's family and size, so only the strikeout differs between
            ' them.
            fntFacturaAnulada = New Font(dgvFacturas.DefaultCellStyle.Font.FontFamily, dgvFacturas.DefaultCellStyle.Font.Size, FontStyle.Strikeout)
            fntFacturaNormal = New Font(dgvFacturas.DefaultCellStyle.Font.FontFamily, dgvFacturas.DefaultCellStyle.Font.Size, FontStyle.Regular)
        End If
        For Each row As DataGridViewRow In dgvFacturas.Rows
            Dim fact As factura = row.DataBoundItem
            ' Any anulado value above zero marks the invoice as voided, and the row is drawn
            ' struck through.
            If fact.anulado > 0 Then
                row.DefaultCellStyle.Font = fntFacturaAnulada
            Else
                row.DefaultCellStyle.Font = fntFacturaNormal
            End If
            fact = Nothing
        Next
    End Sub

    Private Sub cmsContratos_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsContratos.Opening

        ' With no selected row, every item is disabled. Otherwise all items are enabled first, and
        ' the rules below narrow them down.
        If dgvContratos.SelectedRows.Count = 0 Then
            For Each t As ToolStripItem In cmsContratos.Items
                t.Enabled = False
            Next
        Else
            For Each t As ToolStripItem In cmsContratos.Items
                t.Enabled = True
            Next
            PayperticToolStripMenuItem.Visible = parametro.GetValor("USA_PAYPERTIC", "0", "¿Utiliza plataforma PayPertic?") = "1"

            btnModificar.Visible = "1" = parametro.GetValor("USA MODIFICAR CONTRATO", "0", "1= Se puede modifcar un contrato. 0= No se puede modificar contrato.")
            ' A fecha_baja equal to the DateTime default means no end date. For example, an end
            ' date of tomorrow leaves the button enabled, while today disables it.
            btnModificar.Enabled = Cls.Contrato.fecha_baja = dbCOLUMNS.getDefaultValue(GetType(DateTime)) OrElse Cls.Contrato.fecha_baja.Date > ClsVariablesSesion.Instancia.FechaHoy.Date
            btnModificarTitular.Visible = Not ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.INTERNET

            btnFacturar.Visible = ClsVariablesSesion.Instancia.cfg.proyecto <> cfg_Configuracion.cfg_proyecto.INTERNET
            btnFacturar.Enabled = Not Cls.Contrato.vBaja
            ' A guarantee can be invoiced or pre-invoiced only while neither receipt exists yet.
            btnFacturarGarantia.Enabled = Not Cls.Contrato.vTieneGarantiaFacturada AndAlso Not Cls.Contrato.vTieneGarantiaPrefacturada

            btnPrefactura.Visible = ClsVariablesSesion.Instancia.cfg.proyecto <> cfg_Configuracion.cfg_proyecto.INTERNET
            btnPrefactura.Enabled = Not Cls.Contrato.vBaja
            btnPreGarantia.Enabled = Not Cls.Contrato.vTieneGarantiaFacturada AndAlso Not Cls.Contrato.vTieneGarantiaPrefacturada

            ' Reprinting is offered only when the point of sale has a non-empty contract receipt
            ' value.
            btnReimprimirContrato.Visible = Cls.Contrato.Pto_Vta.vComprobanteContratoAdic <> ""
            btnFinalizarContrato.Enabled = Cls.Contrato.fecha_baja = dbCOLUMNS.getDefaultValue(GetType(DateTime)) OrElse Cls.Contrato.fecha_baja.Date > ClsVariablesSesion.Instancia.FechaHoy.Date
            btnRenovar.Visible = ClsVariablesSesion.Instancia.cfg.proyecto <> cfg_Configuracion.cfg_proyecto.INTERNET
            btnRenovar.Enabled = Not Cls.Contrato.vBaja
        End If
    End Sub

    Private Sub ColocarHotKeys()
        clsEst.ManejarKeyDown(tbpContratos.FindForm, True)
        clsEst.HotKeysBasicas(tbpContratos, tbpContratos.FindForm)
        clsEst.AddHotKey(tbpContratos.FindForm, btnNuevoContrato, "NUEVO", "Nuevo Contrato")
    End Sub
    Private Sub QuitarHotKeys()
        ' This only calls ManejarKeyDown with False, the counterpart of the True call in
        ' ColocarHotKeys.
        clsEst.ManejarKeyDown(tbpContratos.FindForm, False)
    End Sub
    Public Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' If the page's parent is not a TabControl, TryCast yields Nothing and hot keys are
        ' removed. Selecting the contracts tab re-runs the search and installs the hot keys.
        If TryCast(tbpContratos.Parent, TabControl)?.SelectedTab Is tbpContratos Then
            btnContrBuscar_Click(Nothing, Nothing)
            ColocarHotKeys()
        Else
            QuitarHotKeys()
        End If

    End Sub
End Class
