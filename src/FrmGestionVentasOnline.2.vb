' Lists online shopping carts filtered by state, customer name and date range, shows the lines of
' the selected cart, and lets the user reject a cart, move it to another state, or print or mail
' its invoice. listarCarritos loads ClsVO.lst_Carrito from the database and binds a date-filtered
' copy to dgvCarritos. Selecting a row sets ClsVO.Carrito and ClsFV.Factura from that list, and
' the context-menu actions read those objects. State changes run inside a ClsVO transaction,
' persist the changed records, commit or roll back, and on success reload the grid. Option Compare
' Text makes the comparisons between state names and strings in this class case-insensitive.
Option Compare Text
Imports modEntities
Imports modFunciones
Imports modServicios
Imports modFiscal
Imports System.ComponentModel
Public Class FrmGestionVentasOnline
#Region "Variables"

    ''' <summary>
    ''' Holds the list of carts loaded by listarCarritos, the current cart, its state record and the
    ''' transaction used by the reject and change-state actions.
    ''' </summary>
    Private ClsVO As New ClsVentasOnline
    ''' <summary>
    ''' Keeps the invoice of the last selected cart that had one; the print and mail handler reads
    ''' it.
    ''' </summary>
    Protected ClsFV As New ClsFacturaVta
    ''' <summary>
    ''' Start of the date range placed in dtpDesde by Load.
    ''' </summary>
    Private fechaIni As Date
    Private lst_estados As New List(Of String)

    ''' <summary>
    ''' State names passed as the state filter to carrito.FillListByFilters and compared against the
    ''' state column of the grid.
    ''' </summary>
    Private EN_CURSO As String = "EN CURSO"
    Private PENDIENTE As String = "PENDIENTE"
    Private PAGADO As String = "PAGADO"
    Private RECHAZADO As String = "RECHAZADO"
    Private CANCELADO As String = "CANCELADO"
    Private PENDIENTE_PAGO As String = "PENDIENTE_PAGO"
    Private EN_PROCESO As String = "EN_PROCESO"
    Private FACTURADO As String = "FACTURADO"
    Private FINALIZADO As String = "FINALIZADO"
#End Region

#Region "Constructor y Load"
    Public Sub New()
        InitializeComponent()
        ' Day -1 of the current month is two days before its first day. For any day in March, the
        ' range therefore starts on the day before the last day of February.
        fechaIni = DateSerial(ClsVariablesSesion.Instancia.FechaHoy.Year, ClsVariablesSesion.Instancia.FechaHoy.Month, -1)
    End Sub

    Public Sub New(ByVal FechaInicio As Date)
        InitializeComponent()
        fechaIni = FechaInicio
    End Sub

    ''' <summary>
    ''' Limits the state combo to the given tipo and starts the range at the fechahora of the first
    ''' invoiced cart returned. First throws if no cart is invoiced.
    ''' </summary>
    Public Sub New(ByVal estado As String)
        InitializeComponent()
        fechaIni = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", Nothing, FACTURADO).First.fechahora
        dtpDesde.Value = fechaIni
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy
        ' Keeps only the tipo values equal to estado. If none match, the list stays empty and Load
        ' fills it with every state.
        lst_estados.AddRange((From x As carrito_estado_tipo In ClsEnumerados.Instancia.lst_CarritoEstadoTipo.FindAll(Function(t) t.tipo = estado) Select x.tipo).ToList)
        cbxMostrar.ComboBox.DataSource = lst_estados
        cbxMostrar.SelectedIndex = 0
    End Sub

    Private Sub FrmGestionVentasOnline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Only the designer columns are shown; the handlers read cells through colEfectoCarr and
        ' id, so those columns must exist.
        dgvCarritos.AutoGenerateColumns = False
        dgvCarritoLinea.AutoGenerateColumns = False

        dtpDesde.Value = fechaIni
        dtpHasta.Value = ClsVariablesSesion.Instancia.FechaHoy

        If lst_estados.Count = 0 Then
            lst_estados.Add("Todos")
            lst_estados.AddRange((From x As carrito_estado_tipo In ClsEnumerados.Instancia.lst_CarritoEstadoTipo Select x.tipo).ToList)
            lst_estados.Remove("Sin Stock")
        End If
        cbxMostrar.ComboBox.DataSource = lst_estados
        cbxMostrar.SelectedIndex = 0


        listarCarritos()
    End Sub
#End Region

#Region "Metodos"


    ''' <summary>
    ''' Loads the invoice only when the cart has one; otherwise ClsFV.Factura keeps the previous
    ''' cart's invoice, and the print handler guards against this through factura_id.
    ''' </summary>
    Private Sub dgvCarritos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCarritos.SelectionChanged

        If dgvCarritos.CurrentRow IsNot Nothing Then
            If CarritoSeleccionado.factura_id > 0 Then
                ClsFV.Factura = CarritoSeleccionado.Factura
            End If
            ' ClsVO.Carrito is the object the reject and change-state actions modify, so it must
            ' follow the grid selection.
            ClsVO.Carrito = CarritoSeleccionado()
            listarCarritoLineas()
        End If
    End Sub

    ''' <summary>
    ''' Enables actions from the state column of the current row: PENDIENTE_PAGO allows change state
    ''' and reject; FACTURADO allows change state, mail and print; any other state disables all
    ''' four. With zero or several selected rows, every menu item is disabled.
    ''' </summary>
    Private Sub cmsCarrito_Opening(sender As Object, e As CancelEventArgs) Handles cmsCarrito.Opening

        If dgvCarritos.SelectedRows.Count = 1 Then

            If dgvCarritos.CurrentRow.Cells(colEfectoCarr.Index).Value = PENDIENTE_PAGO Or
                dgvCarritos.CurrentRow.Cells(colEfectoCarr.Index).Value = FACTURADO Then

                btnCambiarEstado.Enabled = True
            Else
                btnCambiarEstado.Enabled = False
            End If


            If dgvCarritos.CurrentRow.Cells(colEfectoCarr.Index).Value = PENDIENTE_PAGO Then

                btnRechazar.Enabled = True

            Else

                btnRechazar.Enabled = False

            End If

            If dgvCarritos.CurrentRow.Cells(colEfectoCarr.Index).Value = FACTURADO Then

                btnEnviarMail.Enabled = True
                btnImprimirComprobante.Enabled = True
            Else

                btnEnviarMail.Enabled = False
                btnImprimirComprobante.Enabled = False

            End If


        Else

            For Each item As ToolStripItem In cmsCarrito.Items

                item.Enabled = False

            Next

        End If


    End Sub

    Private Sub tsbBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbBuscar.Click


        listarCarritos()


    End Sub

    ''' <summary>
    ''' Only a cart without an invoice can be rejected. The user confirms, types a reason, and the
    ''' cart and its latest state are updated in one transaction.
    ''' </summary>
    Private Sub btnRechazar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRechazar.Click

        If CarritoSeleccionado.factura_id <= 0 Then

            If MessageBox.Show("¿Está seguro que desea Anular el Carrito?", "Atención, Eliminar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Dim ClsVar As New ClsVarios

                With ClsVar
                    .parMensaje = "Ingrese el motivo:"
                    .parNombreTxt = "Motivo"
                    .parQueMostrar = 1
                    .parTipoDato = "S"
                    .parDatoDefectoTxt = ""
                End With


                Dim FormIngresar As Form = New FrmIngresar(ClsVar)
                If FormIngresar.ShowDialog = Windows.Forms.DialogResult.OK Then


                    Dim FormIngresar_tg As Object

                    ' The dialog returns its result through Tag, and salDatoTxt is read
                    ' late-bound.
                    FormIngresar_tg = FormIngresar.Tag
                    ' The transaction starts before Try, so Commit and Rollback both act on it
                    ' through gettrn.
                    ClsVO.IniciarTrn()
                    Dim okTrn As Boolean = False
                    Try

                        ' Rewriting the cart timestamp to now moves a rejected cart into date
                        ' ranges that end today.
                        ClsVO.Carrito.fechahora = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
                        ClsVO.Carrito.setAdicional("Motivo", FormIngresar_tg.salDatoTxt)
                        ClsVO.PersistirCarrito(ClsVO.Carrito)


                        ' Takes the cart's last state record. Last throws when there is none,
                        ' which rolls back the whole rejection, cart update included.
                        ClsVO.Carrito_Estado = ClsVO.Carrito_Estado.FillListByCarrito(ClsVO.Carrito.id, ClsVariablesSesion.Instancia.getConn).Last
                        ClsVO.Carrito_Estado.fechahora = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
                        ClsVO.Carrito_Estado.estado_datos = ClsVO.Carrito_Estado.estado_datos
                        ClsVO.Carrito_Estado.carrito_id = ClsVO.Carrito_Estado.carrito_id
                        ' Only the type and the timestamp change; the other fields keep the values
                        ' they had on the fetched record.
                        ClsVO.Carrito_Estado.carrito_estado_tipo_id = carrito_estado_tipo.getIdEfecto(RECHAZADO)
                        ClsVO.Carrito_Estado.ml_pago_id = ClsVO.Carrito_Estado.ml_pago_id

                        ClsVO.PersistirCarritoEstado(ClsVO.Carrito_Estado)


                        ClsVO.gettrn.Commit()
                        okTrn = True
                    Catch ex As Exception

                        ClsVO.gettrn.Rollback()

                        MessageBox.Show(ex.Message)

                    End Try

                    ' The grid is reloaded only after a commit, so after a failure it still shows
                    ' the old state.
                    If okTrn Then

                        tsbBuscar_Click(Nothing, Nothing)

                    End If

                End If
                FormIngresar.Dispose()

            End If

        Else

            MessageBox.Show("No es posible anular un carrito ya facturado.", "Antención", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If


    End Sub

    ''' <summary>
    ''' Offers a target state depending on the current one: FACTURADO may go to any state whose
    ''' efecto is FINALIZADO, and PENDIENTE_PAGO only to the PAGADO state whose tipo is "Pagado".
    ''' The opening handler disables this button in every other state, so parLst is always set.
    ''' </summary>
    Private Sub btnCambiarEstado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCambiarEstado.Click


        If MessageBox.Show("Está a punto de Cambiar el Estado del Carrito." & vbCrLf &
                                "¿Está seguro que desea continuar?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            Dim ClsVar As New ClsVarios

            With ClsVar
                .parMensaje = "Ingrese el estado:"
                .parNombreCbx = "Estado"
                .parQueMostrar = 2
                .parTipoDato = "S"
                .parDatoDefectoTxt = ""
                ' With id as value member, salDatoCbx returns the id of the chosen
                ' carrito_estado_tipo, which is written straight into carrito_estado_tipo_id.
                .parValueM = "id"
                .parDisplayM = "tipo"

                Select Case dgvCarritos.CurrentRow.Cells(colEfectoCarr.Index).Value
                    Case FACTURADO
                        .parLst = carrito_estado_tipo.FillList(ClsVariablesSesion.Instancia.getConn).FindAll(Function(x) x.efecto = FINALIZADO).ToList
                    Case PENDIENTE_PAGO
                        .parLst = carrito_estado_tipo.FillList(ClsVariablesSesion.Instancia.getConn).FindAll(Function(x) x.efecto = PAGADO And x.tipo = "Pagado").ToList
                End Select

            End With


            Dim FormIngresar As Form = New FrmIngresar(ClsVar)
            If FormIngresar.ShowDialog = Windows.Forms.DialogResult.OK Then


                Dim FormIngresar_tg As Object

                FormIngresar_tg = FormIngresar.Tag
                ClsVO.IniciarTrn()
                Dim okTrn As Boolean = False
                Try

                    ' Same pattern as the rejection: the latest state record gets the chosen type
                    ' and the current time, and the cart itself is left untouched.
                    ClsVO.Carrito_Estado = ClsVO.Carrito_Estado.FillListByCarrito(ClsVO.Carrito.id, ClsVariablesSesion.Instancia.getConn).Last
                    ClsVO.Carrito_Estado.fechahora = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
                    ClsVO.Carrito_Estado.estado_datos = ClsVO.Carrito_Estado.estado_datos
                    ClsVO.Carrito_Estado.carrito_id = ClsVO.Carrito_Estado.carrito_id
                    ClsVO.Carrito_Estado.carrito_estado_tipo_id = FormIngresar_tg.salDatoCbx
                    ClsVO.Carrito_Estado.ml_pago_id = ClsVO.Carrito_Estado.ml_pago_id

                    ClsVO.PersistirCarritoEstado(ClsVO.Carrito_Estado)


                    ClsVO.gettrn.Commit()
                    okTrn = True
                Catch ex As Exception

                    ClsVO.gettrn.Rollback()

                    MessageBox.Show(ex.Message)

                End Try

                If okTrn Then

                    tsbBuscar_Click(Nothing, Nothing)

                End If

            End If
            FormIngresar.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Handles both print and mail; the sender tells which button fired. Relies on ClsFV.Factura
    ''' having been set by the selection handler.
    ''' </summary>
    Private Sub ImprimirComprobanteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimirComprobante.Click, btnEnviarMail.Click

        If CarritoSeleccionado.factura_id > 0 Then

            If dgvCarritos.CurrentRow IsNot Nothing Then

                Dim EnviarPorMail As Boolean = (sender Is btnEnviarMail) '= True si es click del boton "Enviar por mail"

                If Not EnviarPorMail Then
                    ' A conciliated invoice from a non-fiscal point of sale gets the purchase
                    ' description printout; every other case uses the voucher report, whose first
                    ' argument is True only when mailing.
                    If Not ClsFV.Factura.Pto_vta.vEsFiscal And ClsFV.Factura.conciliado Then
                        ClsFV.PrintDescripcionDeCompraGarsania()
                    Else
                        ClsFV.ImprimirReporteComprobanteVenta(False, True, False)
                    End If
                Else
                    ClsFV.ImprimirReporteComprobanteVenta(True, True, False)
                End If

            End If

        Else

            MessageBox.Show("El Carrito no tiene una factura asociada.", "Antención", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    Private Sub listarCarritos()

        ' The grid is unbound before reloading, so rows of the previous query never stay visible.
        dgvCarritos.DataSource = Nothing

        Dim lstUsuEnt As List(Of Integer) = Nothing

        ' The customer filter is built only for non-empty, non-numeric text; otherwise Nothing is
        ' passed. The same text is searched as both first name and surname.
        If Not IsNumeric(txtCliente.Text) And txtCliente.Text <> "" Then

            lstUsuEnt = (From x As entidad In ClsVO.Carrito.Entidad.FillListByNombreApellido(txtCliente.Text, txtCliente.Text, ClsVariablesSesion.Instancia.getConn) Select x.id).ToList

        End If

        ' Maps the combo text to a state constant, case-insensitively under Option Compare Text. A
        ' text that matches no Case leaves ClsVO.lst_Carrito as the previous query left it.
        Select Case cbxMostrar.SelectedItem

            Case "Nuevo"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, EN_CURSO)

            Case "Pendiente"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, PENDIENTE)


            Case "Pendiente Pago"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, PENDIENTE_PAGO)

            Case "Pagado"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, PAGADO)

            Case "Facturado"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, FACTURADO)

            Case "Rechazado"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, RECHAZADO)

            Case "Finalizado"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, FINALIZADO)

            Case "Cancelado"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, CANCELADO)

            Case "En proceso"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, EN_PROCESO)

            Case "Todos"

                ClsVO.lst_Carrito = carrito.FillListByFilters(ClsVariablesSesion.Instancia.getConn, "", lstUsuEnt, "")

        End Select

        ' Both ends of the range compare dates only, so a range ending on the 15th includes a cart
        ' stamped at 23:59 on the 15th. ClsVO.lst_Carrito keeps the unfiltered list, which
        ' CarritoSeleccionado searches.
        dgvCarritos.DataSource = (From lc As carrito In ClsVO.lst_Carrito
                                  Where lc.fechahora.Date >= dtpDesde.Value.Date And
                                        lc.fechahora.Date <= dtpHasta.Value.Date).ToList

        ' Clears the line grid when the new list leaves no row selected, so lines of a cart that
        ' is gone are not shown.
        If dgvCarritos.SelectedRows.Count = 0 Then

            dgvCarritoLinea.DataSource = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Looks up the cart by the id cell of the current row. When no row is current it returns a new
    ''' carrito, so callers read factura_id without a null check. Find returns Nothing if the id is
    ''' not in the list.
    ''' </summary>
    Public Function CarritoSeleccionado() As carrito

        If dgvCarritos.CurrentRow IsNot Nothing Then

            Return ClsVO.lst_Carrito.Find(Function(x) x.id = dgvCarritos.CurrentRow.Cells(id.Index).Value)

        Else

            Return New carrito

        End If

    End Function

    Private Sub listarCarritoLineas()

        If dgvCarritoLinea IsNot Nothing Then

            dgvCarritoLinea.DataSource = Nothing

            ' Rebinds the lines of ClsVO.Carrito, which the selection handler sets just before
            ' calling this.
            dgvCarritoLinea.DataSource = ClsVO.Carrito.lstCarritoLinea

        End If

        Dim TotalLinea As Decimal = 0
        For Each lfl As carrito_linea In ClsVO.Carrito.lstCarritoLinea

            TotalLinea += lfl.v_subTotal

        Next


    End Sub

    ''' <summary>
    ''' Lets only letters and control keys such as Backspace through. Digits, spaces and punctuation
    ''' are dropped, so a typed search is a single word, and numeric text can only arrive by
    ''' pasting.
    ''' </summary>
    Private Sub txtCliente_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCliente.KeyPress


        If Char.IsLetter(e.KeyChar) Then

            e.Handled = False

        ElseIf Char.IsControl(e.KeyChar) Then

            e.Handled = False

        Else

            e.Handled = True

        End If


    End Sub

#End Region
End Class
