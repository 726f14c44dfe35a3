' Shows a yes/no dialog about reserving products, preselecting the option from the default flag on
' load. Each radio handler sets the other button to the opposite state, so exactly one stays
' checked. Accept stores the choice as a Boolean in Tag and returns OK, while Cancel returns
' Cancel without setting Tag, so callers should read Tag only after OK.
Imports modEntities.cfg_Configuracion
Imports modEstilos

Public Class FrmReservarProductos

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FrmReservarProductos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim objEstilo As New ClsEstilo(Nothing)

        objEstilo.AplicarEstilo(Me, False)
        If Param_POR_DEFECTO_RESERVAR_PRODUCTOS Then
            rbtReservarProductos.Checked = True
        Else
            rbtNoReservarProductos.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Checking this button unchecks the other, whose handler then sets this one True again; that
    ''' changes nothing, so no further events fire.
    ''' </summary>
    Private Sub rbtReservarProductos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtReservarProductos.CheckedChanged
        If rbtReservarProductos.Checked Then
            rbtNoReservarProductos.Checked = False
        Else
            rbtNoReservarProductos.Checked = True
        End If
    End Sub

    Private Sub rbtNoReservarProductos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtNoReservarProductos.CheckedChanged
        If rbtNoReservarProductos.Checked Then
            rbtReservarProductos.Checked = False
        Else
            rbtReservarProductos.Checked = True
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Tag is True when reserving was chosen and False otherwise.
        Me.Tag = rbtReservarProductos.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

End Class
