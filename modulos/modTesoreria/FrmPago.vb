Imports modEntities

''' <summary>
''' Un pago de un comprobante: forma de pago, importe y los datos de su tipo (tarjeta y plan, cheque,
''' cuenta corriente, retención, transferencia, gift card, billetes de moneda extranjera). Con un pago dado lo
''' completa en el lugar; si no, crea uno nuevo. Al aceptar, el pago queda en Tag.
''' </summary>
Public Class FrmPago
    Inherits Form

    ''' <summary>True: sólo formas de pago de operaciones conciliadas; False: no conciliadas; Nothing: todas.</summary>
    Public Property Conciliado As Boolean?
    ''' <summary>El comprobante para el que se carga el pago (FACTURA, NOTA DE CREDITO...).</summary>
    Public Property ComprobanteFormaPago As String = "FACTURA"
    ''' <summary>Si no está vacía, las únicas formas de pago que se ofrecen.</summary>
    Public Property IdsFormaPago As New List(Of Integer)

    ''' <summary>
    ''' The pago edited in place: the one passed in, or a new one built in Iniciar. After OK it is
    ''' also left in Tag.
    ''' </summary>
    Protected Pago As pago
    ''' <summary>
    ''' True when no pago was passed. Only then can the forma de pago be changed, because
    ''' FrmPago_Load enables cbxFormaPago from it.
    ''' </summary>
    Protected PagoNuevo As Boolean
    Protected Factura As factura
    Protected Cliente As cliente
    Protected Total As Decimal
    Protected Fecha As Date
    ''' <summary>
    ''' When set, only formas whose tipo contains EFECTIVO are offered, and Validar marks the pago
    ''' as vuelto.
    ''' </summary>
    Protected EsVuelto As Boolean
    Protected EsPrefactura As Boolean
    Protected lstPagos As List(Of pago)
    ''' <summary>-1: el pago de una nota de crédito, que se guarda negativo; se carga su importe sin signo.</summary>
    Protected Signo As Integer = 1

    Protected cbxFormaPago As New ComboBox With {.FormattingEnabled = True, .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260}
    Protected txtImporte As New TextBox With {.Width = 120}
    ''' <summary>
    ''' Built hidden by Armar. MostrarPaneles shows the ones that match the chosen tipo.
    ''' </summary>
    Protected pnlTarjeta, pnlCheque, pnlCtaCte, pnlRetencion, pnlCuenta, pnlBilletes, pnlGiftCard As FlowLayoutPanel
    Protected cbxPlanTarjeta As New ComboBox With {.FormattingEnabled = True, .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260}
    Protected txtCupon As New TextBox With {.Width = 100}
    Protected txtLote As New TextBox With {.Width = 100}
    Protected txtBanco As New TextBox With {.Width = 160}
    Protected txtNroCheque As New TextBox With {.Width = 100}
    Protected dtpEmision As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected dtpVencimientoCheque As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected txtPertenece As New TextBox With {.Width = 160}
    ''' <summary>
    ''' The tarjeta and cta cte panels share this control, so its 1 to 120 range holds for both.
    ''' Values set into it are raised to at least 1 first.
    ''' </summary>
    Protected nudCuotas As New NumericUpDown With {.Minimum = 1, .Maximum = 120, .Width = 60}
    Protected dtpVencimientoCtaCte As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected cbxRetencion As New ComboBox With {.FormattingEnabled = True, .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Protected txtNroRetencion As New TextBox With {.Width = 100}
    Protected dtpRetencion As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Protected txtImporteNeto As New TextBox With {.Width = 100}
    Protected cbxCuentaBanco As New ComboBox With {.FormattingEnabled = True, .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Protected txtReferencia As New TextBox With {.Width = 120}
    Protected txtCodigoGiftCard As New TextBox With {.Width = 160}
    ''' <summary>
    ''' Only the denominacion column is shown.
    ''' </summary>
    Protected dgvBilletes As New DataGridView With {.Width = 300, .Height = 110, .AutoGenerateColumns = False}
    Protected lblMensaje As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
    Protected WithEvents btnAceptar As New Button With {.Text = "Aceptar"}
    Protected WithEvents btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Bound to a BindingList copy of the pago's billetes. The pago only receives them in Validar.
    ''' </summary>
    Private bsBilletes As New BindingSource

#Region "Constructores"
    ''' <summary>Un pago nuevo por el total dado.</summary>
    Public Sub New(ses As ClsVariablesSesion, esPrefactura As Boolean, total As Decimal, lstPagos As List(Of pago), fecha As Date, esCobro As Boolean, cliente As cliente, signo As Integer)
        ' Iniciar runs first and builds the whole screen; the remaining fields are set afterwards.
        ' A fecha of Date.MinValue keeps the default from Iniciar. Signo is applied to the importe
        ' only in Validar.
        Iniciar(Nothing, Nothing, total)
        Me.EsPrefactura = esPrefactura
        Me.lstPagos = lstPagos
        Me.Cliente = cliente
        Me.Signo = signo
        If fecha <> Date.MinValue Then Me.Fecha = fecha
    End Sub

    ''' <summary>Un vuelto (o un pago) en efectivo por el importe dado.</summary>
    Public Sub New(ses As ClsVariablesSesion, importe As Decimal, vuelto As Boolean)
        ' A new pago for the importe. With vuelto True, FormasDePago offers only efectivo and
        ' Validar sets pago.vuelto.
        Iniciar(Nothing, Nothing, importe)
        EsVuelto = vuelto
    End Sub

    ''' <summary>Completa o modifica el pago dado.</summary>
    Public Sub New(ses As ClsVariablesSesion, pago As pago, Optional esPrefactura As Boolean = False, Optional total As Decimal = 0,
                   Optional lstPagos As List(Of pago) = Nothing, Optional soloLectura As Boolean = False, Optional esProveedor As Boolean = False,
                   Optional fecha As Date = Nothing, Optional esCobro As Boolean = True, Optional cliente As cliente = Nothing,
                   Optional esRecibo As Boolean = False, Optional recibo As recibo = Nothing)
        ' The factura is taken from the pago itself. Signo keeps its default of 1.
        Iniciar(If(pago IsNot Nothing, pago.Factura, Nothing), pago, total)
        Me.EsPrefactura = esPrefactura
        Me.lstPagos = lstPagos
        Me.Cliente = cliente
        If fecha <> Date.MinValue Then Me.Fecha = fecha
    End Sub

    ''' <summary>Un pago de la factura dada: el pago dado, o uno nuevo por el total.</summary>
    Public Sub New(factura As factura, pago As pago, total As Decimal, esCobro As Boolean, signo As Integer)
        ' With pago Nothing a new one is made for total. Signo -1 stores the accepted importe
        ' negative.
        Iniciar(factura, pago, total)
        Me.Signo = signo
    End Sub

    ''' <summary>
    ''' Fecha defaults to the session's current date; the factura's own date replaces it when set. A
    ''' new pago starts with importe = total and the factura. Armar builds the controls and hooks
    ''' Load, so each constructor goes through here exactly once.
    ''' </summary>
    Private Sub Iniciar(factura As factura, pago As pago, total As Decimal)
        Me.Factura = factura
        Me.Total = total
        Me.Fecha = ClsVariablesSesion.Instancia.FechaHoy
        If factura IsNot Nothing Then
            Me.Cliente = factura.Cliente
            If factura.fecha <> Date.MinValue Then Me.Fecha = factura.fecha
        End If
        PagoNuevo = (pago Is Nothing)
        Me.Pago = If(pago, New pago With {.importe = total, .Factura = factura})
        Armar()
    End Sub
#End Region

#Region "Pantalla"
    ''' <summary>
    ''' A row with a 120-wide label on the left and the control on the right.
    ''' </summary>
    Private Shared Function Campo(texto As String, c As Control) As FlowLayoutPanel
        Dim p As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        p.Controls.Add(New Label With {.Text = texto, .Width = 120, .TextAlign = ContentAlignment.MiddleLeft})
        p.Controls.Add(c)
        Return p
    End Function

    ''' <summary>
    ''' A vertical group that starts hidden.
    ''' </summary>
    Private Shared Function Grupo(ParamArray campos() As Control) As FlowLayoutPanel
        Dim p As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Visible = False}
        p.Controls.AddRange(campos)
        Return p
    End Function

    Private Sub Armar()
        Text = "Pago"
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        pnlTarjeta = Grupo(Campo("Tarjeta y plan", cbxPlanTarjeta), Campo("Cupón", txtCupon), Campo("Lote", txtLote))
        pnlCheque = Grupo(Campo("Banco", txtBanco), Campo("Nº de cheque", txtNroCheque), Campo("Emisión", dtpEmision),
                          Campo("Vencimiento", dtpVencimientoCheque), Campo("Librador", txtPertenece))
        pnlCtaCte = Grupo(Campo("Cuotas", nudCuotas), Campo("Vencimiento", dtpVencimientoCtaCte))
        pnlRetencion = Grupo(Campo("Retención", cbxRetencion), Campo("Nº de retención", txtNroRetencion), Campo("Fecha", dtpRetencion),
                             Campo("Importe neto", txtImporteNeto))
        pnlCuenta = Grupo(Campo("Cuenta", cbxCuentaBanco), Campo("Referencia", txtReferencia))
        pnlGiftCard = Grupo(Campo("Código gift card", txtCodigoGiftCard))
        dgvBilletes.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "denominacion", .HeaderText = "Billete", .Width = 120})
        dgvBilletes.DataSource = bsBilletes
        pnlBilletes = Grupo(Campo("Billetes", dgvBilletes))
        Dim botones As New FlowLayoutPanel With {.AutoSize = True}
        botones.Controls.AddRange({btnAceptar, btnCancelar})
        Dim todo As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Padding = New Padding(8)}
        todo.Controls.AddRange({Campo("Forma de pago", cbxFormaPago), Campo("Importe", txtImporte),
                                pnlTarjeta, pnlCheque, pnlCtaCte, pnlRetencion, pnlCuenta, pnlGiftCard, pnlBilletes, lblMensaje, botones})
        Controls.Add(todo)
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' This also fires when FrmPago_Load assigns the DataSource and the SelectedItem, which is
        ' how the panels and their lists get ready before the saved values are loaded.
        AddHandler cbxFormaPago.SelectedIndexChanged, Sub() MostrarPaneles()
        ' The combos hold the entities themselves; these Format handlers only decide the text
        ' shown.
        AddHandler cbxFormaPago.Format, Sub(s, e) e.Value = CType(e.ListItem, forma_pago).nombre
        AddHandler cbxPlanTarjeta.Format, Sub(s, e) e.Value = CType(e.ListItem, tarjeta_cobro).Tarjeta.nombre & " - " & CType(e.ListItem, tarjeta_cobro).plan
        ' Choosing a plan moves the cuotas to that plan's cuota, with a floor of 1.
        AddHandler cbxPlanTarjeta.SelectedIndexChanged, Sub() If cbxPlanTarjeta.SelectedItem IsNot Nothing Then nudCuotas.Value = Math.Max(1, CType(cbxPlanTarjeta.SelectedItem, tarjeta_cobro).cuota)
        AddHandler cbxRetencion.Format, Sub(s, e) e.Value = CType(e.ListItem, retencion).nombre
        AddHandler cbxCuentaBanco.Format, Sub(s, e) e.Value = CType(e.ListItem, banco_sucursal_cuenta).Cuenta.descripcion
        AddHandler Load, AddressOf FrmPago_Load
    End Sub

    ''' <summary>El tipo de la forma de pago elegida, en mayúsculas.</summary>
    Protected Function TipoElegido() As String
        ' Returns "" with no selection, which hides every panel in MostrarPaneles.
        Dim fp = TryCast(cbxFormaPago.SelectedItem, forma_pago)
        Return If(fp Is Nothing, "", fp.tipo.Trim.ToUpper)
    End Function

    Private Shared Function EsMonedaExtranjera(fp As forma_pago) As Boolean
        ' Efectivo in a currency other than pesos. Such a pago shows the billetes panel, and its
        ' billetes must add up to the importe.
        Return fp IsNot Nothing AndAlso fp.tipo.ToUpper.Contains("EFECTIVO") AndAlso fp.moneda_id <> ClsEnumerados.tipoMonedaEnum.Pesos
    End Function

    Private Sub MostrarPaneles()
        Dim tipo = TipoElegido()
        pnlTarjeta.Visible = (tipo = "TARJETA")
        ' Contains covers both "CHEQUE TERCERO" and "E-CHEQ CHEQUE TERCERO".
        pnlCheque.Visible = tipo.Contains("CHEQUE")
        ' Also shown for TARJETA, because the tarjeta uses the same cuotas field.
        pnlCtaCte.Visible = (tipo = "CTA CTE") OrElse tipo = "TARJETA"
        pnlRetencion.Visible = (tipo = "RETENCION")
        pnlCuenta.Visible = (tipo = "TRANSFERENCIA")
        pnlGiftCard.Visible = (tipo = "GIFT CARD")
        pnlBilletes.Visible = EsMonedaExtranjera(TryCast(cbxFormaPago.SelectedItem, forma_pago))
        ' Each list is read only once, the first time its panel is shown. FrmPago_Load restores a
        ' saved plan, retención or cuenta only if its list is already loaded.
        If pnlTarjeta.Visible AndAlso cbxPlanTarjeta.DataSource Is Nothing Then
            cbxPlanTarjeta.DataSource = TablaDB.ClsEntidadAbstract.FillListWhere(Of tarjeta_cobro)(Nothing, "activo = 1 ORDER BY plan")
        End If
        If pnlRetencion.Visible AndAlso cbxRetencion.DataSource Is Nothing Then
            cbxRetencion.DataSource = TablaDB.ClsEntidadAbstract.FillListAll(Of retencion)(Nothing)
        End If
        If pnlCuenta.Visible AndAlso cbxCuentaBanco.DataSource Is Nothing Then
            cbxCuentaBanco.DataSource = TablaDB.ClsEntidadAbstract.FillListAll(Of banco_sucursal_cuenta)(Nothing)
        End If
    End Sub

    ''' <summary>Las formas de pago que se ofrecen: de clientes, de la sucursal, según conciliación y restricciones.</summary>
    Protected Function FormasDePago() As List(Of forma_pago)
        Dim suc = ClsVariablesSesion.Instancia.Sucursal
        ' aplicable must be empty or mention CLIENTE. A forma with no sucursales listed applies to
        ' all of them. Conciliado True drops formas whose operacion_conciliada is "NO", False
        ' drops "SI", and any other value passes. An empty IdsFormaPago sets no limit. Results are
        ' sorted by orden.
        Return ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) _
            (f.aplicable = "" OrElse f.aplicable.ToUpper.Contains("CLIENTE")) AndAlso
            (suc Is Nothing OrElse f.lst_forma_pago_sucursal.Count = 0 OrElse f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = suc.id)) AndAlso
            (Not Conciliado.HasValue OrElse f.operacion_conciliada.ToUpper <> If(Conciliado.Value, "NO", "SI")) AndAlso
            (IdsFormaPago.Count = 0 OrElse IdsFormaPago.Contains(f.id)) AndAlso
            (Not EsVuelto OrElse f.tipo.ToUpper.Contains("EFECTIVO"))).OrderBy(Function(f) f.orden).ToList
    End Function
#End Region

    ''' <summary>
    ''' Completa el pago con lo que sigue de sus datos (importes de tarjeta y cheque, plan y vencimiento de
    ''' la cuenta corriente) y lo muestra. Se puede llamar sin mostrar el formulario.
    ''' </summary>
    Public Sub FrmPago_Load(sender As Object, e As EventArgs)
        ' Derived values such as the tarjeta importe, the cta cte interes and the vencimientos are
        ' filled before display. Because this method is public, a caller can run it on an unshown
        ' form just to complete the pago.
        If Pago.forma_pago_id <> 0 Then Completar(Pago)
        Dim lst = FormasDePago()
        ' The pago's current forma is kept even when the filters above exclude it. It is put
        ' first, so the combo can still show it.
        If Pago.forma_pago_id <> 0 AndAlso Not lst.Exists(Function(f) f.id = Pago.forma_pago_id) Then lst.Insert(0, Pago.Forma_pago)
        cbxFormaPago.DataSource = lst
        ' Selecting the forma runs MostrarPaneles, which loads the lists that the plan, retención
        ' and cuenta lookups below depend on.
        If Pago.forma_pago_id <> 0 Then cbxFormaPago.SelectedItem = lst.Find(Function(f) f.id = Pago.forma_pago_id)
        cbxFormaPago.Enabled = PagoNuevo
        Text = If(EsVuelto, "Vuelto", "Pago") & " - " & ComprobanteFormaPago
        ' Shown without sign. For example, a nota de crédito saved as -150 shows 150.00, and
        ' Validar stores 150 * -1 again.
        txtImporte.Text = Math.Abs(Pago.importe).ToString("0.00")
        With Pago.PagoTarjeta
            If .tarjeta_cobro_id <> 0 AndAlso cbxPlanTarjeta.DataSource IsNot Nothing Then
                cbxPlanTarjeta.SelectedItem = CType(cbxPlanTarjeta.DataSource, List(Of tarjeta_cobro)).Find(Function(x) x.id = .tarjeta_cobro_id)
            End If
            ' A cupón of 0, or one that isn't numeric, is shown blank.
            txtCupon.Text = If(Val(.cupon) = 0, "", .cupon)
            txtLote.Text = If(.Lote_ Is Nothing OrElse .Lote_.nro_lote = 0, "", .Lote_.nro_lote.ToString)
        End With
        With Pago.ChequeMovimiento.Cheque
            txtBanco.Text = .banco
            txtNroCheque.Text = .nro_cheque
            If .fecha_emision <> Date.MinValue Then dtpEmision.Value = .fecha_emision
            If .vencimiento <> Date.MinValue Then dtpVencimientoCheque.Value = .vencimiento
            txtPertenece.Text = .pertenece
        End With
        ' The cuotas come from the tarjeta or the cta cte part, depending on the tipo. Math.Max
        ' keeps them at or above the control's minimum of 1.
        nudCuotas.Value = Math.Max(1, If(TipoElegido() = "TARJETA", Pago.PagoTarjeta.cuotas, Pago.PagoCtaCte.cuotas))
        If Pago.PagoCtaCte.vencimiento <> Date.MinValue Then dtpVencimientoCtaCte.Value = Pago.PagoCtaCte.vencimiento
        With Pago.PagoRetencion
            If cbxRetencion.DataSource IsNot Nothing AndAlso .retencion_id <> 0 Then
                cbxRetencion.SelectedItem = CType(cbxRetencion.DataSource, List(Of retencion)).Find(Function(x) x.id = .retencion_id)
            End If
            txtNroRetencion.Text = .nro_retencion
            If .fecha <> Date.MinValue Then dtpRetencion.Value = .fecha
            txtImporteNeto.Text = If(.importe_neto = 0, "", .importe_neto.ToString("0.00"))
        End With
        If cbxCuentaBanco.DataSource IsNot Nothing AndAlso Pago.PagoCuenta.banco_sucursal_cuenta_id <> 0 Then
            cbxCuentaBanco.SelectedItem = CType(cbxCuentaBanco.DataSource, List(Of banco_sucursal_cuenta)).Find(Function(x) x.id = Pago.PagoCuenta.banco_sucursal_cuenta_id)
        End If
        txtReferencia.Text = Pago.PagoCuenta.nro_referencia
        txtCodigoGiftCard.Text = Pago.PagoGiftCard.GiftCard.codigo
        ' AllowNew lets the user add billete rows. Edits stay in this copy until Validar.
        bsBilletes.DataSource = New ComponentModel.BindingList(Of billete)(Pago.v_lst_Billete.ToList) With {.AllowNew = True}
    End Sub

    ''' <summary>Los datos que siguen del importe y de la forma de pago del pago.</summary>
    Protected Sub Completar(p As pago)
        ' Fills what follows from the importe and the forma, and leaves values already set in
        ' place. Other tipos are left untouched.
        Select Case p.Forma_pago.tipo.Trim.ToUpper
            Case "TARJETA"
                With p.PagoTarjeta
                    .importe = p.importe
                    If .cuotas = 0 Then .cuotas = 1
                    If .fecha = Date.MinValue Then .fecha = Fecha
                    If .tarjeta_cobro_id <> 0 Then
                        ' The best promotion of the plan supplies its percentages and tope, and
                        ' its porcentaje_tarjeta becomes the pago's recargo.
                        Dim promo = .Tarjeta_Cobro.v_mejor_promocion
                        If promo IsNot Nothing AndAlso promo.id <> 0 Then
                            .tarjeta_promocion_id = promo.id
                            .porcentaje_tarjeta = promo.porcentaje_tarjeta
                            .porcentaje_comercio = promo.porcentaje_comercio
                            .porcentaje_banco = promo.porcentaje_banco
                            .tope_cliente = promo.tope_cliente
                            p.recargo = promo.porcentaje_tarjeta
                        End If
                    End If
                End With
            Case "CTA CTE"
                With p.PagoCtaCte
                    If .cuotas = 0 Then .cuotas = 1
                    .Pago = p
                    Dim cuotas = .cuotas
                    ' The plan is matched by forma de pago and number of cuotas. With no plan, the
                    ' recargo keeps whatever it had.
                    Dim plan = ClsEnumerados.Instancia.lst_PlanesFinanciacion.Find(Function(x) x.forma_pago_id = p.forma_pago_id AndAlso x.cuota = cuotas)
                    ' Example: importe 1000 with a plan interest of 15 gives recargo 15 and
                    ' interes 150.00.
                    If plan IsNot Nothing Then p.recargo = plan.interes
                    ' El interés del pago, en su moneda: el recargo que las facturas reparten en sus líneas.
                    .interes = Math.Round(p.importe * p.recargo / 100, 2)
                    If .vencimiento = Date.MinValue Then
                        ' With no plan, the due date is one month per cuota. For example, 3 cuotas
                        ' from 10/01 give 10/04.
                        .vencimiento = If(plan IsNot Nothing, plan.CalcularVencimiento(Fecha), Fecha.AddMonths(cuotas))
                    End If
                End With
            Case "CHEQUE TERCERO", "E-CHEQ CHEQUE TERCERO"
                With p.ChequeMovimiento.Cheque
                    .importe = p.importe
                    If .fecha_emision = Date.MinValue Then .fecha_emision = Fecha
                    ' An unset vencimiento takes the emission date.
                    If .vencimiento = Date.MinValue Then .vencimiento = .fecha_emision
                End With
            Case "RETENCION"
                With p.PagoRetencion
                    .importe_retenido = p.importe
                    If .fecha = Date.MinValue Then .fecha = Fecha
                End With
            Case "TRANSFERENCIA"
                ' An unset transfer date takes the pago's Fecha.
                If p.PagoCuenta.fechahora = Date.MinValue Then p.PagoCuenta.fechahora = Fecha
        End Select
    End Sub

    ''' <summary>
    ''' Any text that doesn't parse in the current culture gives 0, so an empty or invalid box
    ''' counts as 0.
    ''' </summary>
    Private Shared Function ADecimal(s As String) As Decimal
        Dim d As Decimal
        Decimal.TryParse(s.Trim, d)
        Return d
    End Function

    ''' <summary>Controla lo cargado y lo pasa al pago. Devuelve el motivo si no se puede aceptar, o "".</summary>
    Public Function Validar() As String
        ' The checks run in order and return the first failure. The pago is written only after all
        ' of them pass, so a failed validation leaves it unchanged.
        Dim fp = TryCast(cbxFormaPago.SelectedItem, forma_pago)
        If fp Is Nothing Then Return "Elija la forma de pago."
        Dim importe = ADecimal(txtImporte.Text)
        ' Only positive input is accepted; the sign of the stored importe comes from Signo.
        If importe <= 0 Then Return "Ingrese un importe mayor a cero."
        Dim tipo = TipoElegido()
        If tipo = "TARJETA" AndAlso cbxPlanTarjeta.SelectedItem Is Nothing Then Return "Elija la tarjeta y su plan."
        If tipo.Contains("CHEQUE") AndAlso (txtBanco.Text.Trim = "" OrElse txtNroCheque.Text.Trim = "") Then Return "Ingrese el banco y el número del cheque."
        If tipo = "RETENCION" AndAlso (cbxRetencion.SelectedItem Is Nothing OrElse txtNroRetencion.Text.Trim = "" OrElse ADecimal(txtImporteNeto.Text) = 0) Then
            Return "Ingrese la retención, su número y el importe neto."
        End If
        If tipo = "TRANSFERENCIA" AndAlso cbxCuentaBanco.SelectedItem Is Nothing Then Return "Elija la cuenta de la transferencia."
        ' The gift card is searched by its code only when that tipo is chosen.
        Dim giftCard = If(tipo = "GIFT CARD", TablaDB.ClsEntidadAbstract.FillListBy(Of gift_card)(Nothing, "codigo", txtCodigoGiftCard.Text.Trim).FirstOrDefault, Nothing)
        If tipo = "GIFT CARD" AndAlso giftCard Is Nothing Then Return "No se encontró la gift card de ese código."
        ' Rows with denominacion 0, such as a blank new row, are ignored.
        Dim billetes = CType(bsBilletes.DataSource, ComponentModel.BindingList(Of billete)).Where(Function(b) b.denominacion <> 0).ToList
        ' The sum must match exactly. For example, an importe of 300 takes billetes of 100, 100
        ' and 100.
        If EsMonedaExtranjera(fp) AndAlso billetes.Sum(Function(b) b.denominacion) <> importe Then Return "Los billetes no suman el importe."

        With Pago
            .Forma_pago = fp
            .forma_pago_id = fp.id
            .importe = importe * Signo
            .vuelto = EsVuelto
            If Factura IsNot Nothing Then .Factura = Factura
            ' Select Case True runs the first case whose condition holds.
            Select Case True
                Case tipo = "TARJETA"
                    Dim plan = CType(cbxPlanTarjeta.SelectedItem, tarjeta_cobro)
                    .PagoTarjeta.Tarjeta_Cobro = plan
                    .PagoTarjeta.tarjeta_cobro_id = plan.id
                    .PagoTarjeta.cuotas = CInt(nudCuotas.Value)
                    ' Decimals are converted to Integer, and text that isn't a number becomes 0.
                    .PagoTarjeta.cupon = CInt(ADecimal(txtCupon.Text))
                    Dim nroLote = CInt(ADecimal(txtLote.Text))
                    ' A new lote entity is made only when a number is entered and it differs from
                    ' the current one. It gets the session's last posnet and an id of 0.
                    ' ClsLote.PersistirLote, given a lote with id 0, reuses an existing one with
                    ' the same number and posnet, or inserts it.
                    If nroLote > 0 AndAlso (.PagoTarjeta.Lote_ Is Nothing OrElse .PagoTarjeta.Lote_.nro_lote <> nroLote) Then
                        .PagoTarjeta.Lote_ = New lote With {.nro_lote = nroLote, .posnet_id = ClsPago.UltimoPosnet,
                                                            .fecha_apertura = Fecha, .usuario_id = ClsVariablesSesion.Instancia.Usuario.id}
                        .PagoTarjeta.lote_id = 0
                    End If
                Case tipo.Contains("CHEQUE")
                    With .ChequeMovimiento.Cheque
                        .banco = txtBanco.Text.Trim
                        .nro_cheque = txtNroCheque.Text.Trim
                        .fecha_emision = dtpEmision.Value.Date
                        .vencimiento = dtpVencimientoCheque.Value.Date
                        .pertenece = txtPertenece.Text.Trim
                    End With
                Case tipo = "CTA CTE"
                    .PagoCtaCte.cuotas = CInt(nudCuotas.Value)
                    .PagoCtaCte.vencimiento = dtpVencimientoCtaCte.Value.Date
                Case tipo = "RETENCION"
                    .PagoRetencion.Retencion = CType(cbxRetencion.SelectedItem, retencion)
                    .PagoRetencion.retencion_id = .PagoRetencion.Retencion.id
                    .PagoRetencion.nro_retencion = txtNroRetencion.Text.Trim
                    .PagoRetencion.fecha = dtpRetencion.Value.Date
                    .PagoRetencion.importe_neto = ADecimal(txtImporteNeto.Text)
                Case tipo = "TRANSFERENCIA"
                    .PagoCuenta.Banco_sucursal_cuenta = CType(cbxCuentaBanco.SelectedItem, banco_sucursal_cuenta)
                    .PagoCuenta.banco_sucursal_cuenta_id = .PagoCuenta.Banco_sucursal_cuenta.id
                    .PagoCuenta.nro_referencia = txtReferencia.Text.Trim
                Case tipo = "GIFT CARD"
                    .PagoGiftCard.GiftCard = giftCard
            End Select
            ' Billetes are replaced only for foreign-currency efectivo.
            If EsMonedaExtranjera(fp) Then .v_lst_Billete = billetes
        End With
        ' Runs after the fields above so that the derived values follow the final importe and
        ' forma.
        Completar(Pago)
        Return ""
    End Function

    ''' <summary>
    ''' On failure the reason stays in lblMensaje and the dialog stays open. On success the pago
    ''' goes into Tag, and DialogResult OK closes a modal dialog.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim motivo = Validar()
        lblMensaje.Text = motivo
        If motivo <> "" Then Exit Sub
        Tag = Pago
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The button's own DialogResult already gives Cancel; this sets the same value again.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
