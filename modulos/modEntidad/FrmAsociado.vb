Imports modEntities

''' <summary>Modifica (o da de alta, si no tiene id) un cliente: sus datos y sus relaciones (garantes...). Al aceptar lo guarda y queda en Tag.</summary>
Public Class FrmAsociado
    Inherits Form

    ''' <summary>
    ''' Edited in place. Validar writes the fields into it, Guardar persists it, and on OK it is
    ''' also placed in Tag.
    ''' </summary>
    Protected ReadOnly Cliente As cliente
    Protected txtApellido As New TextBox With {.Width = 220}
    Protected txtNombre As New TextBox With {.Width = 220}
    Protected txtDocumento As New TextBox With {.Width = 120}
    Protected txtCuil As New TextBox With {.Width = 120}
    Protected txtDomicilio As New TextBox With {.Width = 260}
    Protected cbxIva As New ComboBox With {.Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList}
    Protected chkBaja As New CheckBox With {.Text = "Dado de baja", .AutoSize = True}
    ''' <summary>
    ''' Protected so a subclass can hide the relations block; FrmCliente does.
    ''' </summary>
    Protected pnlRelaciones As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown}
    Protected lblMensaje As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
    Private dgvRelaciones As DataGridView = Grilla(420, 110, "relacion", "Relación", "vNombreDestino", "Entidad")
    ''' <summary>
    ''' DropDown style lets the user type a relation type that is not in the list. Agregar trims and
    ''' uppercases it.
    ''' </summary>
    Private cbxRelacion As New ComboBox With {.Width = 140, .DropDownStyle = ComboBoxStyle.DropDown}
    Private WithEvents btnAgregarRelacion As New Button With {.Text = "Agregar"}
    Private WithEvents btnQuitarRelacion As New Button With {.Text = "Quitar"}
    Protected WithEvents btnAceptar As New Button
    Protected WithEvents btnCancelar As New Button
    ''' <summary>
    ''' Working copy shown in the grid. Guardar hands it to the client only at save time.
    ''' </summary>
    Private ReadOnly lstRelaciones As New List(Of relacion)
    ''' <summary>
    ''' Removed relations that already have an id. Guardar deletes them inside the same transaction.
    ''' </summary>
    Private ReadOnly lstQuitadas As New List(Of relacion)

    Public Sub New(cli As cliente, Optional ses As ClsVariablesSesion = Nothing)
        Cliente = cli
        cbxIva.Items.AddRange({"CONSUMIDOR FINAL", "RESPONSABLE INSCRIPTO", "MONOTRIBUTO", "EXENTO"})
        cbxRelacion.Items.AddRange({"GARANTE", "FAMILIAR", "TITULAR", "ADHERENTE"})
        cbxRelacion.Text = "GARANTE"
        Dim botonesRel As New FlowLayoutPanel With {.AutoSize = True}
        botonesRel.Controls.AddRange({cbxRelacion, btnAgregarRelacion, btnQuitarRelacion})
        pnlRelaciones.Controls.AddRange({New Label With {.Text = "Relaciones", .AutoSize = True}, dgvRelaciones, botonesRel})
        ArmarDialogo(Me, If(cli.id = 0, "Nuevo cliente", "Cliente " & cli.ApeyNom), btnAceptar, btnCancelar,
                     Campo("Apellido / Razón social", txtApellido), Campo("Nombre", txtNombre), Campo("Documento", txtDocumento),
                     Campo("CUIT / CUIL", txtCuil), Campo("Domicilio", txtDomicilio), Campo("Condición de IVA", cbxIva), chkBaja,
                     pnlRelaciones, lblMensaje)
        With cli
            txtApellido.Text = .apellido
            txtNombre.Text = .nombre
            ' A document number of 0 shows as blank. Validar turns blank back into 0.
            txtDocumento.Text = If(.nro_documento = 0, "", .nro_documento.ToString)
            txtCuil.Text = .cuil
            txtDomicilio.Text = .domicilio
            cbxIva.SelectedItem = If(.iva = "", "CONSUMIDOR FINAL", .iva)
            chkBaja.Checked = .baja
            ' A new client (id 0) starts with no relations.
            If .id <> 0 Then lstRelaciones.AddRange(.lst_Relacion)
        End With
        ' Wrapped in a BindingSource because a plain List does not notify the grid. ResetBindings
        ' after each Add or Remove redraws it.
        dgvRelaciones.DataSource = New BindingSource With {.DataSource = lstRelaciones}
    End Sub

    Private Sub btnAgregarRelacion_Click(sender As Object, e As EventArgs) Handles btnAgregarRelacion.Click
        Dim dlg As New DlgCliente
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        Dim destino As entidad = dlg.Tag
        ' Rejects relating the client to itself, and a second relation to the same entity even
        ' with a different type. Both cases exit without a message.
        If destino.id = Cliente.id OrElse lstRelaciones.Exists(Function(r) r.entidad_id_Destino = destino.id) Then Exit Sub
        lstRelaciones.Add(New relacion With {.relacion = cbxRelacion.Text.Trim.ToUpper, .entidad_id = Cliente.id,
                                             .entidad_id_Destino = destino.id, .Entidad_destino = destino})
        CType(dgvRelaciones.DataSource, BindingSource).ResetBindings(False)
    End Sub

    Private Sub btnQuitarRelacion_Click(sender As Object, e As EventArgs) Handles btnQuitarRelacion.Click
        Dim r = TryCast(CType(dgvRelaciones.DataSource, BindingSource).Current, relacion)
        If r Is Nothing Then Exit Sub
        lstRelaciones.Remove(r)
        ' Unsaved relations (id 0) just disappear. Saved ones must be deleted at save time.
        If r.id <> 0 Then lstQuitadas.Add(r)
        CType(dgvRelaciones.DataSource, BindingSource).ResetBindings(False)
    End Sub

    ''' <summary>Controla los datos y los pasa al cliente. Devuelve el motivo si no se puede guardar, o "".</summary>
    Protected Overridable Function Validar() As String
        ' All checks run before any field is written. Input such as "12a" returns a message and
        ' leaves Cliente unchanged.
        If txtApellido.Text.Trim = "" Then Return "Ingrese el apellido o la razón social."
        Dim doc As Long
        If txtDocumento.Text.Trim <> "" AndAlso Not Long.TryParse(txtDocumento.Text.Trim, doc) Then Return "El documento debe ser numérico."
        With Cliente
            .apellido = txtApellido.Text.Trim.ToUpper
            .nombre = txtNombre.Text.Trim.ToUpper
            .ApeyNom = (.apellido & " " & .nombre).Trim
            .nro_documento = doc
            .cuil = txtCuil.Text.Trim
            ' CUIL wins, then the document if above 0, else "". For example, an empty CUIL with
            ' document 30111222 gives "30111222".
            .cuitOdni = If(.cuil <> "", .cuil, If(doc > 0, CStr(doc), ""))
            .domicilio = txtDomicilio.Text.Trim
            .iva = cbxIva.Text
            .baja = chkBaja.Checked
            ' Set only when missing, so editing an existing client keeps its original alta date.
            If .fecha_alta = Date.MinValue Then .fecha_alta = ClsVariablesSesion.Instancia.FechaHoy
        End With
        Return ""
    End Function

    ''' <summary>Guarda lo que sigue del cliente en la transacción en curso (en el alta, su dirección de entrega).</summary>
    Protected Overridable Sub GuardarDetalle()
    End Sub

    ''' <summary>Guarda el cliente y sus relaciones en una transacción. Devuelve el motivo si falla, o "".</summary>
    Public Function Guardar() As String
        ' Validation runs before the transaction opens, so a rejected form never starts one.
        Dim motivo = Validar()
        If motivo <> "" Then Return motivo
        Dim ses = ClsVariablesSesion.Instancia
        ses.IniciarTrn()
        Try
            ' The client is saved first. GuardarDetalle in FrmCliente reads Cliente.id, so it must
            ' run after this.
            Cliente.InsertUpdate(ses.getConn, ses.getTrn)
            For Each r In lstQuitadas
                r.Delete(ses.getConn, ses.getTrn)
            Next
            Dim cls As New ClsCliente With {.Cliente = Cliente}
            ' Assigned before PersistirRelaciones, which works on cls.Cliente.
            Cliente.lst_Relacion = lstRelaciones
            cls.PersistirRelaciones()
            GuardarDetalle()
            ses.getTrn.Commit()
            Return ""
        Catch ex As Exception
            ' Any failure undoes everything in the transaction, including the relation deletions.
            ' The exception text becomes the returned reason.
            ses.getTrn.Rollback()
            Return "No se pudo guardar el cliente: " & ex.Message
        End Try
    End Function

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' The label doubles as the result: empty means saved, and anything else is shown and keeps
        ' the form open.
        lblMensaje.Text = Guardar()
        If lblMensaje.Text <> "" Then Exit Sub
        Tag = Cliente
        DialogResult = DialogResult.OK
    End Sub
End Class
