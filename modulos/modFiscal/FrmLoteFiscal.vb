Imports modEntities

''' <summary>
''' Opens a fiscal lot: the controller (the one given, or one chosen) and the lot number, proposed as the one
''' after the controller's last Z closing. On Aceptar the lot is saved and returned in Tag.
''' </summary>
Public Class FrmLoteFiscal
    Inherits Form

    Private ReadOnly ses As ClsVariablesSesion
    Private ReadOnly cbxFiscal As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 110, .Top = 12, .Width = 200, .DisplayMember = "nombre"}
    ''' <summary>
    ''' The upper bound stays below Int32.MaxValue, so the CInt conversion in btnAceptar_Click
    ''' cannot overflow. The lower bound is left at the default of 0.
    ''' </summary>
    Private ReadOnly nudNroLote As New NumericUpDown With {.Left = 110, .Top = 44, .Width = 100, .Maximum = 99999999}
    Private ReadOnly lblFecha As New Label With {.Left = 110, .Top = 78, .AutoSize = True}
    ''' <summary>
    ''' DialogResult is None so that a click or Enter does not close the form on its own. The form
    ''' closes only when btnAceptar_Click sets DialogResult to OK after both checks pass.
    ''' </summary>
    Private ReadOnly btnAceptar As New Button With {.Text = "Aceptar", .Left = 130, .Top = 110, .DialogResult = DialogResult.None}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .Left = 220, .Top = 110, .DialogResult = DialogResult.Cancel}

    Public Sub New(ses As ClsVariablesSesion, fiscal As fiscal)
        Me.ses = ses
        Text = "Nuevo lote fiscal"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 145)
        Controls.AddRange({New Label With {.Text = "Controlador", .Left = 10, .Top = 15, .AutoSize = True}, cbxFiscal,
                           New Label With {.Text = "Nro. de lote", .Left = 10, .Top = 47, .AutoSize = True}, nudNroLote,
                           New Label With {.Text = "Apertura", .Left = 10, .Top = 78, .AutoSize = True}, lblFecha, btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' This only shows the time the form was opened. The saved lot reads ClsMain.FechaHora
        ' again when Aceptar is clicked.
        lblFecha.Text = ClsMain.FechaHora.ToString("dd/MM/yyyy HH:mm")
        ' The handler is attached before DataSource is set, so the selection made when the list is
        ' bound already proposes a lot number.
        AddHandler cbxFiscal.SelectedIndexChanged, AddressOf cbxFiscal_SelectedIndexChanged
        AddHandler btnAceptar.Click, AddressOf btnAceptar_Click
        ' When a controller is given, the list holds only that controller. Otherwise it holds
        ' every controller whose baja flag is false.
        cbxFiscal.DataSource = If(fiscal IsNot Nothing, New List(Of fiscal) From {fiscal}, ClsEnumerados.Instancia.lst_Fiscal.Where(Function(f) Not f.baja).ToList)
    End Sub

    Private Sub cbxFiscal_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim f = TryCast(cbxFiscal.SelectedItem, fiscal)
        If f Is Nothing Then Return
        Dim cls As New ClsFiscal
        ' The proposal is the last Z closing plus one when ClsFiscal confirms the controller, so a
        ' last Z of 1520 gives 1521. Otherwise the proposal is 1. The user can still change the
        ' number before accepting.
        nudNroLote.Value = If(cls.ControlarSiTieneFiscal(f), cls.getUltimoCierreZ + 1, 1)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs)
        Dim f = TryCast(cbxFiscal.SelectedItem, fiscal)
        If f Is Nothing Then
            MessageBox.Show("Seleccione el controlador fiscal.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' A number already open for this controller is rejected before anything is written. The
        ' spinner's Decimal value is compared numerically with nro_lote.
        If f.LotesAbiertos.Exists(Function(l) l.nro_lote = nudNroLote.Value) Then
            MessageBox.Show("Ese lote ya está abierto para el controlador.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim lote As New fiscal_lote With {.nro_lote = CInt(nudNroLote.Value), .fiscal_id = f.id, .usuario_id = ses.Usuario.id, .fecha_apertura = ClsMain.FechaHora}
        ' The lot is written with the session's connection and its active transaction.
        lote.Insert(ses.getConn, ses.getTrnActiva)
        ' After ShowDialog returns OK, the caller reads the saved lot from Tag.
        Tag = lote
        DialogResult = DialogResult.OK
    End Sub
End Class
