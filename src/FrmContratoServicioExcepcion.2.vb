' Records a one-off exception to a client's service contract for a chosen date: adding, changing
' or cancelling a quantity of one service, with delivery branch, time and payment type. The
' constructor loads the contract into the shared ClsContrato instance, and Load fills the combos
' and presets the controls from the contract's first delivery entry. The combo handlers keep the
' selected service and branch in Cls in step with the screen and show their prices. Saving copies
' the controls into ContratoExcepcion, asks ControlarExcepcion for confirmation, persists inside a
' transaction and updates the order only after a successful commit.
Option Compare Text
Imports modEntities
Imports modEntidad
Imports modEstilos
Public Class FrmContratoServicioExcepcion

    ''' <summary>
    ''' Shared state for every handler: the contract, its client, the selected service and branch,
    ''' and the exception being built.
    ''' </summary>
    Dim Cls As New ClsContrato

    Public Sub New(ByVal clsVarSes As ClsVariablesSesion, _
                   ByVal contrato As contrato)

        InitializeComponent()
        ' Replaces the application-wide session instance, which AplicarEstilo reads later in Load.
        ClsVariablesSesion.Instancia = clsVarSes

        Cls.Contrato = contrato
        ' The client is taken from the contract so branch lookups and new branches use that
        ' client's entidad_id.
        Cls.Cliente = Cls.Contrato.Cliente

    End Sub

    Private Sub FrmContratoExcepcion_Load(sender As Object, _
                                          e As EventArgs) Handles MyBase.Load

        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' This label is shown only when the chosen date is today, so it is highlighted.
        ClsEstilo.AplicarPropiedad(lblLimite, "ForeColor", "colorResaltado")

        With cbxServicio
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            .DataSource = ClsEnumerados.Instancia.lstServicio
        End With

        cbxTipoPago.DataSource = ClsEnumerados.Instancia.lst_tipo_pago

        ' The service combo must already be bound before the saved payment type and branch are
        ' applied.
        CargarContrato()
        ' Called by hand so the delivery panel's enabled state matches the initial quantity
        ' without waiting for a change.
        nudCantidad_ValueChanged(Nothing, Nothing)

    End Sub

    Private Sub CargarContrato()
        With Cls.Contrato
            lblCliente.Text = .Cliente.AyN

            dtpFecha.Value = ClsMain.FechaHoy
            ' Setting MinDate to today stops exceptions from being entered for past dates.
            dtpFecha.MinDate = ClsMain.FechaHoy
            ' Called explicitly because assigning a Value that does not change raises no event,
            ' which would leave the day label and limit label unset.
            dtpFecha_ValueChanged(dtpFecha, Nothing)

            ' The branch combo must be filled before SelectedValue is set below, or the saved
            ' branch could not be matched.
            refrescarCombo()
            ' First throws if the contract has no delivery entries, so at least one is required.
            ' Its branch, time and payment type become the defaults.
            With .lstContratoEntrega.First

                cbxClienteSuc.SelectedValue = .cliente_sucursal_id
                dtpHorario.Value = .horario

                cbxTipoPago.Text = .tipo_pago
            End With

            lblContrato.Text = .vServicios & vbCrLf & .vEntrega

        End With

        lblLimite.Text = "Horario límite para hacer modificaciones: " & _
            Cls.HoraLimiteModificacion.ToString("hh\:mm") & " y cancelaciones: " & Cls.HoraLimiteCancelacion.ToString("hh\:mm") & "."
    End Sub


    Private Sub nudCantidad_ValueChanged(sender As Object, _
                                         e As EventArgs) Handles nudCantidad.ValueChanged

        ' With a quantity of zero the exception is a cancellation, so delivery details are
        ' disabled.
        pnlEntrega.Enabled = nudCantidad.Value > 0
    End Sub

    Private Sub dtpFecha_ValueChanged(sender As Object, _
                                      e As EventArgs) Handles dtpFecha.ValueChanged

        lblDia.Text = dtpFecha.Value.ToString("dddd", New System.Globalization.CultureInfo("es-ES")).ToUpper
        ' Modification and cancellation limits apply only to same-day exceptions.
        lblLimite.Visible = dtpFecha.Value.Date = ClsMain.FechaHoy
    End Sub

    Private Sub cbxServicio_SelectedIndexChanged(sender As Object, _
                                                 e As EventArgs) Handles cbxServicio.SelectedIndexChanged

        If cbxServicio.SelectedItem IsNot Nothing Then
            Cls.Servicio = CType(cbxServicio.SelectedItem, modEntities.servicio)
            ' Keeps the exception's service in step with the selection. The price field falls back
            ' to 0 when nothing is selected.
            Cls.ContratoExcepcion.Servicio = Cls.Servicio
            txtImporteServ.Text = Cls.Servicio.importe
        Else
            Cls.Servicio = Nothing
            Cls.ContratoExcepcion.Servicio = Nothing
            txtImporteServ.Text = 0
        End If

    End Sub

    Private Sub nudCantidad_Validating(sender As Object, _
                                       e As System.ComponentModel.CancelEventArgs) Handles nudCantidad.Validating

    End Sub

    Private Sub FrmContratoExcepcion_KeyPress(sender As Object, _
                                              e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter saves and Escape closes, going through the same handlers as the buttons.
        If e.KeyChar = ChrW(Keys.Enter) Then
            btnGuardar_Click(Nothing, Nothing)
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            btnCancelar_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Crea un nuevo clienteSucursal con domicilio estándar, la asigna a contrato y refresca el combo
    ''' </summary>
    Private Sub btnAgregarClienteSuc_Click(sender As Object, _
                                           e As EventArgs) Handles btnAgregarClienteSuc.Click

        Dim LocalidadSuc As New localidad
        LocalidadSuc = ClsVariablesSesion.Instancia.Sucursal.Localidad
        Dim Domicilio As String = Cls.Cliente.domicilio
        'primero domicilio
        If Domicilio = "" Then Domicilio = "Calle Falsa 123"

        Dim ClSuc As New FrmClienteSucursal(ClsVariablesSesion.Instancia, LocalidadSuc, Domicilio, "")
        With ClSuc
            If .ShowDialog = DialogResult.OK Then
                Dim ClienteSuc As cliente_sucursal = .Tag
                ' The dialog returns the new branch in Tag. It is linked to the client and
                ' persisted before being added to the in-memory list.
                Cls.ClienteSucursal = ClSuc.Tag
                Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id
                Cls.PersistirClienteSucursal()

                Cls.Cliente.lst_Cliente_sucursal.Add(Cls.ClienteSucursal)
                ' After the refresh the combo selects the last branch, which is the one just
                ' added.
                refrescarCombo()

            End If
        End With
    End Sub

    Private Sub btnModificarClienteSuc_Click(sender As Object, _
                                             e As EventArgs) Handles btnModificarClienteSuc.Click
        If cbxClienteSuc.SelectedItem IsNot Nothing Then

            Dim ClSEdit As New FrmClienteSucursal(ClsVariablesSesion.Instancia, Cls.ClienteSucursal)
            With ClSEdit
                If .ShowDialog = DialogResult.OK Then
                    Dim ClienteSuc As cliente_sucursal = .Tag
                    Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id

                    Cls.PersistirClienteSucursal()
                    ' The client's branch list is cleared so that refrescarCombo builds the combo
                    ' from it again after the edit.
                    Cls.Cliente.lst_Cliente_sucursal = Nothing
                    refrescarCombo()

                End If
            End With
        End If
    End Sub


    Public Sub refrescarCombo()
        cbxClienteSuc.DataSource = Nothing

        Cls.Cliente.lst_Cliente_sucursal = Nothing
        Cls.ClienteSucursal = Nothing
        Cls.lstClienteSucursal = Nothing

        ' A "pick up at the shop" entry is placed first, ahead of the client's own branches.
        Cls.ClienteSucursal.direccion = "Retira en el local"
        Cls.lstClienteSucursal.Add(Cls.ClienteSucursal.Clone)
        Cls.lstClienteSucursal.AddRange(Cls.Cliente.lst_Cliente_sucursal)

        With cbxClienteSuc
            .ValueMember = "id"
            .DisplayMember = "v_NombreDireccion"
            .DataSource = Cls.lstClienteSucursal
        End With

        If Cls.Cliente.lst_Cliente_sucursal.Count > 0 Then
            ' Index 0 is the pickup entry, so Count points to the last client branch. For example,
            ' with 2 branches the list holds 3 items and index 2 selects the second branch.
            cbxClienteSuc.SelectedIndex = Cls.Cliente.lst_Cliente_sucursal.Count

        End If
    End Sub

    Private Sub cbxClienteSuc_SelectedIndexChanged(sender As Object, _
                                                   e As EventArgs) Handles cbxClienteSuc.SelectedIndexChanged

        If cbxClienteSuc.SelectedItem IsNot Nothing Then
            Cls.ClienteSucursal = CType(cbxClienteSuc.SelectedItem, modEntities.cliente_sucursal)
            ' The delivery price comes from the branch's zone. When nothing is selected the price
            ' shows 0.
            txtImporteEntr.Text = Cls.ClienteSucursal.Zona.importe
        Else
            Cls.ClienteSucursal = Nothing
            txtImporteEntr.Text = 0
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, _
                                 e As EventArgs) Handles btnGuardar.Click

        ' Nothing happens unless every child control passes validation.
        If Me.ValidateChildren Then

            With Cls.ContratoExcepcion
                .contrato_id = Cls.Contrato.id
                .fecha = dtpFecha.Value
                .servicio_id = cbxServicio.SelectedValue
                .importe_servicio = txtImporteServ.Text
                .cantidad = nudCantidad.Value

                ' Uses the branch stored by cbxClienteSuc_SelectedIndexChanged, not a value read
                ' straight from the combo.
                .cliente_sucursal_id = Cls.ClienteSucursal.id
                .horario = dtpHorario.Value
                .importe_entrega = txtImporteEntr.Text
                .tipo_pago = cbxTipoPago.Text

            End With

            ' Exits before any transaction is started if the exception is invalid or the user
            ' declines.
            If Not ControlarExcepcion() Then Exit Sub

            Dim Res As Boolean = False
            Cls.IniciarTrn()

            Try
                Cls.PersistirContratoServicioExcepcion()
                Cls.gettrn.Commit()
                Res = True
            Catch ex As Exception
                ' On any persistence error the transaction is rolled back and the form stays open
                ' so the user can retry.
                Cls.gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbCrLf & ex.Message)

            End Try

            If Res Then
                MessageBox.Show("Los datos se han guardado con éxito.", "Éxito")
                DialogResult = DialogResult.OK

                ' The order is adjusted only after a successful commit, outside the try block, so
                ' a failure here does not roll back the saved exception.
                Cls.AgregarQuitarExcepcionAOrden()

                Me.Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Controla que la excepcion sea válida y devuelve mensaje si no lo es.
    ''' </summary>
    Private Function ControlarExcepcion() As Boolean
        ' Builds a single message from the cases below. Cantidad stays 0 unless the selected
        ' service is contracted for a delivery day.
        Dim Msg As String = ""
        Dim Cantidad As Integer = 0

        With Cls.Contrato
            ' The date counts as contracted when any delivery entry's weekdays include its
            ' weekday.
            If .lstContratoEntrega.Exists(Function(x) x.vModalidadDays.Contains(dtpFecha.Value.DayOfWeek)) Then
                Msg = "Para este día tiene contratado: " & Cls.Contrato.vServicios & ". "
                If nudCantidad.Value > 0 Then
                    Dim ContratoServicio = .lstContratoServicio.Find(Function(x) x.servicio_id = cbxServicio.SelectedValue)
                    If ContratoServicio IsNot Nothing Then
                        Cantidad = ContratoServicio.cantidad
                    End If
                Else
                    Dim ContratoServicio = .lstContratoServicio.Find(Function(x) x.servicio_id = cbxServicio.SelectedValue)
                    If ContratoServicio IsNot Nothing Then
                        Cantidad = ContratoServicio.cantidad
                    Else
                        ' A zero quantity on a contracted day can only cancel a service that is
                        ' actually contracted, so anything else is rejected here.
                        Msg += "No existen cantidades contratadas a anular para: " & cbxServicio.Text & ". "
                        MessageBox.Show(Msg, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                End If
            Else
                Msg = "No tiene contratos para este día. "

            End If

            ' Example: 3 units are contracted on Mondays and the user enters 5 for a Monday, so
            ' the user is asked to change the quantity to 5. If the user enters 0 instead, the
            ' user is asked to cancel.
            If nudCantidad.Value > 0 Then
                If Cantidad > 0 Then
                    Msg += "¿Desea cambiar la cantidad contratada a " & nudCantidad.Value & "? "
                Else
                    Msg += "¿Desea agregar " & nudCantidad.Value & " " & cbxServicio.Text & "? "
                End If
            Else
                If Cantidad > 0 Then
                    Msg += "¿Desea cancelar el contrato de: " & cbxServicio.Text & "? "
                Else
                    ' A zero quantity with nothing contracted, including days with no contract at
                    ' all, leaves nothing to cancel, so it is reported and rejected.
                    MessageBox.Show(Msg, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If
        End With

        ' Checks the time limit before asking for confirmation. A late exception is rejected
        ' without the question being shown.
        If Not Cls.ExcepcionATiempo Then Return False

        ' The default button is No, so pressing Enter by accident does not confirm the change.
        If MessageBox.Show(Msg, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub btnCancelar_Click(sender As Object, _
                                  e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
End Class
