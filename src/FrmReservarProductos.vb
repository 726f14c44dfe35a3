' Dialog asking whether to reserve products: it applies the shared style, preselects the
' configured default, keeps the two radio buttons mutually exclusive, and returns the choice
' through Tag on Accept.
Imports modEstilos
Imports modEntities

Public Class FrmReservarProductos

    Private Sub FrmReservarProductos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim estilo As New ClsEstilo(Nothing)
        estilo.AplicarEstilo(Me, False)

        If cfg_Configuracion.Param_POR_DEFECTO_RESERVAR_PRODUCTOS Then
            rbtReservarProductos.Checked = True
        Else
            rbtNoReservarProductos.Checked = True
        End If
    End Sub

    Private Sub rbtReservarProductos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtReservarProductos.CheckedChanged
        If rbtReservarProductos.Checked Then
            rbtNoReservarProductos.Checked = False
        Else
            rbtNoReservarProductos.Checked = True
        End If
    End Sub

    Private Sub rbtNoReservarProductos_CheckedChanged(sender As Object, e As EventArgs) Handles rbtNoReservarProductos.CheckedChanged
        ' Setting the partner to the opposite state re-enters its handler, which writes the value
        ' this button already holds, so the pair settles without looping.
        If rbtNoReservarProductos.Checked Then
            rbtReservarProductos.Checked = False
        Else
            rbtReservarProductos.Checked = True
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Tag holds a Boolean that is True when reserving, and only Accept sets it, so callers
        ' should read it only after an OK result.
        Me.Tag = rbtReservarProductos.Checked
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
