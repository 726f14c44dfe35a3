' Builds a credit or debit note from an existing sale invoice and writes it, with its lines,
' payments, cheque movements and journal entries, through the connection and transaction that
' ClsMain supplies. NotaFromFactura copies the source invoice into Factura and sets the sign of
' every amount: negative for a credit note, positive for a debit note. AdecuarImporteLinea and
' AdecuarImportePago apply the same sign rule to a line or payment edited later.
' PersistirNotaCredDeb inserts the process, the note, its lines and cheque movements, then calls
' PersistirPagos and finally NotaContable once per distinct payment currency. Option Compare Text
' makes every string comparison here case-insensitive, so "nota de credito" matches "NOTA DE
' CREDITO".
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports modTarjeta

Public Class ClsNotaCreditoDebito
    Inherits ClsMain

    Private _Factura As factura

    ''' <summary>
    ''' The getter never returns Nothing: on first read, or after Nothing is assigned, it creates an
    ''' empty factura, so callers can chain into its members without a null check.
    ''' </summary>
    Public Property Factura As factura
        Get
            If _Factura Is Nothing Then
                _Factura = New factura
            End If

            Return _Factura
        End Get
        Set(value As factura)
            _Factura = value
        End Set
    End Property

    Private _FacturaLinea As factura_linea

    ''' <summary>
    ''' Lazily created like Factura; AdecuarImporteLinea works on this line.
    ''' </summary>
    Public Property FacturaLinea As factura_linea
        Get
            If _FacturaLinea Is Nothing Then
                _FacturaLinea = New factura_linea
            End If

            Return _FacturaLinea
        End Get
        Set(value As factura_linea)
            _FacturaLinea = value
        End Set
    End Property

    Private _Pago As pago

    ''' <summary>
    ''' Lazily created like Factura; AdecuarImportePago works on this payment.
    ''' </summary>
    Public Property Pago As pago
        Get
            If _Pago Is Nothing Then
                _Pago = New pago
            End If

            Return _Pago
        End Get
        Set(value As pago)
            _Pago = value
        End Set
    End Property

    ''' <summary>
    ''' tipoNota is uppercased into "NOTA DE " &amp; tipoNota, so only "credito" or "debito" in any
    ''' case trigger the sign rules below; any other word leaves every amount with the sign it had
    ''' on the source invoice.
    ''' </summary>
    Public Sub NotaFromFactura(tipoNota As String, factura As factura, conciliado As Boolean)
        ' The loops below read the lists of the factura argument while they refill the lists of
        ' Me.Factura, so the note is rebuilt line by line from the source.
        Me.Factura = factura.Clone
        With Me.Factura
            If .tipo = "T" Then .tipo = "B"

            .conciliado = conciliado
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            ' Marking the communication "U" sends PersistirComunicacion down its update branch
            ' instead of inserting a new communication.
            .Comunicacion_linea.Comunicacion.EstadoFila = "U"c

            .lst_FacturaLinea.Clear()

            Dim linea As factura_linea
            For Each _linea As factura_linea In factura.lst_FacturaLinea
                linea = _linea.Clone
                ' Example: precio 100 with bonificacion 10 becomes 90 with bonificacion 0, and
                ' then -90 on a credit note.
                linea.precio -= linea.bonificacion  'Siempre se indica el Precio sin Bonificación
                linea.bonificacion = 0
                'Ajusto el signo del precio dependiendo si es Nota de CREDITO o DEBITO
                If (.tipo_factura = "NOTA DE CREDITO" And linea.precio > 0) Or _
                   (.tipo_factura = "NOTA DE DEBITO" And linea.precio < 0) Then linea.precio *= -1

                ' A credit note forces every positive price negative and a debit note forces every
                ' negative price positive; a zero price stays zero.
                .lst_FacturaLinea.Add(linea)
            Next

            .lst_FacturaExtra.Clear()

            Dim extra As factura_extra
            For Each _extra As factura_extra In factura.lst_FacturaExtra
                extra = _extra.Clone
                'Ajusto el signo del precio dependiendo si es Nota de CREDITO o DEBITO
                If (.tipo_factura = "NOTA DE CREDITO" And extra.importe > 0) Or _
                   (.tipo_factura = "NOTA DE DEBITO" And extra.importe < 0) Then extra.importe *= -1

                ' Extras take the same sign rule as lines, applied to importe.
                .lst_FacturaExtra.Add(extra)
            Next

            .lst_Pago.Clear()

            For Each _pg As pago In factura.lst_Pago
                Dim pag As pago
                pag = _pg.Clone
                'Ajusto el signo del precio dependiendo si es Nota de CREDITO o DEBITO
                If (.tipo_factura = "NOTA DE CREDITO" And pag.importe > 0) Or _
                   (.tipo_factura = "NOTA DE DEBITO" And pag.importe < 0) Then pag.importe *= -1

                ' Payments take the same sign rule, so a credit note refunds and a debit note
                ' collects.
                .lst_Pago.Add(pag)
            Next

        End With
    End Sub

    ''' <summary>
    ''' Needs Factura.tipo_factura already set, normally by NotaFromFactura; with any other value
    ''' the line price is left as it is.
    ''' </summary>
    Public Sub AdecuarImporteLinea()
        With Me.Factura
            'Ajusto el signo del precio dependiendo si es Nota de CREDITO o DEBITO
            If (.tipo_factura = "NOTA DE CREDITO" And Me.FacturaLinea.precio > 0) Or _
               (.tipo_factura = "NOTA DE DEBITO" And Me.FacturaLinea.precio < 0) Then
                Me.FacturaLinea.precio *= -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same rule as AdecuarImporteLinea, for the Pago being edited.
    ''' </summary>
    Public Sub AdecuarImportePago()
        With Me.Factura
            'Ajusto el signo del precio dependiendo si es Nota de CREDITO o DEBITO
            If (.tipo_factura = "NOTA DE CREDITO" And Me.Pago.importe > 0) Or _
               (.tipo_factura = "NOTA DE DEBITO" And Me.Pago.importe < 0) Then
                Me.Pago.importe *= -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Row state "N" inserts the communication and then its line; "U" updates the communication and
    ''' then updates or inserts the line according to the line's own state; any other state writes
    ''' nothing.
    ''' </summary>
    Public Sub PersistirComunicacion()
        With Me.Factura.Comunicacion_linea
            If .Comunicacion.EstadoFila = "N" Then
                .Comunicacion.fecha_hora = FechaHora
                ' The communication is inserted first because its new id must be set on the line
                ' before the line is inserted, and the line id is then stored on the note.
                .comunicacion_id = .Comunicacion.Insert(getConn, gettrn)
                Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
            ElseIf .Comunicacion.EstadoFila = "U" Then
                .Comunicacion.Update(getConn, gettrn)
                If Me.Factura.Comunicacion_linea.EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                Else
                    Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
                End If
            End If
        End With
    End Sub

    Public Sub PersistirNotaCredDeb(credDebTipo As cred_deb_tipo)
        With Me.Factura
            ' The process text is the note type plus " VENTA", for example "NOTA DE CREDITO
            ' VENTA"; the comprobante reads like "Fc B 123".
            .Proceso = New proceso(.tipo_factura & " VENTA", "", Nothing, "")
            .Proceso.observacion = Me.Factura.observacion
            .Proceso.comprobante = "Fc " & .tipo & " " & .nro_factura
            .Proceso.fecha_operacion = .fecha

            'Venta
            .proceso_id = Me.Factura.Proceso.Insert(Me.getConn, Me.gettrn)

            ' The lines below take Me.Factura.id, read after this insert.
            .Insert(Me.getConn, Me.gettrn)

            For Each linea As factura_linea In .lst_FacturaLinea
                With linea
                    .factura_id = Me.Factura.id
                    ' Every line is written in pesos, whatever currency the source line had.
                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    .Insert(Me.getConn, Me.gettrn)

                    ' Only lines tied to a cheque (id above zero) produce a cheque movement.
                    If .Cheque_Movimiento.Cheque.id > 0 Then
                        With .Cheque_Movimiento
                            ' The string is the value that marks a cheque without a rejection
                            ' date; a cheque that already has one keeps it.
                            If .Cheque.rechazado = "1900-01-01 00:00:00" Then      'Si no fue rechazado, se debe retornar
                                .Cheque.rechazado = FechaHora
                                .Cheque.Update(Me.getConn, Me.gettrn)
                            End If

                            .cheque_id = .Cheque.id
                            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                            ' Latest movement of this cheque at the current branch. A cheque with
                            ' no movement there is marked as rejected at the supplier.
                            .Cheque.v_UltimoMovimientoSuc = .Cheque.lstChequeMovimiento.OrderByDescending(Function(x) x.fechahora).ToList.Find(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)

                            ' A latest movement here whose state has any effect other than
                            ' "INGRESO" also leads to the supplier-rejected state; AndAlso keeps
                            ' the null case from reaching Movimiento_estado.
                            If .Cheque.v_UltimoMovimientoSuc IsNot Nothing AndAlso .Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then
                                .movimiento_estado_id = movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER", "INGRESO")
                            Else
                                .movimiento_estado_id = movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")
                            End If

                            .fechahora = FechaHora
                            ' Links the movement to the note line just inserted, whose id is set
                            ' by that line's insert above.
                            .factura_linea_id = linea.id
                            .Insert(Me.getConn, Me.gettrn)
                        End With
                    End If
                End With
            Next

            'Los pagos se deben persistir antes que los asientos porque en los pagos se genera el
            '"pago_cuenta_banco_sucursal_cuenta_id" y éste movimiento no se tiene en cuenta
            'en el asiento. Con facturas que se cobran con un cheque de Banco Propio da error.
            PersistirPagos()

        End With

        ' Groups the payments' currencies by id and keeps the first of each group, so two peso
        ' payments and one dollar payment give two calls; a note without payments gets no journal
        ' entries at all.
        For Each _moneda As moneda In (From p As pago In Me.Factura.lst_Pago Select p.Forma_pago.Moneda).ToList.GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).Select(Function(a) a.Group.First).ToList
            NotaContable(_moneda, credDebTipo)
        Next

    End Sub

    ''' <summary>
    ''' Each payment is inserted with the note's id and process id, then its detail row is chosen by
    ''' substring: "tarjeta", "cheque" and "cta cte" in the payment form's name, then "vale" in its
    ''' type, tested in that order.
    ''' </summary>
    Private Sub PersistirPagos()
        With Me.Factura
            ' Card fee calculation messages are gathered here and shown at the end; they do not
            ' stop the save.
            Dim msg As String = ""
            Dim clsTarCalc As New ClsCalculos(ClsVariablesSesion.Instancia)

            For Each pag As pago In .lst_Pago
                pag.factura_id = .id
                pag.proceso_id = .proceso_id
                pag.Insert(Me.getConn, Me.gettrn)
                If pag.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    pag.PagoTarjeta.fecha = .fecha
                    pag.PagoTarjeta.pago_id = pag.id
                    pag.PagoTarjeta.vencimiento = pag.PagoTarjeta.FechadeCobro
                    pag.PagoTarjeta.Insert(Me.getConn, Me.gettrn)

                    ' When the batch names a posnet, its id is kept in the user settings.
                    If pag.PagoTarjeta.Lote_.posnet_id > 0 Then
                        My.Settings.idPosnet = pag.PagoTarjeta.Lote_.posnet_id
                        My.Settings.Save()
                    End If

                    Try
                        Dim m_msg As String = clsTarCalc.CalcularGastosCupon(pag.PagoTarjeta)
                        For Each _tarjeta_cupon_gastos As tarjeta_cupon_gastos In pag.PagoTarjeta.lst_TarjetaCuponGastos
                            ' A perception without an id is inserted first so the fee row can
                            ' store its id.
                            If _tarjeta_cupon_gastos.tarjeta_percepcion_id = 0 Then _tarjeta_cupon_gastos.tarjeta_percepcion_id = _tarjeta_cupon_gastos.Tarjeta_Percepcion.Insert(Me.getConn, Me.gettrn)
                            _tarjeta_cupon_gastos.Insert(Me.getConn, Me.gettrn)
                        Next

                        If m_msg.Trim <> "" Then msg &= m_msg & vbCrLf
                    Catch ex As Exception
                        Throw
                    End Try
                ElseIf pag.NombreFormaPago.ToLower.Contains("cheque") Then
                    ' The cheque is inserted as a new row, and its id goes on a movement in state
                    ' "INGRESO" for the current branch.
                    pag.ChequeMovimiento.cheque_id = pag.ChequeMovimiento.Cheque.Insert(Me.getConn, Me.gettrn)
                    pag.ChequeMovimiento.pago_id = pag.id
                    pag.ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    pag.ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    pag.ChequeMovimiento.fechahora = FechaHora
                    pag.ChequeMovimiento.Insert(Me.getConn, Me.gettrn)
                ElseIf pag.NombreFormaPago.ToLower.Contains("cta cte") Then
                    pag.PagoCtaCte.pago_id = pag.id
                    pag.PagoCtaCte.Insert(Me.getConn, Me.gettrn)
                ElseIf pag.Forma_pago.tipo.ToLower.Contains("vale") Then
                    'Lo adecuo antes de grabarlo
                    pag.PagoVale.pago_id = pag.id
                    pag.PagoVale.Insert(Me.getConn, Me.gettrn)
                    For Each vale As pago_vale_linea In pag.PagoVale.lstPagoValeLinea
                        vale.pago_vale_id = pag.PagoVale.id

                        vale.Insert(Me.getConn, Me.gettrn)
                    Next
                End If

                ' Each bill is inserted or updated, then gets a movement for this process and
                ' branch: "EGRESO" when the payment is change given back, "INGRESO" otherwise.
                For Each bil As billete In pag.v_lst_Billete
                    With bil
                        bil.InsertUpdate(Me.getConn, Me.gettrn)

                    End With

                    Dim bilMo As New billete_movimiento
                    If pag.vuelto = True Then
                        bilMo.tipo = "EGRESO"
                    Else
                        bilMo.tipo = "INGRESO"
                    End If
                    bilMo.proceso_id = .proceso_id
                    bilMo.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    bilMo.billete_id = bil.id

                    bilMo.Insert(Me.getConn, Me.gettrn)
                Next

                ' A bank account link is saved only when the payment names an account;
                ' NotaContable uses the same test to pick that account's ledger account.
                If pag.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    pag.PagoCuenta.pago_id = pag.id
                    pag.PagoCuenta.Insert(Me.getConn, Me.gettrn)
                End If
            Next

            ' Builds a header with the invoice number above the gathered messages, shown once as a
            ' warning.
            If msg.Trim <> "" Then msg = "** Errores de Cálculos de Cupones - Factura Nro " & .nro_factura & " **" & vbCrLf & vbCrLf & msg
            If msg.Trim <> "" Then MsgBox(msg, MsgBoxStyle.Exclamation)

        End With
    End Sub

    ''' <summary>
    ''' Builds the journal entries for one currency and posts them with AsientoContable: payments go
    ''' in the debit column, and IVA, luxury tax and line amounts in the credit column, each
    ''' converted from pesos with CotizarDePeso.
    ''' </summary>
    Public Sub NotaContable(M As moneda, credDebTipo As cred_deb_tipo)
        'cred_deb_tipo.id = 1 >> Es cuando se hace Nota de Crédito o Débito desde la Facturación.
        With Me.Factura
            Dim eqMon As moneda = M
            ' Each currency's entry takes every payment, whatever its currency, as it takes every
            ' line and tax, so that the entry balances.
            Dim pagos As List(Of pago) = .lst_Pago.ToList

            Dim lc As New libro_diario
            Dim lcCol As New List(Of libro_diario)

            Dim totDebe As Decimal = 0

            For Each pago As pago In pagos
                ' The payment's peso amount goes in the second constructor argument, the debit
                ' that is added to totDebe below.
                lc = New libro_diario(0, eqMon.CotizarDePeso(pago.ImportePesos), 0, Me.Factura.conciliado, Me.FechaHoy, Me.Factura.proceso_id, Me.Factura.entidad_id, eqMon.id, True, "", Nothing, Nothing)
                With lc
                    ' The ledger account is the bank account's when one is linked, otherwise the
                    ' payment form's; card payments replace it with the card's account just below.
                    If pago.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                        .cuenta_id = pago.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                    Else
                        .cuenta_id = pago.Forma_pago.cuenta_id
                    End If
                    .comprobante = Me.Factura.nro_factura
                    totDebe += .debe

                    If pago.Forma_pago.tipo = "TARJETA" Then
                        .cuenta_id = pago.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                        .vencimiento = pago.PagoTarjeta.FechadeCobro
                        lcCol.Add(lc)

                    ElseIf pago.Forma_pago.tipo = "CHEQUE TERCERO" OrElse pago.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Then
                        .vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                        ' This very object, not a clone, is added to lcCol, so once the entry is
                        ' posted its id can be read back through the cheque movement.
                        pago.ChequeMovimiento.LibroDiario = lc
                        lcCol.Add(lc)

                    ElseIf pago.Forma_pago.tipo.ToLower.Contains("vale") Then
                        ' One entry is cloned per voucher line with its own amount, installment
                        ' and due date; a voucher without lines adds no entry for that payment.
                        For Each vale As pago_vale_linea In pago.PagoVale.lstPagoValeLinea
                            .debe = eqMon.CotizarDePeso(vale.importe)
                            .cuota = vale.cuota
                            .cuotas = pago.PagoVale.cuotas
                            .vencimiento = vale.vencimiento

                            'Para que al registrar el Cobro lo haga a nombre de la Empresa, y no del Empleado
                            .entidad_id = pago.PagoVale.entidad_id

                            lcCol.Add(lc.Clone)
                        Next

                    ElseIf pago.Forma_pago.tipo = "CTA CTE" Then
                        ' Example: 3 installments give entries due on vencimiento, one month later
                        ' and two months later; the first uses PrimerCuota and the others
                        ' v_importe_cuota. Zero installments add nothing.
                        For i As Short = 1 To pago.PagoCtaCte.cuotas
                            .debe = eqMon.CotizarDePeso(pago.v_importe_cuota)
                            If i = 1 Then .debe = eqMon.CotizarDePeso(pago.PrimerCuota)
                            .cuota = i
                            .cuotas = pago.PagoCtaCte.cuotas
                            .vencimiento = pago.PagoCtaCte.vencimiento.AddMonths(i - 1)
                            lcCol.Add(lc.Clone)
                        Next

                    Else
                        lcCol.Add(lc)

                    End If

                End With
            Next

            ' Tax entries are made only for reconciled notes, and they are booked to the branch's
            ' entity rather than the customer.
            If .conciliado Then
                ' Lines are grouped by IVA rate, and each rate with a non-zero total gets one
                ' entry on that rate's IVA debit account; lines at two rates give two entries.
                For Each ivaNeto In (From l As factura_linea In .lst_FacturaLinea Group By l.iva Into Group).Select(Function(a) New With {.totiva = a.Group.Sum(Function(x) x.v_montoIvaPeso), a.Group.First.iva}).ToList
                    If ivaNeto.totiva <> 0 Then
                        lc = New libro_diario(0, 0, eqMon.CotizarDePeso(ivaNeto.totiva), Me.Factura.conciliado, Me.FechaHoy, Me.Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, eqMon.id, True, "", Nothing, Nothing)
                        lc.cuenta_id = impuesto.getCuentaId("IVA", "DEBITO", ivaNeto.iva)
                        lc.comprobante = .nro_factura
                        lcCol.Add(lc)
                    End If
                Next

                If .v_TotalSuntuario <> 0 Then
                    lc = New libro_diario(0, 0, eqMon.CotizarDePeso(.v_TotalSuntuario), Me.Factura.conciliado, Me.FechaHoy, Me.Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, eqMon.id, True, "", Nothing, Nothing)
                    lc.cuenta_id = impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0)
                    lc.comprobante = .nro_factura
                    lcCol.Add(lc)
                End If
            End If

            ' The credit account is chosen in this order: the line's service, its expense type,
            ' the note type's account when set, and else the income account of the product's
            ' category.
            For Each linea As factura_linea In .lst_FacturaLinea
                Dim ctaHaber As Integer = 0
                If linea.servicio_id > 0 Then
                    ctaHaber = linea.Servicio.cuenta_id
                ElseIf linea.gasto_tipo_id > 0 Then
                    ctaHaber = linea.Gasto_tipo.cuenta_id
                Else
                    If credDebTipo.cuenta_id > 0 Then
                        ctaHaber = credDebTipo.cuenta_id
                    Else
                        ctaHaber = linea.Producto_stk.Rubro.Cuenta.ingreso
                    End If
                End If
                ' The line amount is its subtotal minus its IVA; this entry is dated with the
                ' note's fecha, while the others use FechaHoy.
                lc = New libro_diario(ctaHaber, 0, eqMon.CotizarDePeso(linea.v_Subtotal - linea.v_montoIvaPeso), Me.Factura.conciliado, Me.Factura.fecha, .proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, eqMon.id, True, Me.Factura.nro_factura, Nothing, Nothing)

                ' For lines tied to a cheque, the entry is kept on the cheque movement and moved
                ' to the bank account of an own cheque, or to the account of the first third-party
                ' cheque payment form; if no such form exists the account is left as it was.
                If credDebTipo.id > 0 Then
                    If linea.Cheque_Movimiento.Cheque.id > 0 Then
                        'Esto se usará para la RECUPERACION DEL IVA PROPIO DE LOS CHEQUES QUE FUERON UTILIZADOS PARA COMPENSAR
                        linea.Cheque_Movimiento.LibroDiario = lc
                        If linea.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                            lc.cuenta_id = linea.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                        Else
                            Dim Formas = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" OrElse x.tipo = "E-CHEQ CHEQUE TERCERO")
                            If Formas IsNot Nothing Then
                                lc.cuenta_id = Formas.cuenta_id
                            End If
                        End If
                    End If
                End If

                lcCol.Add(lc)
            Next

            ' Every entry for this currency is posted together in the same transaction.
            libro_diario.AsientoContable(lcCol, Me.getConn, Me.gettrn)

            ' After posting, each cheque movement is saved again with the id of the entry object
            ' it kept earlier, for payments first and then for note lines.
            For Each pgChe In pagos.Where(Function(pg) pg.Forma_pago.tipo = "CHEQUE TERCERO" OrElse pg.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO").ToList
                pgChe.ChequeMovimiento.libro_diario_id = pgChe.ChequeMovimiento.LibroDiario.id
                pgChe.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next

            For Each linea As factura_linea In .lst_FacturaLinea.Where(Function(l) l.Cheque_Movimiento.Cheque.id > 0).ToList
                linea.Cheque_Movimiento.libro_diario_id = linea.Cheque_Movimiento.LibroDiario.id
                linea.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next

        End With
    End Sub

End Class
