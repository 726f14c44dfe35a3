' Windows form that creates a CAI or edits one, together with its lines (cai_linea); each line
' ties a voucher type, a point of sale and a number range to the CAI. Work happens in two stages.
' First the header group (number and three dates) is checked and copied into Cls.cai by
' btnGuardarCai. Only then is the comprobantes group enabled, where the grid lists
' Cls.cai.lstCaiLinea and the detail box edits Cls.cai_linea. Every write runs inside
' Cls.IniciarTrn and is committed or rolled back through Cls.gettrn, and each success sets
' flag_DialogResult so the caller gets OK on close. Option Compare Text makes string comparisons
' with = ignore case.
Option Compare Text
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports System.ComponentModel
Public Class FrmCaiAltaModificar

    Private ClsEst As ClsEstilo
    ''' <summary>
    ''' Shared state for every handler: cai is the header being edited, cai_linea is the line
    ''' currently shown or edited, and the same object opens and exposes the transaction.
    ''' </summary>
    Private Cls As ClsCAI
    ''' <summary>
    ''' Created in Load; ControlarDatosCai and ControlarDatosCaiLinea clear and set errors on it, so
    ''' they cannot run before Load.
    ''' </summary>
    Private EP As ErrorProvider
    ''' <summary>
    ''' Nuevo cai
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls = New ClsCAI
        Me.Text = "Nuevo CAI"

    End Sub

    ''' <summary>
    ''' Modificar cai
    ''' </summary>
    ''' <param name="caiSeleccionado"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal caiSeleccionado As cai)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Cls = New ClsCAI
        ' A CAI with a positive id puts Load, CargarGbxCai and btnGuardarCai_Click into edit mode.
        Cls.cai = caiSeleccionado
        Me.Text = "Modificar CAI: " & Cls.cai.nro

    End Sub

    Private Sub FrmCaiAltaModificar_Load(sender As Object, e As EventArgs) Handles Me.Load

        ClsEst = New ClsEstilo(Nothing)
        ClsEst.AplicarEstilo(Me, False) 'Para aplicar un estilo del sistema al formulario

        EP = New ErrorProvider 'instanciando objeto para validaciones
        ' Use the default settings and show a simple tooltip.  
        Dim toolTip1 As New ToolTip()
        toolTip1.SetToolTip(tbxNumero, "Número de CAI")
        toolTip1.SetToolTip(dtpFecha, "Fecha de carga del CAI al sistema")
        toolTip1.SetToolTip(dtpVencimiento, "Fecha de vencimiento del CAI")
        toolTip1.SetToolTip(dtpNotificar, "Fecha en que el sistemá notificará vencimiento")

        CargarGbxCai()
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vDescripcionNro"
            ' Only points of sale with v_Baja false that belong to the session's company are
            ' offered, bound by id and shown by vDescripcionNro.
            .DataSource = modEntities.ClsEnumerados.Instancia.lstPtoVta.Where(Function(s) Not s.v_Baja AndAlso s.Sucursal.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id).ToList
        End With
        Dim TiposComp As String = "FACTURAS A,NOTAS DE DEBITO A,NOTAS DE CREDITO A,RECIBOS A,NOTAS DE VENTA AL CONTADO A,FACTURAS B,NOTAS DE DEBITO B,NOTAS DE CREDITO B,RECIBOS B,NOTAS DE VENTA AL CONTADO B,FACTURAS C,NOTAS DE DEBITO C,NOTAS DE CREDITO C,DOCUMENTO ADUANERO,RECIBOS C,NOTAS DE VENTA AL CONTADO C"
        ' With a string array as DataSource and no ValueMember, SelectedValue returns the string
        ' itself, which CargarCaiLinea stores as tipo_comprobante.
        cbxComprobantes.DataSource = TiposComp.Split(","c)
        ' Edit mode locks the CAI number and binds the existing lines. New mode keeps the
        ' comprobantes group disabled until btnGuardarCai_Click unlocks it.
        If Cls.cai.id > 0 Then
            btnGuardarCai.Text = "Modificar"
            tbxNumero.Enabled = False
            ' The list is reset right before the grid is bound from it.
            Cls.cai.lstCaiLinea = Nothing
            dgv.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
        Else
            HabilitarGbxComprobantes(False)
        End If
    End Sub

    ''' <summary>
    ''' Set after any successful save or delete; FormClosed turns it into DialogResult OK, otherwise
    ''' Cancel.
    ''' </summary>
    Private flag_DialogResult As Boolean = False

    Private Function ControlarDatosCai() As Boolean
        ControlarDatosCai = False
        EP.SetError(tbxNumero, Nothing) 'valida numero de cai
        If tbxNumero.Text.Length = 0 Then
            EP.SetError(tbxNumero, "Ingrese el número de comprobante de CAI")
        ElseIf Not IsNumeric(tbxNumero.Text) Then
            EP.SetError(tbxNumero, "Solamente se permiten números")
        ElseIf Cls.cai.id = 0 AndAlso ClsEnumerados.Instancia.lstCai.Find(Function(x) (x.nro.Equals(tbxNumero.Text.Trim))) IsNot Nothing Then
            EP.SetError(tbxNumero, "El CAI ingresado ya existe")
        Else
            ControlarDatosCai = True
        End If
    End Function

    Private Function ControlarDatosCaiLinea() As Boolean
        ControlarDatosCaiLinea = False
        EP.SetError(cbxPtoVta, Nothing) 'Valida ptovta
        ' With nothing selected, SelectedValue is Nothing, and Nothing = 0 is True in VB, so that
        ' case is also rejected.
        If cbxPtoVta.SelectedValue = 0 Then ' no tiene ningun ptovta inscripto
            EP.SetError(cbxPtoVta, "Seleccione un punto de venta")
        Else
            ControlarDatosCaiLinea = True
        End If
    End Function

    Private Sub CargarGbxCai()
        lblContribuyente.Text = "Razon Social: " & modEntities.ClsVariablesSesion.Instancia.Empresa.razonsocial & " - CUIT: " & modEntities.ClsVariablesSesion.Instancia.Empresa.cuit
        If Cls.cai.id > 0 Then
            With Cls.cai
                tbxNumero.Text = .nro
                ' Fecha is set first, then vencimiento, then notificar, because the ValueChanged
                ' handlers move MinDate and MaxDate. Setting a DateTimePicker value outside those
                ' limits throws.
                dtpFecha.Value = CDate(.fecha)
                dtpVencimiento.Value = CDate(.vencimiento)
                dtpNotificar.Value = CDate(.notificar)
            End With
        Else
            tbxNumero.Text = ""
            dtpFecha.Value = modEntities.ClsVariablesSesion.Instancia.FechaHoy
            ' Defaults keep notificar between fecha and vencimiento. For example, today + 6 months
            ' is the expiry and today + 5 months is the notice date.
            dtpVencimiento.Value = modEntities.ClsVariablesSesion.Instancia.FechaHoy.AddMonths(6)
            dtpNotificar.Value = modEntities.ClsVariablesSesion.Instancia.FechaHoy.AddMonths(5)
        End If
    End Sub

    Private Sub CargarGbxDatosComprobante()
        If Cls.cai_linea.id > 0 Then
            With Cls.cai_linea
                cbxComprobantes.SelectedItem = .tipo_comprobante
                tbxCantidadAutorizada.Text = .cantidad_autorizada
                tbxDesde.Text = .nro_desde
                tbxHasta.Text = .vNroHasta
                cbxPtoVta.SelectedValue = .pto_vta_id
            End With
        Else
            ' A new line is prefilled from the line with the highest id. It continues the
            ' numbering: if that line ends at 1000, desde becomes 1001 and CalcularNroHasta gives
            ' hasta 2000.
            If Cls.cai.lstCaiLinea.Count > 0 Then
                cbxComprobantes.SelectedItem = Cls.cai.lstCaiLinea.OrderByDescending(Function(x) x.id).First.tipo_comprobante
                tbxCantidadAutorizada.Text = 1000
                tbxDesde.Text = Cls.cai.lstCaiLinea.OrderByDescending(Function(x) x.id).First.vNroHasta + 1
                CalcularNroHasta()
                cbxPtoVta.SelectedValue = Cls.cai.lstCaiLinea.OrderByDescending(Function(x) x.id).First.pto_vta_id
            Else
                cbxComprobantes.SelectedIndex = 0
                tbxCantidadAutorizada.Text = 1000
                tbxDesde.Text = 1
                tbxHasta.Text = 1000
                ' Leaves no point of sale chosen, so ControlarDatosCaiLinea forces the user to
                ' pick one before saving.
                cbxPtoVta.SelectedValue = 0
            End If
        End If
    End Sub

    Private Sub CargarCai()
        With Cls.cai
            .nro = tbxNumero.Text
            .fecha = dtpFecha.Value
            .vencimiento = dtpVencimiento.Value
            .notificar = dtpNotificar.Value
            ' EstadoFila marks the row "U" (existing id) or "N" (new); the persistence calls in
            ' Cls read this to choose update or insert.
            .EstadoFila = IIf(.id > 0, "U", "N")
        End With
    End Sub

    ''' <summary>
    ''' Copies the detail box into Cls.cai_linea. It runs only when saving, so edits dropped by
    ''' Cancelar never reach the entity.
    ''' </summary>
    Private Sub CargarCaiLinea()
        With Cls.cai_linea
            .tipo_comprobante = cbxComprobantes.SelectedValue
            .cantidad_autorizada = tbxCantidadAutorizada.Text
            .nro_desde = tbxDesde.Text
            .pto_vta_id = CType(cbxPtoVta.SelectedItem, pto_vta).id
            .PtoVta = CType(cbxPtoVta.SelectedItem, pto_vta)
            .Cai = Cls.cai
            ' For a CAI that is not yet stored, cai_id is copied as it stands; the Cai reference
            ' is what links the line to the header object.
            .cai_id = Cls.cai.id
            .EstadoFila = IIf(.id > 0, "U", "N")
        End With
    End Sub

    Private Sub HabilitarGrilla(ByVal flag As Boolean)
        dgv.Enabled = flag
    End Sub

    Private Sub HabilitarNuevo(ByVal flag As Boolean)
        btnNuevo.Enabled = flag
    End Sub

    Private Sub HabilitarModificarYEliminar(ByVal flag As Boolean)
        btnModificar.Enabled = flag
        btnEliminar.Enabled = flag
    End Sub

    Private Sub HabilitarGuardarYCancelar(ByVal flag As Boolean)
        btnGuardar.Enabled = flag
        btnCancelar.Enabled = flag
    End Sub

    Private Sub HabilitarDatosComprobantes(ByVal flag As Boolean)
        gbxDatosComprobante.Enabled = flag
    End Sub

    Private Sub HabilitarGbxComprobantes(ByVal flag As Boolean)
        gbxComprobantes.Enabled = flag
    End Sub

    ''' <summary>
    ''' Edit state for the detail box: the grid and the row buttons are locked so the selection
    ''' cannot change cai_linea mid-edit.
    ''' </summary>
    Private Sub EditarDatosComprobante()
        Me.HabilitarNuevo(False)
        Me.HabilitarGrilla(False)
        Me.HabilitarModificarYEliminar(False)
        Me.HabilitarGuardarYCancelar(True)
        Me.HabilitarDatosComprobantes(True)
    End Sub

    ''' <summary>
    ''' Computes hasta = cantidad + desde - 1 and returns True only when it fits in 8 digits. For
    ''' example, 1000 + 1 - 1 = 1000. With desde 99999500 and cantidad 1000 the result is 100000499,
    ''' so the user is warned and the fields reset to cantidad 1 and desde 99999999. Non-numeric
    ''' input, empty text included, resets both fields to 1 and leaves hasta as it was.
    ''' </summary>
    Private Function CalcularNroHasta() As Boolean
        CalcularNroHasta = False
        If IsNumeric(tbxCantidadAutorizada.Text) AndAlso IsNumeric(tbxDesde.Text) Then
            Dim nro_hasta As Integer = CInt(tbxCantidadAutorizada.Text) + CInt(tbxDesde.Text) - 1
            If nro_hasta > 99999999 Then
                MessageBox.Show("La suma: ""Cantidad Autorizada"" + ""Nro. Desde"" no puede superar el valor: 99999999", "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                tbxCantidadAutorizada.Text = 1
                tbxDesde.Text = 99999999
            Else
                tbxHasta.Text = nro_hasta
                CalcularNroHasta = True
            End If
        Else
            tbxCantidadAutorizada.Text = 1
            tbxDesde.Text = 1
        End If

    End Function

    ''' <summary>
    ''' Also fires when the DataSource is rebound. Each time, the selected row becomes Cls.cai_linea
    ''' and the form returns to view state with the detail box disabled.
    ''' </summary>
    Private Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgv.SelectionChanged
        If dgv.RowCount > 0 AndAlso dgv.CurrentRow IsNot Nothing Then
            Cls.cai_linea = CType(dgv.CurrentRow.DataBoundItem, cai_linea)
            CargarGbxDatosComprobante() ' Carga los datos de la fila seleccionada en el group box de comprobantes
            Me.HabilitarModificarYEliminar(True)
            Me.HabilitarGrilla(True)
        Else
            Me.HabilitarModificarYEliminar(False)
        End If
        Me.HabilitarDatosComprobantes(False)
        Me.HabilitarNuevo(True)
        Me.HabilitarGuardarYCancelar(False)
    End Sub

#Region "Botonera Cai"

    Private Sub btnGuardarCai_Click(sender As Object, e As EventArgs) Handles btnGuardarCai.Click
        If ControlarDatosCai() Then
            CargarCai()
            ' "Modificar" is set on the button only by Load in edit mode. For a new CAI no
            ' database call happens here: the values stay in Cls.cai and the comprobantes stage
            ' opens.
            If Cls.cai.id > 0 AndAlso btnGuardarCai.Text = "Modificar" Then
                Dim frm As New FrmConfirmar("¿Desea guardar los cambios del CAI?", "Modificar CAI", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, False, False)
                If frm.ShowDialog = DialogResult.Yes Then
                    Cls.IniciarTrn() 'inicio transacción
                    Try
                        Cls.UpdateCai()
                        MessageBox.Show("El CAI se modificó correctamente", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        CargarGbxCai()
                        ' Commit comes after the success message and the reload, so the
                        ' transaction stays open while the message box is shown.
                        Cls.gettrn.Commit() 'confirmando transacción
                        flag_DialogResult = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        MessageBox.Show("No se pudo realizar la operación" & Chr(13) & Chr(10) & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
                frm.Dispose()
            End If
            ' The header group stays locked for the rest of the form's life; later work only
            ' touches lines.
            gbxCAI.Enabled = False
            HabilitarGbxComprobantes(True)
            HabilitarNuevo(True)
            HabilitarModificarYEliminar(False)
            HabilitarGuardarYCancelar(False)
            HabilitarDatosComprobantes(False)
            dgv.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
        End If
    End Sub

#End Region

#Region "Botonera Comprobantes"

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        '                                    PREPARO TODOS LOS CONTROLES PARA OPERAR CON LA TABLA HIJA
        EditarDatosComprobante()
        ' A fresh cai_linea without a positive id makes CargarGbxDatosComprobante fill defaults,
        ' and CargarCaiLinea then marks it "N".
        Cls.cai_linea = New cai_linea
        CargarGbxDatosComprobante() 'Muestra los controles en blanco para ingresar un nuevo CaiLinea
        cbxComprobantes.Focus()
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        '                                    PREPARO TODOS LOS CONTROLES PARA OPERAR CON LA TABLA HIJA
        EditarDatosComprobante()
        cbxComprobantes.Focus()
    End Sub

    ''' <summary>
    ''' Only lines already stored (positive id) can be deleted, and a point of sale must still be
    ''' selected to pass ControlarDatosCaiLinea.
    ''' </summary>
    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If Cls.cai_linea.id > 0 Then
            If ControlarDatosCaiLinea() Then
                Dim msg As String = ""
                msg &= "Tipo de comprobante: " & Cls.cai_linea.tipo_comprobante & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                msg &= "Cantidad autorizada: " & Cls.cai_linea.cantidad_autorizada & Chr(13) & Chr(10)
                msg &= "Nro. desde: " & Cls.cai_linea.nro_desde & " - Nro. hasta: " & Cls.cai_linea.vNroHasta
                Dim frm1 As New FrmInfo("Advertencia", msg, "¿Desea eleminar el Comprobante:  " & Cls.cai_linea.tipo_comprobante & "?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, False)
                If frm1.ShowDialog = DialogResult.Yes Then
                    Dim msg1 As String = "Como no quedarán comprobantes después de la eliminación, también se eliminará el CAI: " & Cls.cai_linea.Cai.nro
                    Dim frm2 As New FrmConfirmar(msg1, "¿Está seguro de continuar con la operación?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, False, False)
                    ' OrElse short-circuits, so the extra confirmation that the CAI will also go
                    ' is shown only when this is the last line; frm2 is created either way and
                    ' disposed below.
                    If Cls.cai_linea.Cai.lstCaiLinea.Count > 1 OrElse frm2.ShowDialog = DialogResult.Yes Then
                        Cls.IniciarTrn() 'inicio transacción
                        Try
                            Cls.DeleteCaiLinea()
                            Cls.gettrn.Commit() 'confirmando transacción
                            MessageBox.Show("El comprobante se eliminó correctamente", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                            Cls.cai.lstCaiLinea = Nothing
                            ' Once no lines remain, the form closes with OK; otherwise the grid is
                            ' rebound from the reloaded list.
                            If Cls.cai.lstCaiLinea.Count = 0 Then
                                flag_DialogResult = True
                                Me.Close()
                            Else
                                dgv.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
                            End If
                        Catch ex As Exception
                            Cls.gettrn.Rollback()
                            MessageBox.Show("No se puedo realizar la transacción " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                    frm2.Dispose()
                End If
                frm1.Dispose()
            End If
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' ValidateChildren raises tbxCantidadAutorizada_Validating, so a range over 99999999 or
        ' non-numeric input blocks the save before any transaction starts.
        If Me.ValidateChildren AndAlso Me.ControlarDatosCaiLinea() Then
            CargarCaiLinea()
            Cls.IniciarTrn() 'inicio transacción
            Try
                Cls.InsertUpdateCaiLinea()
                Cls.gettrn.Commit() 'confirmando transacción
                MessageBox.Show("El comprobante se guardó correctamente", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Cls.cai.lstCaiLinea = Nothing
                dgv.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
                flag_DialogResult = True
            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show("No se puedo realizar la transacción " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Cancel discards unsaved edits by reloading the detail box from the grid's current row;
        ' after a cancelled Nuevo with no rows, the blank box just gets disabled.
        If dgv.RowCount > 0 AndAlso dgv.CurrentRow IsNot Nothing Then
            Cls.cai_linea = CType(dgv.CurrentRow.DataBoundItem, cai_linea)
            CargarGbxDatosComprobante()
        End If
        HabilitarDatosComprobantes(False)
        HabilitarGrilla(True)
        HabilitarNuevo(True)
        HabilitarModificarYEliminar(dgv.RowCount > 0 AndAlso dgv.CurrentRow IsNot Nothing)
        HabilitarGuardarYCancelar(False)
    End Sub

#End Region

#Region "Manejo de fechas"

    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        ' Keeps vencimiento and notificar from falling before the load date.
        Me.dtpVencimiento.MinDate = dtpFecha.Value
        Me.dtpNotificar.MinDate = dtpFecha.Value
    End Sub

    Private Sub dtpVencimiento_ValueChanged(sender As Object, e As EventArgs) Handles dtpVencimiento.ValueChanged
        ' Keeps the notice date no later than the expiry date.
        Me.dtpNotificar.MaxDate = dtpVencimiento.Value
    End Sub

#End Region

    Private Sub FrmCaiAltaModificar_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If flag_DialogResult Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Shared by three text boxes: only digits (codes 48 to 57) and backspace (8) get through; all
    ''' other keys, pasted text aside, are dropped.
    ''' </summary>
    Private Sub tbxNumero_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbxNumero.KeyPress, tbxDesde.KeyPress, tbxCantidadAutorizada.KeyPress
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes hasta on every key release. Clearing a field makes CalcularNroHasta reset both
    ''' inputs to 1 immediately.
    ''' </summary>
    Private Sub tbxCantidadAutorizada_KeyUp(sender As Object, e As KeyEventArgs) Handles tbxDesde.KeyUp, tbxCantidadAutorizada.KeyUp
        CalcularNroHasta()
    End Sub

    Private Sub tbxCantidadAutorizada_Leave(sender As Object, e As EventArgs) Handles tbxCantidadAutorizada.Leave, tbxDesde.Leave
        CalcularNroHasta()
    End Sub

    Private Sub tbxCantidadAutorizada_Validating(sender As Object, e As CancelEventArgs) Handles tbxCantidadAutorizada.Validating
        ' Cancelling keeps focus in the field until the range is valid; this is also what makes
        ' ValidateChildren fail in btnGuardar_Click.
        If Not CalcularNroHasta() Then
            e.Cancel = True
        End If
    End Sub

End Class
