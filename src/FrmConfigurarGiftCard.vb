' Lets the user pick the ledger account used when gift cards are issued, and apply the gift-card
' setup. On load, it reads the current issuing service's account and shows a diagnostic list. The
' choice is held in cuentaElegida until btnConfigurar runs Configurar inside a transaction opened
' by ClsFacturaVta. That transaction is committed on success and rolled back on failure or
' exception, after which the account and status are read again from ClsGiftCard.
Imports modEstilos
Imports modEntities
Imports modCuentas
Imports MySql.Data.MySqlClient
Imports modFiscal

Public Class FrmConfigurarGiftCard

    Private ClsEst As New ClsEstilo
    ''' <summary>
    ''' Nothing and an id of 0 both mean no account, and MostrarCuenta and btnConfigurar treat them
    ''' alike.
    ''' </summary>
    Private cuentaElegida As cuenta

    Private Sub FrmConfigurarGiftCard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ClsEst.AplicarEstilo(Me)
        CargarCuentas()
        MostrarEstado()
    End Sub

    Private Sub CargarCuentas()
        Dim srv = ClsGiftCard.ServicioEmision
        If srv IsNot Nothing AndAlso srv.cuenta_id > 0 Then
            ' Find returns Nothing when the stored id is not among the loaded accounts, which then
            ' displays as unassigned.
            cuentaElegida = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = srv.cuenta_id)
        End If
        MostrarCuenta()
    End Sub

    Private Sub MostrarCuenta()
        If cuentaElegida Is Nothing OrElse cuentaElegida.id = 0 Then
            txtCuenta.Text = "(sin asignar)"
        Else
            txtCuenta.Text = cuentaElegida.v_IdDescripcion
        End If
    End Sub

    Private Sub btnBuscarCuenta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBuscarCuenta.Click
        Dim dlg As New DlgCuenta(ClsVariablesSesion.Instancia)
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The dialog hands back the picked account through Tag, and a missing or zero-id
            ' result keeps the previous choice.
            Dim cta As cuenta = TryCast(dlg.Tag, cuenta)
            If cta IsNot Nothing AndAlso cta.id > 0 Then
                cuentaElegida = cta
                MostrarCuenta()
            End If
        End If
    End Sub

    Private Sub btnQuitarCuenta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitarCuenta.Click
        cuentaElegida = Nothing
        MostrarCuenta()
    End Sub

    Private Sub MostrarEstado()
        ' Clearing DataSource first makes the list rebind to the fresh diagnostic result.
        lstEstado.DataSource = Nothing
        lstEstado.DataSource = ClsGiftCard.Diagnostico()

        'Si ya está activo, el flag "activar" no aplica, lo deshabilito
        chkActivar.Checked = Not ClsGiftCard.Activo
        chkActivar.Enabled = Not ClsGiftCard.Activo

        ' Operativo only changes the caption, since the click runs the same Configurar call either
        ' way.
        btnConfigurar.Text = If(ClsGiftCard.Operativo, "Actualizar", "Configurar")
    End Sub

    Private Sub btnConfigurar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigurar.Click

        Dim cuentaId As Integer = If(cuentaElegida Is Nothing, 0, cuentaElegida.id)

        If cuentaId = 0 Then
            ' The default button is No, so pressing Enter cancels when no account is chosen.
            Dim rta As DialogResult = MessageBox.Show(Me, "No elegiste una cuenta contable." & vbCrLf & vbCrLf & _
                "Se puede configurar igual y asignarla después, pero hasta que tenga cuenta la emisión de gift cards no va a generar el asiento contable." & vbCrLf & vbCrLf & _
                "¿Continuar de todos modos?", "Configuración de Gift Cards", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If rta <> DialogResult.Yes Then Exit Sub
        End If

        Dim mj As String = ""
        Dim ok As Boolean

        Dim clsFVta As New ClsFacturaVta
        clsFVta.IniciarTrn()
        Try
            ' Configurar fills mj with the text shown to the user whether it succeeds or fails.
            ok = ClsGiftCard.Configurar(cuentaId, chkActivar.Checked, mj, clsFVta.getConn, clsFVta.gettrn)
            If ok Then
                clsFVta.gettrn.Commit()
            Else
                clsFVta.gettrn.Rollback()
            End If
        Catch ex As Exception
            clsFVta.gettrn.Rollback()
            ok = False
            mj = ex.Message
        End Try

        If ok Then
            MessageBox.Show(Me, mj, "Configuración aplicada", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(Me, mj, "No se pudo configurar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' When ClsGiftCard has no stored account, CargarCuentas keeps the current selection
        ' instead of clearing it.
        CargarCuentas()
        MostrarEstado()

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

End Class
