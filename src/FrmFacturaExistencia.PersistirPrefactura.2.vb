' Saves the current sale as a prefactura. After validation and confirmation, header data from the
' form and from Cls.Factura is copied into Cls.Prefactura. Payments are then checked, and
' credit-note lines are linked. Card lots, the prefactura and, when it applies, the budget update
' are written in one transaction held by Cls, then committed or rolled back. On success the form
' reports the result, may print, and then either resets for a new sale or closes with OK.
Option Compare Text

Imports modComunicacion
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modVentas.My.Resources
Imports modStock

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

#Region "Atributos"

#End Region

#Region "Controles"

#End Region

#Region "Persistir"

    Private Sub persistirPrefactura(sender As Object, e As EventArgs)
        ' And binds tighter than AndAlso, so the dialog appears only when validation passes and
        ' the grid has rows. Its default button is No.
        If ValidateChildren() And dgvLineas.RowCount > 0 AndAlso MessageBox.Show(Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            If Not (ControlarDatosObligatorios()) Then Exit Sub

            With Cls.Prefactura
                .fecha = ClsMain.FechaHora
                ' Built as point of sale, a hyphen, then the invoice number passed through
                ' CerosAIzq with length 8 and fill "0".
                .nro_prefactura = cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0", True)

                .usuario_id = CInt(cbxVendedor.SelectedValue)
                .entidad_id = Cls.Factura.entidad_id
                ' Kept if already set, so only a prefactura without a registering user gets the
                ' session user.
                If .usuario_registra_id = 0 Then
                    .usuario_registra_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                End If

                .observaciones = txtObservacion.Text
                .adicionales = Cls.Factura.adicionales
                .sucursal_id = Cls.Factura.sucursal_id
                .tipo_factura = Cls.Factura.tipo_factura
                ' Row state comes from Cls.Factura, so the prefactura follows the invoice's state.
                .EstadoFila = Cls.Factura.EstadoFila
                'Para que se pueda en prefactura guardar el cliente sucursal
                If cbxSucursalCliente.Visible = True Then
                    ' When the combo is hidden, 0 is stored instead.
                    .vIdClienteSucAdic = CInt(cbxSucursalCliente.SelectedValue)
                Else
                    .vIdClienteSucAdic = 0
                End If


                'Para que se pueda en prefactura guardar la condición de venta
                If cbxCondicionVenta.Visible = True Then
                    .vCondicionVentaAdic = cbxCondicionVenta.Text
                Else
                    .vCondicionVentaAdic = ""
                End If


                'Para que se pueda en prefactura guardar el cliente sucursal
                Dim id As Integer = Cls.Prefactura.vIdClienteSucAdic


                ' Runs after Cls.Prefactura is already filled. Exiting here leaves those values
                ' set but opens no transaction.
                If Not (ControlarPagos(sender, e)) Then Exit Sub
                If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    'Si es Nota de crédito, antes de persistir se vinculan las líneas con las líneas de la factura original.
                    Cls.VincularLineasFacturaNC()
                End If


                ' The form stays disabled until the failure path or the keep-open path re-enables
                ' it.
                Dim BarraProgreso As Form = FuncUtiles.CargarBarraDeProgreso("Guardando datos. Espere por favor...")
                Me.Enabled = False
                Dim errores As String = ""
                ' Every path from here ends in Commit or Rollback on Cls.gettrn.
                Cls.IniciarTrn()
                Dim estaOk = False
                Try
                    ' Lots are written before the prefactura, inside the same transaction.
                    Cls.PersistirLotesTarjetas()
                    ' errores collects messages about the web-sale stock upload. They do not abort
                    ' the commit and are shown afterwards.
                    Cls.PersistirPrefactura(errores, esPreNC)

                    ' The budget is marked only when one is loaded and it belongs to the same
                    ' entity as the prefactura.
                    If Cls.Presupuesto.id > 0 AndAlso
                    Cls.Presupuesto.entidad_id = Cls.Prefactura.entidad_id Then
                        Cls.UpdatePresupuestoPrefacturado()
                    End If

                    Cls.gettrn.Commit()
                    estaOk = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    ' After rollback, each payment's lot is re-read by id. If it no longer exists
                    ' (id 0), both lot ids are cleared so that a later save does not point to a
                    ' lot row that was undone.
                    For Each cp As modEntities.pago In Cls.Factura.lst_Pago
                        If cp.PagoTarjeta.lote_id > 0 Then
                            Dim l As New lote
                            l.FillBylote(cp.PagoTarjeta.lote_id, Cls.getConn)
                            If l.id = 0 Then
                                cp.PagoTarjeta.lote_id = 0
                                cp.PagoTarjeta.Lote_.id = 0
                            End If
                        End If
                    Next
                    Me.Enabled = True
                    FuncUtiles.CerrarBarraDeProgreso(BarraProgreso)
                    MessageBox.Show(Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try

                ' The failure path closes the bar itself before exiting, so this line runs only
                ' after a commit.
                FuncUtiles.CerrarBarraDeProgreso(BarraProgreso)
                If estaOk Then

                    If Not String.IsNullOrWhiteSpace(errores) Then
                        MessageBox.Show("El stock se actualizó en el sistema, pero no se pudo subir al sistema de Venta Web." & vbNewLine & errores)
                    End If

                    'Mensaje exitoso
                    frmMje = New FrmConfirmar(Resources.EXITO_GUARDAR, Cls.Factura.nro_factura,
                                                   MessageBoxButtons.OK,
                                                   MessageBoxDefaultButton.Button1, False, False)

                    frmMje.TopMost = True
                    ClsEstilo.AplicarEstilo(frmMje, ClsVariablesSesion.Instancia)

                    If cfg_Configuracion.Param_IMPRIME_COMPROBANTE_PREFACTURA Then
                        Cls.ImprimirComprobantePrefactura()
                    End If

                    ' If true, the message shows modelessly with tmrMje started, and the
                    ' controller is rebuilt for a new sale. Otherwise the message is modal and the
                    ' form closes with OK.
                    If dejarPantallaAbierta Then

                        tmrMje.Start()
                        frmMje.Show()
                        'Volver a crear el objeto controlador para una nueva operación de venta
                        ReiniciarOperacionVenta()
                        Me.Enabled = True
                    Else
                        frmMje.ShowDialog()
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
            End With
        End If
    End Sub

#End Region

End Class
