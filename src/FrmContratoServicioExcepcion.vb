' Dialog that records a one-off exception to an existing contract: for a chosen date it adds,
' changes or cancels a quantity of a service, with optional delivery to a client branch. The
' constructor loads the contract and its client into one ClsContrato instance that every handler
' reads and updates. Load binds the combos and prefills the form from the contract's first
' delivery entry. The combo handlers keep the selected service and branch in that instance in step
' with the screen, and the branch buttons persist new or edited branches and rebuild the list.
' Saving copies the form into the exception, asks for confirmation through ControlarExcepcion, and
' persists it inside a transaction before updating the order.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modEntidad
Imports System.ComponentModel
Imports System.Globalization

Public Class FrmContratoServicioExcepcion
    ''' <summary>
    ''' Holds the contract, client, selected service, selected branch and the exception being built,
    ''' shared by all handlers of this form.
    ''' </summary>
    Private Cls As New ClsContrato
    Public Sub New(ByVal clsVarSes As ClsVariablesSesion,
                   ByVal contrato As contrato)
        InitializeComponent()
        ' The session is stored globally, so later calls to ClsVariablesSesion.Instancia anywhere
        ' see this value.
        ClsVariablesSesion.Instancia = clsVarSes
        Cls.Contrato = contrato
        Cls.Cliente = Cls.Contrato.Cliente
    End Sub

    Private Sub FrmContratoExcepcion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        Call ClsEstilo.AplicarPropiedad(Me.lblLimite, "ForeColor", "colorResaltado")

        With cbxServicio
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            .DataSource = ClsEnumerados.Instancia.lstServicio
        End With
        cbxTipoPago.DataSource = ClsEnumerados.Instancia.lst_tipo_pago
        Call CargarContrato()
        ' Called once by hand so pnlEntrega starts enabled or disabled to match the initial
        ' quantity, without waiting for a change.
        Call nudCantidad_ValueChanged(Nothing, Nothing)
    End Sub

    Private Sub CargarContrato()
        With Cls.Contrato
            Me.lblCliente.Text = .Cliente.AyN

            Me.dtpFecha.Value = ClsMain.FechaHoy
            ' Setting MinDate to today keeps exceptions from being entered for past dates.
            Me.dtpFecha.MinDate = ClsMain.FechaHoy
            ' Called directly so the day label and the limit label match the initial date even if
            ' setting Value raised no change event.
            Call dtpFecha_ValueChanged(Me.dtpFecha, Nothing)

            Call refrescarCombo()

            ' First requires the contract to have at least one delivery entry; it supplies the
            ' default branch, time and payment type.
            With .lstContratoEntrega.First
                cbxClienteSuc.SelectedValue = .cliente_sucursal_id
                dtpHorario.Value = .horario
                cbxTipoPago.Text = .tipo_pago
            End With

            lblContrato.Text = .vServicios & vbNewLine & .vEntrega
        End With

        ' The backslash in "hh\:mm" escapes the colon so it is written literally, giving for
        ' example "18:30".
        lblLimite.Text = "Horario límite para hacer modificaciones: " & Cls.HoraLimiteModificacion.ToString("hh\:mm") & " y cancelaciones: " & Cls.HoraLimiteCancelacion.ToString("hh\:mm") & "."

    End Sub

    Private Sub nudCantidad_ValueChanged(sender As Object, e As EventArgs) Handles nudCantidad.ValueChanged
        'Si hay que retirar uno no hay necesidad de cargar el reparto.
        pnlEntrega.Enabled = nudCantidad.Value > 0
    End Sub

    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        ' Shows the weekday in Spanish, upper-cased, for example "LUNES".
        lblDia.Text = Me.dtpFecha.Value.ToString("dddd", New CultureInfo("es-ES")).ToUpper
        ' The limit times only matter when the exception is for today.
        lblLimite.Visible = Me.dtpFecha.Value.Date = ClsMain.FechaHoy
    End Sub

    Private Sub cbxServicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxServicio.SelectedIndexChanged
        If cbxServicio.SelectedItem IsNot Nothing Then
            Cls.Servicio = cbxServicio.SelectedItem
            Cls.ContratoExcepcion.Servicio = Cls.Servicio

            ' Prefills the service price from the selected service; the text box value is what is
            ' saved.
            txtImporteServ.Text = CStr(Cls.Servicio.importe)
        Else
            Cls.Servicio = Nothing
            Cls.ContratoExcepcion.Servicio = Nothing
            txtImporteServ.Text = CStr(0)
        End If
    End Sub

    Private Sub nudCantidad_Validating(sender As Object, e As CancelEventArgs) Handles nudCantidad.Validating

    End Sub

    Private Sub FrmContratoExcepcion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter runs the same save path as the button, and Escape closes without saving.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Call btnGuardar_Click(Nothing, Nothing)
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            Call btnCancelar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnAgregarClienteSuc_Click(sender As Object, e As EventArgs) Handles btnAgregarClienteSuc.Click
        Dim lo As New localidad
        lo = ClsVariablesSesion.Instancia.Sucursal.Localidad
        Dim dom As String = Cls.Cliente.domicilio
        If dom = "" Then
            ' When the client has no address, the branch dialog gets this fixed default address.
            dom = "Calle Ejemplo 100"
        End If

        Dim g As New FrmClienteSucursal(ClsVariablesSesion.Instancia, lo, dom, "")

        With g
            If .ShowDialog() = DialogResult.OK Then
                'Tag devuelve la sucursal modificada
                Dim sucModificada As cliente_sucursal = .Tag
                Cls.ClienteSucursal = g.Tag
                ' The new branch is tied to the client before persisting, then appended to the
                ' client's list so the rebuilt combo shows it.
                Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id
                Cls.PersistirClienteSucursal()
                Cls.Cliente.lst_Cliente_sucursal.Add(Cls.ClienteSucursal)

                'Recargamos el combo de sucursales
                Call refrescarCombo()
            End If
        End With
        g.Dispose()
    End Sub

    Private Sub btnModificarClienteSuc_Click(sender As Object, e As EventArgs) Handles btnModificarClienteSuc.Click
        If cbxClienteSuc.SelectedItem IsNot Nothing Then
            Dim g As New FrmClienteSucursal(ClsVariablesSesion.Instancia, Cls.ClienteSucursal)
            If g.ShowDialog = DialogResult.OK Then
                'Tag devuelve la sucursal modificada
                Dim sucModificada As cliente_sucursal = g.Tag
                Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id
                Cls.PersistirClienteSucursal()
                ' Clearing the client's list makes refrescarCombo build the combo from freshly
                ' read branches, including the edited one.
                Cls.Cliente.lst_Cliente_sucursal = Nothing 'Para que la reconstruya

                'Recargamos el combo de sucursales
                refrescarCombo()
            End If
            g.Dispose()
            g = Nothing
        End If
    End Sub

    Sub refrescarCombo()
        cbxClienteSuc.DataSource = Nothing

        ' These three are cleared before being read again below, so the combo is built from what
        ' the properties give after clearing and not from the previous lists.
        Cls.Cliente.lst_Cliente_sucursal = Nothing
        Cls.ClienteSucursal = Nothing
        Cls.lstClienteSucursal = Nothing

        Cls.ClienteSucursal.direccion = "Retira en el local"
        ' Index 0 is always a "Retira en el local" entry for pickup at the store, placed before
        ' the client's own branches.
        Cls.lstClienteSucursal.Add(Cls.ClienteSucursal.Clone)
        Cls.lstClienteSucursal.AddRange(Cls.Cliente.lst_Cliente_sucursal)

        With cbxClienteSuc
            .ValueMember = "id"
            .DisplayMember = "v_NombreDireccion"
            .DataSource = Cls.lstClienteSucursal
        End With

        If Cls.Cliente.lst_Cliente_sucursal.Count > 0 Then
            'Y seleccionamos la última ingresada
            cbxClienteSuc.SelectedIndex = Cls.Cliente.lst_Cliente_sucursal.Count 'Sumando la que retira
        End If
    End Sub

    Private Sub cbxClienteSuc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxClienteSuc.SelectedIndexChanged
        If cbxClienteSuc.SelectedItem IsNot Nothing Then
            Cls.ClienteSucursal = cbxClienteSuc.SelectedItem
            ' The delivery price comes from the zone of the selected branch, including the pickup
            ' entry.
            txtImporteEntr.Text = CStr(Cls.ClienteSucursal.Zona.importe)
        Else
            Cls.ClienteSucursal = Nothing
            txtImporteEntr.Text = CStr(0)
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' ValidateChildren runs the validating handlers first; nothing is saved if any of them
        ' cancels.
        If Me.ValidateChildren Then
            With Cls.ContratoExcepcion
                .contrato_id = Cls.Contrato.id
                .fecha = Me.dtpFecha.Value
                .servicio_id = CInt(cbxServicio.SelectedValue)
                .importe_servicio = CDec(txtImporteServ.Text)
                .cantidad = CInt(nudCantidad.Value)
                .cliente_sucursal_id = Cls.ClienteSucursal.id
                .horario = dtpHorario.Value
                .importe_entrega = CDec(txtImporteEntr.Text)
                .tipo_pago = cbxTipoPago.Text

                ' Only after the user confirms is a transaction opened; a failure while persisting
                ' rolls it back and keeps the form open.
                If ControlarExcepcion() Then
                    Dim ok As Boolean = False
                    Cls.IniciarTrn()

                    Try
                        Cls.PersistirContratoServicioExcepcion()
                        Cls.gettrn.Commit()
                        ok = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
                    End Try

                    If ok Then
                        MessageBox.Show("Los datos se han guardado con éxito.", "Éxito")
                        Me.DialogResult = DialogResult.OK
                        ' The order is updated only after a successful commit, and outside the try
                        ' block.
                        Call Cls.AgregarQuitarExcepcionAOrden()
                        Me.Close()
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the confirmation text and returns True only when the change applies and the user
    ''' answers Yes. Example: deliveries on Mondays with 2 of service X, a Monday picked with X and
    ''' quantity 0, gives "cancel X?"; quantity 0 for a service with no contracted amount returns
    ''' False after a notice.
    ''' </summary>
    Private Function ControlarExcepcion() As Boolean
        'Solo querremos que esté en modificación si ya está contratado para ese día la cantidad y el servicio.

        Dim obs As String = ""
        Dim cantidadContratada As Integer = 0
        With Cls.Contrato
            ' A day counts as contracted when the date's weekday is among the modality days of any
            ' delivery entry.
            If Cls.Contrato.lstContratoEntrega.Exists(Function(x) x.vModalidadDays.Contains(Me.dtpFecha.Value.DayOfWeek)) Then
                obs = "Para este día tiene contratado: " & Cls.Contrato.vServicios & ". "

                If nudCantidad.Value > 0 Then
                    Dim contratoServicio = .lstContratoServicio.Find(Function(x) x.servicio_id = Me.cbxServicio.SelectedValue)
                    If contratoServicio IsNot Nothing Then
                        cantidadContratada = contratoServicio.cantidad
                    End If
                Else
                    Dim contratoServicio = .lstContratoServicio.Find(Function(x) x.servicio_id = Me.cbxServicio.SelectedValue)
                    If contratoServicio IsNot Nothing Then
                        cantidadContratada = contratoServicio.cantidad
                    Else
                        obs &= "No existen cantidades contratadas a anular para: " & cbxServicio.Text & ". "
                        MessageBox.Show(obs, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                End If
            Else
                obs = "No tiene contratos para este día. "
            End If

            If nudCantidad.Value > 0 Then
                If cantidadContratada > 0 Then
                    obs &= "¿Desea cambiar la cantidad contratada a " & CStr(nudCantidad.Value) & "? "
                Else
                    obs &= "¿Desea agregar " & CStr(nudCantidad.Value) & " " & cbxServicio.Text & "? "
                End If
            Else
                If cantidadContratada > 0 Then
                    obs &= "¿Desea cancelar el contrato de: " & cbxServicio.Text & "? "
                Else
                    ' Nothing to cancel: neither the day nor the service has a contracted
                    ' quantity.
                    MessageBox.Show(obs, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If
        End With

        ' ExcepcionATiempo is checked before asking, so a change past the time limit never reaches
        ' the confirmation.
        If Not Cls.ExcepcionATiempo() Then
            Return False
        Else
            ' The default button is No, so pressing Enter on the prompt does not confirm by
            ' accident.
            If MessageBox.Show(obs, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
End Class
