' Builds a credit or debit note from an existing sales invoice and saves it with its payments,
' cheque movements and journal entry. NotaFromFactura copies the source invoice into Factura and
' sets the signs: credit-note amounts become negative and debit-note amounts positive.
' AdecuarImporteLinea and AdecuarImportePago apply the same sign rule to the single line or
' payment held in FacturaLinea and Pago. PersistirNotaCredDeb writes the process, invoice, lines
' and cheque movements, then calls PersistirPagos, then calls NotaContable once for each payment
' currency. All writes use getConn and gettrn, so they share one connection and transaction.
' Option Compare Text makes every = string test here case-insensitive, including the tipo_factura,
' tipo and EstadoFila checks.
Option Compare Text

Imports modEntities
Imports modEntities.ClsMain
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modEntities.ClsDatos
Imports modTarjeta
Imports modProduccion
Imports MySql.Data.MySqlClient

Imports Telerik.ReportViewer.WinForms

Imports modReportes
Imports modFiscal
Imports Telerik.Reporting.Processing

Imports System.Drawing.Printing
Imports modFunciones
Imports modStock
Imports modEcom
Imports modStock.ClsProducto

Public Class ClsNotaCreditoDebito
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Backing fields for the lazy properties below. Reading a property never yields Nothing, and
    ''' assigning Nothing makes the next read create a fresh empty entity.
    ''' </summary>
    Dim _Factura As modEntities.factura
    Dim _FacturaLinea As modEntities.factura_linea
    Dim _Pago As modEntities.pago

    Public Property Factura() As modEntities.factura
        Get
            If _Factura Is Nothing Then
                _Factura = New modEntities.factura
            End If
            Return _Factura
        End Get
        Set(value As modEntities.factura)
            _Factura = value
        End Set
    End Property

    Public Property FacturaLinea() As modEntities.factura_linea
        Get
            If _FacturaLinea Is Nothing Then
                _FacturaLinea = New modEntities.factura_linea
            End If
            Return _FacturaLinea
        End Get
        Set(value As modEntities.factura_linea)
            _FacturaLinea = value
        End Set
    End Property

    Public Property Pago() As modEntities.pago
        Get
            If _Pago Is Nothing Then
                _Pago = New modEntities.pago
            End If
            Return _Pago
        End Get
        Set(value As modEntities.pago)
            _Pago = value
        End Set
    End Property

    ''' <summary>
    ''' tipoNota is upper-cased into tipo_factura, so "credito" gives "NOTA DE CREDITO". Any text
    ''' that matches neither "NOTA DE CREDITO" nor "NOTA DE DEBITO" leaves every amount with its
    ''' original sign.
    ''' </summary>
    Public Sub NotaFromFactura(tipoNota As String, facturaOrigen As modEntities.factura, conciliado As Boolean)

        ' The invoice is cloned so the note can be changed without touching facturaOrigen. The
        ' three lists are then emptied and refilled with per-item clones taken from the source.
        Me.Factura = facturaOrigen.Clone
        With Me.Factura
            ' Type "T" becomes "B" on the note, and every other letter is kept.
            If .tipo = "T" Then .tipo = "B"
            .conciliado = conciliado
            .tipo_factura = "NOTA DE " + tipoNota.ToUpper
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            ' Marking the communication "U" makes PersistirComunicacion update the existing record
            ' instead of inserting one.
            .Comunicacion_linea.Comunicacion.EstadoFila = "U"

            .lst_FacturaLinea.Clear()
            For Each linea In facturaOrigen.lst_FacturaLinea
                Dim lin As modEntities.factura_linea = linea.Clone
                ' The discount is folded into the price before the sign rule runs. For example,
                ' precio 100 with Bonificacion 10 gives 90, which a credit note turns into -90.
                lin.precio -= lin.Bonificacion
                lin.bonificacion = 0
                ' Credit notes force negative amounts and debit notes force positive ones. A zero
                ' amount and an amount that already has the right sign stay unchanged, so -90 on a
                ' debit note becomes 90.
                If (.tipo_factura = "NOTA DE CREDITO" And lin.precio > 0) Or (.tipo_factura = "NOTA DE DEBITO" And lin.precio < 0) Then
                    lin.precio *= -1
                End If
                .lst_FacturaLinea.Add(lin)
            Next

            .lst_FacturaExtra.Clear()
            For Each ext In facturaOrigen.lst_FacturaExtra
                Dim extr As modEntities.factura_extra = ext.Clone
                ' Extras follow the same sign rule as lines, but no discount is applied to them.
                If (.tipo_factura = "NOTA DE CREDITO" And extr.importe > 0) Or (.tipo_factura = "NOTA DE DEBITO" And extr.importe < 0) Then
                    extr.importe *= -1
                End If
                .lst_FacturaExtra.Add(extr)
            Next

            .lst_Pago.Clear()
            For Each Pag In facturaOrigen.lst_Pago
                Dim pag_ As modEntities.pago = Pag.Clone()
                ' Payments follow the same sign rule, so the payment total has the same sign as
                ' the lines.
                If (.tipo_factura = "NOTA DE CREDITO" And pag_.importe > 0) Or (.tipo_factura = "NOTA DE DEBITO" And pag_.importe < 0) Then
                    pag_.importe *= -1
                End If
                .lst_Pago.Add(pag_)
            Next

        End With
    End Sub


    ''' <summary>
    ''' Use this for a line edited after NotaFromFactura has run. tipo_factura must already be set,
    ''' or the price keeps its sign.
    ''' </summary>
    Public Sub AdecuarImporteLinea()
        With Factura
            If (.tipo_factura = "NOTA DE CREDITO" And FacturaLinea.precio > 0) Or (.tipo_factura = "NOTA DE DEBITO" And FacturaLinea.precio < 0) Then
                FacturaLinea.precio *= -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Counterpart of AdecuarImporteLinea for the payment held in Pago.
    ''' </summary>
    Public Sub AdecuarImportePago()
        With Factura
            If (.tipo_factura = "NOTA DE CREDITO" And Pago.importe > 0) Or (.tipo_factura = "NOTA DE DEBITO" And Pago.importe < 0) Then
                Pago.importe *= -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' For state "N", the communication is inserted first because its new id is stored in
    ''' comunicacion_id before the line is inserted. For state "U", the communication is updated,
    ''' and the line is updated only if it is also "U"; otherwise a new line is inserted. Any other
    ''' state writes nothing.
    ''' </summary>
    Public Sub PersistirComunicacion()
        With Factura.Comunicacion_linea
            If .Comunicacion.EstadoFila = "N" Then
                ' The timestamp is set only when the communication is new, so an update keeps the
                ' stored time.
                .Comunicacion.fecha_hora = FechaHora
                .comunicacion_id = .Comunicacion.Insert(getConn, gettrn)
                Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
            ElseIf .Comunicacion.EstadoFila = "U" Then
                .Comunicacion.Update(getConn, gettrn)
                If Factura.Comunicacion_linea.EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                Else
                    Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The order of steps matters. The process is inserted first because the invoice needs
    ''' proceso_id, the invoice insert provides .id for the lines, and each line id is stored on its
    ''' cheque movement.
    ''' </summary>
    Public Sub PersistirNotaCredDeb(credDebTipo As cred_deb_tipo)
        With Me.Factura
            ' The process name is tipo_factura followed by " VENTA", for example "NOTA DE CREDITO
            ' VENTA".
            .Proceso = New proceso(.tipo_factura + " VENTA", "", Nothing, "")
            .Proceso.observacion = Me.Factura.observacion
            ' The voucher text is "Fc", the invoice letter and nro_factura, separated by spaces.
            .Proceso.comprobante = "Fc " + Factura.tipo + " " + Factura.nro_factura
            .Proceso.fecha_operacion = .fecha
            .proceso_id = .Proceso.Insert(getConn, gettrn)
            .Insert(getConn, gettrn)

            For Each lin In .lst_FacturaLinea

                lin.factura_id = .id
                ' Every line is saved with moneda_id 1, whatever currency the payments use.
                lin.moneda_id = 1
                lin.Insert(getConn, gettrn)

                ' Only lines that carry a saved cheque (id > 0) get a cheque movement.
                If lin.Cheque_Movimiento.Cheque.id > 0 Then
                    With lin.Cheque_Movimiento
                        ' The rejection date is stamped only while it still holds that placeholder
                        ' text, so a rejection date already recorded is kept.
                        If .Cheque.rechazado = "1900-01-01 00:00:00" Then
                            .Cheque.rechazado = FechaHora
                            .Cheque.Update(getConn, gettrn)
                        End If

                        .cheque_id = .Cheque.id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        ' Movements are sorted newest first, so Find returns the latest movement
                        ' at this branch, or Nothing if the branch has none.
                        lin.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc = lin.Cheque_Movimiento.Cheque.lstChequeMovimiento.OrderByDescending(Function(x) x.fechahora).ToList.Find(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
                        'poner el estado del mov segun tipo de nota debito/credito y segun si es efectivizado o no
                        If lin.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc IsNot Nothing AndAlso lin.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then
                            ' If the branch's last movement had an INGRESO effect, the cheque
                            ' returns to the portfolio to be handed back. Otherwise, including
                            ' when there is no movement, it is recorded as rejected to the
                            ' customer from the supplier, with a NEUTRO effect.
                            .movimiento_estado_id = movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER", "INGRESO")
                        Else
                            .movimiento_estado_id = movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")
                        End If

                        .fechahora = FechaHora
                        .factura_linea_id = lin.id
                        .Insert(getConn, gettrn)
                    End With
                End If
            Next

            ' Payments are saved after the invoice because each payment needs the invoice's .id
            ' and proceso_id.
            PersistirPagos()

        End With

        'crear asientos de items del detalle
        For Each monedaPago In (From mo In Factura.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList Group By id = mo.id Into Group).Select(Function(a) a.Group.First).ToList
            ' Currencies are grouped by id and the first moneda object of each group is kept, so
            ' the entry is posted once per distinct currency. A note with no payments posts no
            ' entry.
            NotaContable(monedaPago, credDebTipo)
        Next

    End Sub

    ''' <summary>
    ''' Each payment is inserted before its detail because the detail stores Pag.id. The branches
    ''' are tested in order (tarjeta, cheque, cta cte, vale) and the first match wins. The first
    ''' three match on NombreFormaPago, while vale matches on Forma_pago.tipo.
    ''' </summary>
    Private Sub PersistirPagos()
        With Me.Factura
            Dim errCuponCalculo As String = ""
            ' One calculator is shared by all card payments of the note.
            Dim _calculos As New ClsCalculos(ClsVariablesSesion.Instancia)
            For Each Pag In .lst_Pago
                Pag.factura_id = .id
                Pag.proceso_id = .proceso_id
                Pag.Insert(getConn, gettrn)

                If Pag.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    'tarjeta
                    Pag.PagoTarjeta.fecha = .fecha
                    Pag.PagoTarjeta.pago_id = Pag.id
                    ' The card coupon's due date is taken from its collection date.
                    Pag.PagoTarjeta.vencimiento = Pag.PagoTarjeta.FechadeCobro
                    Pag.PagoTarjeta.Insert(getConn, gettrn)

                    If Pag.PagoTarjeta.Lote_.posnet_id > 0 Then
                        ' The last POS terminal id used is saved to the application settings, so
                        ' it persists across runs.
                        My.Settings.idPosnet = Pag.PagoTarjeta.Lote_.posnet_id
                        My.Settings.Save()
                    End If

                    ' Failures while computing or saving card charges are passed on, so the
                    ' note is not saved without them.
                    Try 'CALCULO PERCEPCIONES
                        ' CalcularGastosCupon returns warning text rather than failing. Non-empty
                        ' warnings are collected and shown together once every payment is saved.
                        Dim allert As String = _calculos.CalcularGastosCupon(Pag.PagoTarjeta)
                        For Each tarjGasto In Pag.PagoTarjeta.lst_TarjetaCuponGastos
                            ' A perception with id 0 is inserted first, so the charge row points
                            ' to a saved perception.
                            If tarjGasto.tarjeta_percepcion_id = 0 Then
                                tarjGasto.tarjeta_percepcion_id = tarjGasto.Tarjeta_Percepcion.Insert(getConn, gettrn)
                            End If
                            tarjGasto.Insert(getConn, gettrn)
                        Next
                        If allert.Trim <> "" Then
                            errCuponCalculo &= allert + vbNewLine
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                ElseIf Pag.NombreFormaPago.ToLower.Contains("cheque") Then
                    'cheque
                    Pag.ChequeMovimiento.cheque_id = Pag.ChequeMovimiento.Cheque.Insert(getConn, gettrn)
                    ' The cheque was inserted just above to obtain cheque_id. Its movement is then
                    ' recorded as INGRESO at the current branch.
                    Pag.ChequeMovimiento.pago_id = Pag.id
                    Pag.ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    Pag.ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    Pag.ChequeMovimiento.fechahora = FechaHora
                    Pag.ChequeMovimiento.Insert(getConn, gettrn)
                ElseIf Pag.NombreFormaPago.ToLower.Contains("cta cte") Then
                    'cta cte
                    Pag.PagoCtaCte.pago_id = Pag.id
                    Pag.PagoCtaCte.Insert(getConn, gettrn)
                ElseIf Pag.Forma_pago.tipo.ToLower.Contains("vale") Then
                    'vales
                    Pag.PagoVale.pago_id = Pag.id
                    Pag.PagoVale.Insert(getConn, gettrn)
                    'vales_linea
                    For Each vll In Pag.PagoVale.lstPagoValeLinea
                        vll.pago_vale_id = Pag.PagoVale.id
                        vll.Insert(getConn, gettrn)
                    Next
                End If

                'actualizar billetes
                For Each Fd In Pag.v_lst_Billete

                    ' Each bill is saved or updated, and then one movement is written for it.
                    ' Change given back (vuelto) is an EGRESO, and anything else is an INGRESO.
                    Fd.InsertUpdate(getConn, gettrn)
                    Dim bilMov As New modEntities.billete_movimiento
                    If Pag.vuelto Then
                        bilMov.tipo = "EGRESO"
                    Else
                        bilMov.tipo = "INGRESO"
                    End If
                    bilMov.proceso_id = .proceso_id
                    bilMov.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    bilMov.billete_id = Fd.id
                    bilMov.Insert(getConn, gettrn)
                Next
                ' Bank-account detail is saved for any payment form, whenever an account id is
                ' set.
                If (Pag.PagoCuenta.banco_sucursal_cuenta_id > 0) Then
                    Pag.PagoCuenta.pago_id = Pag.id
                    Pag.PagoCuenta.Insert(getConn, gettrn)
                End If
            Next
            ' The warnings gathered from every card payment appear in one message, headed with the
            ' invoice number.
            If errCuponCalculo.Trim <> "" Then
                errCuponCalculo = "** Errores de Cálculos de Cupones - Factura Nro " + .nro_factura + " **" + vbNewLine + vbNewLine + errCuponCalculo
                MsgBox(errCuponCalculo, MsgBoxStyle.Exclamation)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds one list of journal lines and saves it as a single entry. Payments go on the debit
    ''' side, and IVA, luxury tax and invoice lines go on the other side. The entry ids are then
    ''' copied onto the related cheque movements.
    ''' </summary>
    Public Sub NotaContable(M As modEntities.moneda, credDebTipo As cred_deb_tipo)
        Dim ld As New modEntities.libro_diario
        Dim listLd As New List(Of modEntities.libro_diario)
        Dim total As Decimal = 0
        ' Every payment is included, whatever its currency, as every line and tax is, so that the
        ' entry balances.
        For Each pag In Factura.lst_Pago
            ' The second constructor amount is the one read back as debe: the payment's peso
            ' amount converted with M.CotizarDePeso.
            ld = New modEntities.libro_diario(0, M.CotizarDePeso(pag.ImportePesos), 0, Factura.conciliado, FechaHoy, Factura.proceso_id, Factura.entidad_id, M.id, True, "")
            With ld
                ' A bank account on the payment takes precedence over the payment form's account.
                ' Card payments then replace it with the card's account.
                If pag.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    .cuenta_id = pag.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                Else
                    .cuenta_id = pag.Forma_pago.cuenta_id
                End If
                .comprobante = Factura.nro_factura
                total += .debe
                If pag.Forma_pago.tipo = "TARJETA" Then
                    .cuenta_id = pag.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                    .vencimiento = pag.PagoTarjeta.FechadeCobro
                    listLd.Add(ld)
                ElseIf pag.Forma_pago.tipo = "CHEQUE TERCERO" Or pag.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Then
                    .vencimiento = pag.ChequeMovimiento.Cheque.vencimiento
                    ' The entry is kept on the cheque movement so that, after the entry is saved,
                    ' its id can be copied back in the loop near the end of this method.
                    pag.ChequeMovimiento.LibroDiario = ld
                    listLd.Add(ld)

                ElseIf pag.Forma_pago.tipo.ToLower.Contains("vale") Then
                    'tengo q crear tantos documentos como cuotas tenga el pago

                    For Each pvc In pag.PagoVale.lstPagoValeLinea
                        ' The same ld is modified for each voucher line, and a clone is added each
                        ' time. Three voucher lines give three entries, and the unmodified ld
                        ' itself is never added.
                        .debe = M.CotizarDePeso(pvc.importe)
                        .cuota = pvc.cuota
                        .cuotas = pag.PagoVale.cuotas
                        .vencimiento = pvc.vencimiento
                        .entidad_id = pag.PagoVale.entidad_id
                        listLd.Add(ld.Clone)
                    Next

                Else
                    If pag.Forma_pago.tipo = "CTA CTE" Then
                        Dim canCuot As Short = pag.PagoCtaCte.cuotas
                        ' For N installments the due dates are the vencimiento, one month later,
                        ' and so on up to N-1 months later. Installment 1 uses PrimerCuota and the
                        ' rest use v_importe_cuota. Zero installments add no entry.
                        For c As Short = 1 To canCuot
                            .debe = M.CotizarDePeso(pag.v_importe_cuota)
                            If c = 1 Then
                                .debe = M.CotizarDePeso(pag.PrimerCuota)
                            End If
                            .cuota = c
                            .cuotas = pag.PagoCtaCte.cuotas
                            .vencimiento = pag.PagoCtaCte.vencimiento.AddMonths(c - 1)
                            listLd.Add(ld.Clone)
                        Next

                    Else
                        listLd.Add(ld)
                    End If
                End If
            End With
        Next

        'IVA
        If Factura.conciliado Then
            ' Lines are grouped by IVA rate and v_montoIvaPeso is summed per rate, so each rate
            ' gives one tax line. Groups that total zero are skipped. Tax lines use the branch's
            ' entity, not the customer's.
            For Each ivaPes In (From l In Factura.lst_FacturaLinea Group By iva = l.iva Into Group).Select(Function(a) New With {.totiva = a.Group.Sum(Function(x) x.v_montoIvaPeso), .iva = a.Group.First.iva}).ToList
                If ivaPes.totiva <> 0 Then
                    ld = New modEntities.libro_diario(0, 0, M.CotizarDePeso(ivaPes.totiva), Factura.conciliado, FechaHoy, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True, "")
                    With ld
                        .cuenta_id = modEntities.impuesto.getCuentaId("IVA", "DEBITO", ivaPes.iva)
                        .comprobante = Factura.nro_factura
                        listLd.Add(ld)
                    End With
                End If
            Next
            ' The luxury tax is posted to its own account only when the invoice total for it is
            ' not zero.
            If Factura.v_TotalSuntuario <> 0 Then
                ld = New modEntities.libro_diario(0, 0, M.CotizarDePeso(Factura.v_TotalSuntuario), Factura.conciliado, FechaHoy, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True, "")
                With ld
                    .cuenta_id = modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0)
                    .comprobante = Factura.nro_factura
                    listLd.Add(ld)
                End With
            End If


        End If

        'AGREGAR el detalle de las lineas al network
        'los items de detallle de la fc pueden ser cheques - servicios
        For Each lin In Factura.lst_FacturaLinea
            ' Account precedence for a line is: the service account, then the expense-type
            ' account, then the account forced by credDebTipo, then the income account of the
            ' product's category.
            Dim cta_id_aux As Integer = 0
            If lin.servicio_id > 0 Then
                cta_id_aux = lin.Servicio.cuenta_id
            ElseIf lin.gasto_tipo_id > 0 Then
                cta_id_aux = lin.Gasto_tipo.cuenta_id
            ElseIf credDebTipo.cuenta_id > 0 Then 'lo forzo
                cta_id_aux = credDebTipo.cuenta_id
            Else
                cta_id_aux = lin.Producto_stk.Rubro.Cuenta.ingreso
            End If
            ' The amount is the line subtotal net of its IVA, because the IVA was posted
            ' separately above. These lines are dated with the invoice date, while the others use
            ' FechaHoy.
            ld = New modEntities.libro_diario(cta_id_aux, 0, M.CotizarDePeso(lin.v_Subtotal - lin.v_montoIvaPeso), Factura.conciliado, Factura.fecha, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True, Factura.nro_factura)
            If credDebTipo.id > 0 Then
                ' When a note type is given, cheque lines override the account. An own cheque uses
                ' its bank account's ledger account. A third-party cheque uses the account of the
                ' first payment form typed as a third-party cheque, or keeps the earlier account
                ' if none exists.
                If lin.Cheque_Movimiento.Cheque.id > 0 Then
                    lin.Cheque_Movimiento.LibroDiario = ld
                    If lin.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                        ld.cuenta_id = lin.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                    Else
                        Dim cta_cheq_ter As modEntities.forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" Or x.tipo = "E-CHEQ CHEQUE TERCERO")
                        If cta_cheq_ter IsNot Nothing Then
                            ld.cuenta_id = cta_cheq_ter.cuenta_id
                        End If
                    End If
                End If
            End If


            listLd.Add(ld)
        Next

        ' The two loops below read LibroDiario.id from the entries linked earlier, so they rely on
        ' these same objects after saving.
        libro_diario.AsientoContable(listLd, getConn, gettrn)

        For Each pag In (From x In Factura.lst_Pago Where x.Forma_pago.tipo = "CHEQUE TERCERO" Or x.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO").ToList
            ' Each third-party cheque payment stores the id of the journal line linked to it and
            ' is written again with that id.
            pag.ChequeMovimiento.libro_diario_id = pag.ChequeMovimiento.LibroDiario.id
            pag.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

        'para los items de detallle q son cheques
        For Each pag In (From x In Factura.lst_FacturaLinea Where x.Cheque_Movimiento.Cheque.id > 0).ToList
            ' Cheque lines of the invoice get the id of their journal line the same way.
            pag.Cheque_Movimiento.libro_diario_id = pag.Cheque_Movimiento.LibroDiario.id
            pag.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

    End Sub

End Class
