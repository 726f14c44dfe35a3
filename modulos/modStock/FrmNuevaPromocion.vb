Imports modEntities

''' <summary>
''' Pide la descripción y la vigencia (desde, hasta o sin fin) de una promoción nueva, o de la dada para modificarla.
''' Al aceptar los datos quedan en TextoIngresado, dtpDesdeValue, dtpHastaValue y SinFechaFin; la promoción no cambia.
''' </summary>
Public Class FrmNuevaPromocion
    Inherits Form

    Private ReadOnly txtDescripcion As New TextBox With {.Left = 100, .Top = 12, .Width = 260}
    Private ReadOnly dtpDesde As New DateTimePicker With {.Left = 100, .Top = 42, .Width = 120, .Format = DateTimePickerFormat.Short}
    Private ReadOnly dtpHasta As New DateTimePicker With {.Left = 100, .Top = 72, .Width = 120, .Format = DateTimePickerFormat.Short}
    Private ReadOnly chkSinFin As New CheckBox With {.Left = 230, .Top = 72, .Text = "Sin fecha fin", .AutoSize = True}
    ''' <summary>
    ''' One ErrorProvider marks both txtDescripcion and dtpHasta; each click on Aceptar sets or
    ''' clears both marks, so an error fixed since the last click disappears.
    ''' </summary>
    Private ReadOnly ep As New ErrorProvider
    Private WithEvents btnAceptar As New Button With {.Left = 200, .Top = 110, .Text = "Aceptar"}
    Private ReadOnly btnCancelar As New Button With {.Left = 285, .Top = 110, .Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public ReadOnly Property TextoIngresado As String
        Get
            Return txtDescripcion.Text.Trim
        End Get
    End Property
    Public ReadOnly Property dtpDesdeValue As Date
        Get
            Return dtpDesde.Value
        End Get
    End Property
    Public ReadOnly Property dtpHastaValue As Date
        Get
            Return dtpHasta.Value
        End Get
    End Property
    Public ReadOnly Property SinFechaFin As Boolean
        Get
            Return chkSinFin.Checked
        End Get
    End Property

    Public Sub New()
        Text = "Nueva promoción"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 145)
        Controls.Add(New Label With {.Left = 10, .Top = 15, .Text = "Descripción", .AutoSize = True})
        Controls.Add(New Label With {.Left = 10, .Top = 45, .Text = "Desde", .AutoSize = True})
        Controls.Add(New Label With {.Left = 10, .Top = 75, .Text = "Hasta", .AutoSize = True})
        Controls.AddRange({txtDescripcion, dtpDesde, dtpHasta, chkSinFin, btnAceptar, btnCancelar})
        ' Hasta is disabled while Sin fecha fin is checked. The handler also runs when the edit
        ' constructor sets chkSinFin, so a promotion with no end opens with Hasta already
        ' disabled.
        AddHandler chkSinFin.CheckedChanged, Sub() dtpHasta.Enabled = Not chkSinFin.Checked
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' Both pickers start at the session's current date. The edit constructor overwrites them
        ' only when the promotion has dates.
        dtpDesde.Value = ClsVariablesSesion.Instancia.FechaHoy
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
    End Sub

    Public Sub New(promo As promocion)
        ' Runs the layout constructor first, so the controls exist and hold today's date before
        ' the promotion's values are loaded. The title is then replaced.
        Me.New()
        Text = "Modificar promoción"
        txtDescripcion.Text = promo.descripcion
        ' A fecha_inicio equal to Date.MinValue counts as unset and leaves Desde at today.
        If promo.fecha_inicio <> Date.MinValue Then dtpDesde.Value = promo.fecha_inicio
        ' Any fecha_fin on or before 1/1/1900, Date.MinValue included, means the promotion has no
        ' end date.
        chkSinFin.Checked = promo.fecha_fin <= #1/1/1900#
        If Not chkSinFin.Checked Then dtpHasta.Value = promo.fecha_fin
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Only the date parts are compared, so Desde and Hasta on the same day pass whatever their
        ' times. With no end date the check is skipped. Example: Desde 10/5 and Hasta 9/5 fails.
        Dim fechasMal = Not SinFechaFin AndAlso dtpHasta.Value.Date < dtpDesde.Value.Date
        ep.SetError(txtDescripcion, If(TextoIngresado = "", "Ingrese la descripción", Nothing))
        ep.SetError(dtpHasta, If(fechasMal, "La fecha hasta es anterior a la fecha desde", Nothing))
        ' On any error the form stays open with no DialogResult. The marks set above show the user
        ' which field to fix.
        If TextoIngresado = "" OrElse fechasMal Then Return
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
