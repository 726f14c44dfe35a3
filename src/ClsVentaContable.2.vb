' Builds and saves the journal entries (libro_diario) for a sale document. VentaContable loads the
' invoice into shared fields and posts every payment first, which fills totalPagado, and derives
' proporcion from it. It then posts each line's revenue, taxes, discount or surcharge, cost of
' sale and interest, then the invoice-level taxes, saves the whole list with one
' AsientoContableTodo call, and finally links cheque movements to the saved entries. The Asentar
' helpers return nothing: they append to the shared lstDiario and reuse the shared Diario,
' Factura, totalPagado and proporcion, so they rely on VentaContable having reset and filled that
' state first. Option Compare Text makes the =, <> and Select Case string tests case-insensitive,
' but not String.Contains or the LINQ Contains calls.
Option Compare Text

Imports modEntities


''' <summary>
''' Only EntregarChequeContable is an instance member, and it uses the inherited getConn and gettrn.
''' Every shared member reaches the database through ClsVariablesSesion.Instancia, which the two
''' public shared entry points overwrite with the session they receive.
''' </summary>
Public Class ClsVentaContable
    Inherits ClsMain

#Region "Declaración de objetos a nivel global."

    ''' <summary>
    ''' Invoice being posted. It is shared, so it holds the last invoice passed to VentaContable
    ''' until the next call replaces it.
    ''' </summary>
    Private Shared _Factura As factura
    ''' <summary>
    ''' The getter creates an empty factura when the field is Nothing, so reading this property
    ''' never yields Nothing.
    ''' </summary>
    Private Shared Property Factura() As factura
        Get
            If _Factura Is Nothing Then
                _Factura = New factura
            End If
            Return _Factura
        End Get
        Set(ByVal value As factura)
            _Factura = value
        End Set
    End Property

    ''' <summary>
    ''' Optional original invoice, such as the one a credit note refers to. VentaContable assigns it
    ''' even when the argument is Nothing, and the getter then returns a fresh empty factura; that
    ''' is why the CTA CTE branch tests FacturaOrig.id rather than Nothing.
    ''' </summary>
    Private Shared _FacturaOrig As factura
    Private Shared Property FacturaOrig() As factura
        Get
            If _FacturaOrig Is Nothing Then
                _FacturaOrig = New factura
            End If
            Return _FacturaOrig
        End Get
        Set(ByVal value As factura)
            _FacturaOrig = value
        End Set
    End Property

    ''' <summary>
    ''' Scratch entry shared by all helpers. Each helper builds an entry here before adding it to
    ''' lstDiario, so after any helper returns it still points at the last entry that helper built.
    ''' </summary>
    Private Shared _Diario As libro_diario
    Private Shared Property Diario() As libro_diario
        Get
            If _Diario Is Nothing Then
                _Diario = New libro_diario
            End If
            Return _Diario
        End Get
        Set(ByVal value As libro_diario)
            _Diario = value
        End Set
    End Property

    Private Shared _CuentaServicio As cuenta
    <Obsolete("Ahora la contabilidad debe registrarse en la cuenta de los trabajo_precios")>
    Public Shared ReadOnly Property CuentaServicio() As cuenta
        Get
            ' Resolved once per process and kept in the shared field, so later parameter changes
            ' are not seen. If the parameter is not numeric or matches no account in
            ' ClsEnumerados, the empty cuenta created just above stays cached. Callers then read
            ' its default ingreso, acobrar and id, because the getter never returns Nothing.
            If _CuentaServicio Is Nothing Then
                _CuentaServicio = New cuenta
                Dim scuentaServicio As String = modEntities.parametro.GetValor("Cuenta de Servicios", 62100002, "Cuenta de movimiento para Mano de Obra de servicios.")
                If IsNumeric(scuentaServicio) Then
                    Dim cta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.Id = scuentaServicio)
                    If cta IsNot Nothing Then
                        _CuentaServicio = cta
                    End If
                End If
            End If
            Return _CuentaServicio
        End Get
    End Property

    Private Shared _CuentaMateriales As cuenta
    Public Shared ReadOnly Property CuentaMateriales() As cuenta
        Get
            If _CuentaMateriales Is Nothing Then
                _CuentaMateriales = New cuenta
                ' Same lazy, cached pattern as the other account properties. Its ingreso account
                ' receives the workshop-material revenue of order lines, and its acobrar and id
                ' accounts carry the material cost pair in AsentarCostoDeVenta.
                Dim scuentaMateriales As String = modEntities.parametro.GetValor("Cuenta de Materiales", 62100001, "Cuenta de movimiento para Materiales de servicios.")
                If IsNumeric(scuentaMateriales) Then
                    Dim cta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.Id = scuentaMateriales)
                    If cta IsNot Nothing Then
                        _CuentaMateriales = cta
                    End If
                End If
            End If
            Return _CuentaMateriales
        End Get
    End Property

    Private Shared _CuentaBonificacion As cuenta
    <Obsolete("No usar más, ahora las cuentas están en la promocion.")>
    Public Shared ReadOnly Property CuentaBonificacion() As cuenta
        Get
            If _CuentaBonificacion Is Nothing Then
                _CuentaBonificacion = New cuenta
                Dim sCuentaBonificacion As String = modEntities.parametro.GetValor("CUENTA BONIFICACION VENTA", False)
                If IsNumeric(sCuentaBonificacion) Then
                    Dim cta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.Id = sCuentaBonificacion)
                    If cta IsNot Nothing Then
                        _CuentaBonificacion = cta
                    End If
                End If
            End If
            Return _CuentaBonificacion
        End Get
    End Property

    Private Shared _CuentaRecargo As cuenta
    <Obsolete("No usar más, ahora las cuentas están en la promocion.")>
    Public Shared ReadOnly Property CuentaRecargo() As cuenta
        Get
            If _CuentaRecargo Is Nothing Then
                _CuentaRecargo = New cuenta
                Dim sCuentaRecargo As String = modEntities.parametro.GetValor("CUENTA RECARGO VENTA", False)
                If IsNumeric(sCuentaRecargo) Then
                    Dim cta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.Id = sCuentaRecargo)
                    If cta IsNot Nothing Then
                        _CuentaRecargo = cta
                    End If
                End If
            End If
            Return _CuentaRecargo
        End Get
    End Property

    Private Shared _lstServicioSenia As List(Of servicio)
    Public Shared ReadOnly Property lstServicioSenia() As List(Of servicio)
        Get
            ' Deposit services are taken first from every cached service whose vEsTipo("SENIA") is
            ' true. Only when none exist does the single service named by the "SERVICIO SENA"
            ' parameter get used, and only if that parameter is numeric and matches a service. The
            ' list is cached and may stay empty, which AsentarVenta turns into an exception.
            If _lstServicioSenia Is Nothing Then
                _lstServicioSenia = New List(Of servicio)
                Dim lsta = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vEsTipo("SENIA"))
                If lsta IsNot Nothing AndAlso lsta.Count > 0 Then
                    _lstServicioSenia = lsta
                Else
                    Dim sServicioSenia As String = modEntities.parametro.GetValor("SERVICIO SENA", False)
                    If IsNumeric(sServicioSenia) Then
                        Dim src As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.Id = sServicioSenia)
                        If src IsNot Nothing Then
                            _lstServicioSenia.Add(src)
                        End If
                    End If
                End If
            End If
            Return _lstServicioSenia
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read from the cached list. Distinct removes repeated ids, and the result
    ''' is what AsentarVenta checks a line's servicio_id against.
    ''' </summary>
    Public Shared ReadOnly Property lstServicioSeniaIds() As List(Of Integer)
        Get
            Return lstServicioSenia.Select(Function(x) x.id).Distinct.ToList
        End Get
    End Property

    Public Shared ReadOnly Property lstServicioSeniaCuentaIds() As List(Of Integer)
        Get
            Return lstServicioSenia.Select(Function(x) x.cuenta_id).Distinct.ToList
        End Get
    End Property

    Private Shared _CuentaServicioParcial As cuenta
    Public Shared ReadOnly Property CuentaServicioParcial() As cuenta
        Get
            ' An id of 0 means the parameter was missing, was not numeric or matched no account.
            ' The deposit branch of AsentarVenta throws in that case instead of posting to account
            ' 0.
            If _CuentaServicioParcial Is Nothing Then
                _CuentaServicioParcial = New cuenta
                Dim sCuentaServicioParcial As String = modEntities.parametro.GetValor("CUENTA SERVICIO PARCIAL", False)
                If IsNumeric(sCuentaServicioParcial) Then
                    Dim cta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.Id = sCuentaServicioParcial)
                    If cta IsNot Nothing Then
                        _CuentaServicioParcial = cta
                    End If
                End If
            End If
            Return _CuentaServicioParcial
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Collects every entry produced during one VentaContable run. VentaContable sets it to Nothing
    ''' at the start, so the getter hands the first helper a new empty list and entries from a
    ''' previous invoice never carry over.
    ''' </summary>
    Private Shared _lstDiario As List(Of libro_diario)
    Private Shared Property lstDiario() As List(Of libro_diario)
        Get
            If _lstDiario Is Nothing Then
                _lstDiario = New List(Of libro_diario)
            End If
            Return _lstDiario
        End Get
        Set(ByVal value As List(Of libro_diario))
            _lstDiario = value
        End Set
    End Property

    ''' <summary>
    ''' Crea los movimientos contables de la factura.
    ''' </summary>
    Public Shared Sub VentaContable(ByVal unaFactura As factura, ByVal M As moneda, ClsVarSes As ClsVariablesSesion, Optional ByVal FactOriginal As factura = Nothing)
        ' The session instance is a shared singleton. Every helper and libro_diario call below
        ' takes its connection and transaction from it, so it must be set before anything else
        ' runs.
        ClsVariablesSesion.Instancia = ClsVarSes '' ojo, no hay clon, pero como es una variable en la que se puede asignar otro valor, a la vuelta lo seteo
        Factura = unaFactura
        FacturaOrig = FactOriginal
        lstDiario = Nothing
        ' Every libro_diario built below receives Factura.nro_factura as its comprobante argument.
        ' Swapping in the accounting voucher number therefore stamps all entries with it. There is
        ' no Try/Finally, so the real number is put back only when every step succeeds.
        Dim nroRealFact As String = unaFactura.nro_factura '' temporalmente cambia el nro de factura por el nro de comprobante contable creado en cada pago
        Factura.nro_factura = Factura.vNroComprobanteContable

        ' Reset because AsentarPago only adds to it. Without the reset, the payments of the
        ' previous invoice would inflate proporcion.
        totalPagado = 0

        '' 07/02/2022 - Control de créditos a favor!: ver que el importe + el descubierto del crédito no supere el tope exceptuado
        If M.id = 1 Then ControlarCreditoAFavor()

        '' A partir del 02OCT2019 - Insertamos primero el asiento los pagos, porque puede influir en conciliación de la cta cte
        For Each pago As pago In Factura.lst_Pago
            ' Payments are posted before the lines because the credit-balance queries in
            ' AsentarPagoCF read lstDiario. totalPagado must also be complete before proporcion is
            ' computed.
            AsentarPagoCF(pago, M)

            '' 29MAY2019 - Para que no aparezcan asientos faltantes en el informe "Asientos faltantes"
            For Each asi As libro_diario In lstDiario.FindAll(Function(x) String.IsNullOrWhiteSpace(x.getAdicional("pago_id")))
                ' Earlier payments' entries already carry a pago_id, so only the entries this
                ' payment just added are untagged and get its id. A payment split across branches
                ' has all of its pieces tagged with the same id.
                asi.setAdicional("pago_id", System.Convert.ToDecimal(pago.id))
            Next
        Next

        '' 25jul18 - Caso ECobro, total cobrado <> Factura.v_TotalFactura. Tot Cobrado / Tot Fact = proporcion
        '' Para corregir los totales de ingreso, costo y cta acobrar en la factura
        proporcion = 1
        ' Scales line amounts to what was actually collected. For example, if 900 is paid against
        ' a 1000 invoice, proporcion is 0.9 and every amount multiplied by proporcion below is
        ' booked at 90%. If the total rounds to 0, proporcion stays 1 and the division is skipped.
        If System.Math.Round(Factura.v_TotalFactura, 2) <> 0 Then proporcion = M.Cotizar(totalPagado) / M.Cotizar(Factura.v_TotalFactura)

        ' Receives the lines whose interest is not card interest. AsentarInteres fills it and
        ' AsentarIntereses posts them after the loop.
        Dim lstFlCtaCte As New List(Of factura_linea)
        For Each fl As factura_linea In Factura.lst_FacturaLinea
            ' The order matters only for AsentarBonificacionRecargo, which posts the order-line
            ' promotions through AsentarBonifOrdenTrabajo before computing the line's own bonus.
            ' The other helpers each add independent entries for the same line.
            AsentarVenta(fl, M)
            AsentarImpuestos(fl, M)
            AsentarBonificacionRecargo(fl, M)
            AsentarCostoDeVenta(fl, M)
            AsentarInteres(fl, M, lstFlCtaCte)
            ' Payment entries already have pago_id, and earlier lines' entries already have
            ' factura_linea_id, so only this line's new entries are tagged. Entries added later by
            ' AsentarIntereses and AsentarFacturaImpuesto come after this loop and keep neither
            ' tag.
            For Each asi As libro_diario In lstDiario.FindAll(Function(x) String.IsNullOrWhiteSpace(x.getAdicional("pago_id")) And String.IsNullOrWhiteSpace(x.getAdicional("factura_linea_id")))
                asi.setAdicional("factura_linea_id", System.Convert.ToDecimal(fl.id))
            Next
        Next
        ' Runs once for all collected lines, so interest is grouped by IVA rate across the whole
        ' invoice rather than posted line by line.
        AsentarIntereses(lstFlCtaCte, M)

        AsentarFacturaImpuesto(M)

        ' para asignar el campo comprobante de los asientos de interés
        If Factura.getAdicional("tipo") IsNot Nothing AndAlso Factura.getAdicional("tipo") = "INTERES MORA" Then
            ' For late-payment interest invoices, each entry tagged with a numeric pago_id copies
            ' the voucher and installment data stored in that payment's additional fields. Entries
            ' without a tag, or whose payment is not found, are left unchanged.
            For Each l As libro_diario In lstDiario
                If l.getAdicional("pago_id") IsNot Nothing And IsNumeric(l.getAdicional("pago_id")) Then
                    Dim pg As pago = Factura.lst_Pago.Find(Function(x) x.id = l.getAdicional("pago_id"))
                    If pg IsNot Nothing Then
                        l.comprobante = pg.getAdicional("comprobante")
                        l.cuota = pg.getAdicional("cuota")
                        l.cuotas = pg.getAdicional("nro_cuota")
                    End If
                End If
            Next
        End If


        ' All entries are saved in one call inside the session transaction, so a failure here
        ' leaves nothing partly written by this method.
        libro_diario.AsientoContableTodo(lstDiario, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

        ' Must run after the save, because it copies the ids that the saved entries now carry into
        ' the cheque movements.
        InsertarMovimientosCheques()

        Factura.nro_factura = nroRealFact

    End Sub

    ''' <summary>
    ''' Only logs. When an advance is used beyond the available balance, the sale still goes ahead
    ''' and a "EXCEDE CREDITO A FAVOR" row is inserted in the same transaction. It returns early for
    ''' a missing client, a client id of 0 or less, or no qualifying payments.
    ''' </summary>
    Private Shared Sub ControlarCreditoAFavor()
        If Factura Is Nothing OrElse Factura.Cliente Is Nothing OrElse Factura.Cliente.id <= 0 Then Exit Sub
        ' Qualifying payments are positive-amount payments whose method is of type ANTICIPO and
        ' applies to clients. Trim and ToUpper keep the test independent of stored spacing and
        ' case, since String.Contains ignores Option Compare Text.
        Dim lstPgSaldo As List(Of pago) = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago IsNot Nothing AndAlso x.Forma_pago.tipo.Trim.ToUpper = "ANTICIPO" AndAlso x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.importe > 0)
        If Not lstPgSaldo.Any Then Exit Sub
        ' The balance is checked across the branches of the current branch's group, not only the
        ' current branch.
        Dim lstSucIds As List(Of Integer) = ClsEnumerados.Instancia.lstSucursalesEnMiGrupo.Select(Function(x) x.id).ToList

        ' Payments are grouped by the account of their payment method, so two payment lines
        ' drawing on the same advance account are summed and checked against one balance.
        For Each sp In lstPgSaldo.GroupBy(Function(p) p.Forma_pago.cuenta_id, Function(p) p, Function(ctaId, a) New With {ctaId, .Grupo = a}).Select(Function(a) New With {.cuenta_id = a.ctaId, .consumido = a.Grupo.Sum(Function(x) x.importe), .nombre = a.Grupo.First.Forma_pago.nombre}).ToList

            Dim saldoFavorDisponible As Decimal = libro_diario.getCreditoAFavorDisponible(ClsVariablesSesion.Instancia.getConn, sp.cuenta_id, Factura.Cliente.id, Nothing, lstSucIds)
            ' Both sides are rounded to 2 decimals first. For example, 500 consumed against 450
            ' available logs an excess of 50, while 450.004 against 450 is treated as equal and
            ' logs nothing.
            If System.Math.Round(saldoFavorDisponible, 2) < System.Math.Round(sp.consumido, 2) Then
                Dim sMens As String = String.Format("Factura {0} - Cliente {1} (id {2}): se aplicaron {3:c} de {4} teniendo {5:c} disponible. Exceso {6:c}.", Factura.nro_factura, Factura.Cliente.ApeyNom, Factura.Cliente.id, System.Math.Round(sp.consumido, 2), sp.nombre, System.Math.Round(saldoFavorDisponible, 2), System.Math.Round(sp.consumido - saldoFavorDisponible, 2))
                Dim oLog As New log("EXCEDE CREDITO A FAVOR", "factura", Factura.id, sMens)
                oLog.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A credit-balance payment on a VENTA or NOTA DE DEBITO is split across branches when the
    ''' current branch's balance cannot cover it. Every other payment goes straight to AsentarPago
    ''' at the invoice's own branch.
    ''' </summary>
    Private Shared Sub AsentarPagoCF(ByVal p As pago, ByVal M As moneda)
        '  07-02-22 ahora se asienta parcialmente con las cuentas de cada sucursal EXCEPTO si es VENTA/NOTA DEBITO y usa Credito a Favor

        '' Antes de 07-02-22: Es la grabación de los movimientos en la cta principal, de la forma de pago,
        '' porque no puede haber sido entregado un crédito a favor de otra sucursal.
        Dim cfb As forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.nombre.ToUpper.Contains("CREDITO A FAVOR"))
        ' The array Contains uses ordinary string equality, so tipo_factura must match in case
        ' exactly. Option Compare Text does not apply to this test.
        If New String() {"VENTA", "NOTA DE DEBITO"}.Contains(p.Factura.tipo_factura) AndAlso cfb IsNot Nothing AndAlso p.forma_pago_id = cfb.id Then
            ' Entries already built in another currency are handed to the balance query, so
            ' balances take into account what this run has already added.
            Dim registrosContables As List(Of libro_diario) = lstDiario.FindAll(Function(x) x.moneda_id <> M.id).ToList
            Dim saldoCuenta As Decimal = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Date.MinValue, False, p.Factura.entidad_id, True, Nothing, registrosContables)
            Dim saldoFavorReal As Decimal = saldoCuenta * -1
            Dim saldoCuentaCons As Decimal = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Date.MinValue, False, p.Factura.entidad_id, False, Nothing, registrosContables)
            Dim saldoFavorCons As Decimal = saldoCuentaCons * -1
            ' Credit balances show as negative account balances, hence the negation. The two
            ' queries differ only in the boolean argument, and their negated results are added to
            ' give the total available.
            Dim saldoFavorDisponible As Decimal = (saldoFavorReal + saldoFavorCons)
            ' Example: a payment of 1000 with only 600 available at this branch walks the
            ' branches. The current branch comes first and the rest of the company's branches
            ' follow in list order, taking from each until nothing is missing.
            If saldoFavorDisponible < p.ImportePesos Then   ' aplicar el crédito a favor de todas las sucursales
                Dim faltante As Decimal = p.ImportePesos
                Dim sIds As New List(Of Integer)
                Dim sucs As New List(Of sucursal)
                sucs.Add(ClsVariablesSesion.Instancia.Sucursal)
                sucs.AddRange(ClsVariablesSesion.Instancia.Empresa.Sucursales.FindAll(Function(x) x.id <> ClsVariablesSesion.Instancia.Sucursal.id).ToList)
                For Each suc As sucursal In sucs
                    sIds.Add(suc.id)
                    If faltante > 0 Then
                        ' sIds holds only the branch being visited, because it is cleared at the
                        ' end of each pass. Each query therefore returns that branch's balance
                        ' alone.
                        saldoCuenta = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Date.MinValue, False, p.Factura.entidad_id, True, sIds, registrosContables)
                        saldoFavorReal = saldoCuenta * -1
                        If saldoFavorReal > 0 Then
                            ' Takes the smaller of the missing amount and the branch's balance.
                            ' For example, with 1000 missing and 400 available it books 400 and
                            ' 600 remains; with 300 missing and 500 available it books 300.
                            If saldoFavorReal > faltante Then
                                p.importe = faltante
                            Else
                                p.importe = saldoFavorReal
                            End If
                            ' p.importe is overwritten before each posting and a clone is passed,
                            ' so each piece is a separate payment object. After the loop the
                            ' original payment holds the last piece's amount.
                            AsentarPago(p.Clone, M, suc.id)
                            ' Subtracting the full balance can take faltante below zero when the
                            ' branch had more than was missing, which ends both the second query
                            ' and the remaining branches.
                            faltante -= saldoFavorReal
                        End If
                        If faltante > 0 Then
                            saldoCuentaCons = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Date.MinValue, False, p.Factura.entidad_id, False, sIds, registrosContables)
                            saldoFavorCons = saldoCuentaCons * -1
                            If saldoFavorCons > 0 Then
                                If saldoFavorCons > faltante Then
                                    p.importe = faltante
                                Else
                                    p.importe = saldoFavorCons
                                End If
                                AsentarPago(p.Clone, M, suc.id)
                                faltante -= saldoFavorCons
                            End If
                        End If
                    End If
                    sIds.Clear()
                Next
            Else
                ' The current branch alone covers the payment, so it is posted once with that
                ' branch's id.
                AsentarPago(p, M, ClsVariablesSesion.Instancia.Sucursal.id)
            End If
        Else
            ' No branch is passed, so AsentarPago uses the invoice's branch.
            AsentarPago(p, M)
        End If
    End Sub

    ''' <summary>
    ''' Sum of the debits of the payment entries, read by VentaContable to compute proporcion.
    ''' </summary>
    Private Shared totalPagado As Decimal = 0
    ''' <summary>
    ''' Ratio of collected to invoiced amount that scales the line, tax, bonus and interest amounts.
    ''' VentaContable sets it after the payments are posted.
    ''' </summary>
    Private Shared proporcion As Decimal = 1

    ''' <summary>
    ''' Builds a debit entry for the payment method's account and then specializes it by payment
    ''' type. Some types add Diario itself, others add clones made while changing Diario between
    ''' clones. sucursalId 0 means the invoice's branch.
    ''' </summary>
    Private Shared Sub AsentarPago(ByVal p As pago, ByVal M As moneda, Optional ByVal sucursalId As Integer = 0)
        If sucursalId = 0 Then
            Diario = New libro_diario(p.Forma_pago.cuenta_id, M.CotizarDePeso(p.v_total), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
        Else
            Diario = New libro_diario(p.Forma_pago.cuenta_id, M.CotizarDePeso(p.v_total), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, sucursalId, Factura.vRealAdic, Factura.nro_factura)
        End If
        With Diario
            ' Read right after construction, so it counts the converted p.v_total even for types
            ' below that change the debit per installment or voucher line.
            totalPagado += .debe '' para el caso VEncomiendas, choque y ECobro

            If p.Factura.nro_factura <> "" Then .comprobante = p.Factura.vNroComprobanteContable

            ' A payment with a bank account moves the debit to that bank account's ledger account
            ' and uses the movement date as the due date. A pending transfer instead needs the
            ' account's acobrar set, and throws otherwise.
            If p.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                If p.Forma_pago.tipo = "TRANSFERENCIA A RENDIR" Then
                    If p.PagoCuenta.Banco_sucursal_cuenta.Cuenta.acobrar <> Nothing Then
                        .cuenta_id = p.PagoCuenta.Banco_sucursal_cuenta.Cuenta.acobrar
                        .vencimiento = p.PagoCuenta.fechahora
                    Else
                        Throw New Exception("Falta configurar la Cuenta 'A Cobrar', en la cuenta elegida.")
                    End If
                Else
                    .cuenta_id = p.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                    .vencimiento = p.PagoCuenta.fechahora
                End If
            End If
            ' ToUpper plus Option Compare Text makes the match case-insensitive. Unknown types
            ' fall to Case Else and keep the payment-method account.
            Select Case p.Forma_pago.tipo.ToUpper
                Case "TARJETA"
                    .cuenta_id = p.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                    .vencimiento = p.PagoTarjeta.FechadeCobro
                    .comprobante = p.PagoTarjeta.v_cuponLote
                    lstDiario.Add(Diario)
                Case "CHEQUE TERCERO"
                    .vencimiento = p.ChequeMovimiento.Cheque.vencimiento
                    .comprobante = p.ChequeMovimiento.Cheque.nro_cheque
                    lstDiario.Add(Diario)

                    ' The cheque movement keeps the same instance that is saved, so
                    ' InsertarMovimientosCheques can read the id it gets when saved.
                    p.ChequeMovimiento.LibroDiario = Diario
                Case "E-CHEQ CHEQUE TERCERO"
                    .vencimiento = p.ChequeMovimiento.Cheque.vencimiento
                    .comprobante = p.ChequeMovimiento.Cheque.nro_cheque
                    lstDiario.Add(Diario)

                    p.ChequeMovimiento.LibroDiario = Diario

                Case "VALE"
                    ' Each voucher line splits into a net part on the current account and a
                    ' commission part on the agreement's account. For example, 1000 with a 3%
                    ' commission gives 970 and 30. Diario itself is never added here; only clones
                    ' are, so each snapshot keeps its own values.
                    For Each pvl As pago_vale_linea In p.PagoVale.lstPagoValeLinea
                        .debe = M.CotizarDePeso(pvl.importe * (100 - pvl.Pago_vale.Convenio.comision) / 100)
                        .entidad_id = p.PagoVale.entidad_id
                        .vencimiento = pvl.vencimiento
                        .comprobante = pvl.nro_comprobante
                        .cuota = pvl.cuota
                        .cuotas = p.PagoVale.cuotas
                        lstDiario.Add(Diario.Clone())
                        '' Si la comisión <> 0, genera dos asientos. Sino, sólo el primero.
                        Dim DiarioClon As libro_diario = Diario.Clone()
                        DiarioClon.debe = M.CotizarDePeso(pvl.importe * pvl.Pago_vale.Convenio.comision / 100)
                        DiarioClon.cuenta_id = pvl.Pago_vale.Convenio.cuenta_id
                        'Se asignan las coorespondientes
                        If pvl.Pago_vale.Convenio.centro_costo_id > 0 Then DiarioClon.entidad_id = pvl.Pago_vale.Convenio.centro_costo_id
                        lstDiario.Add(DiarioClon)
                    Next

                Case "CTA CTE"
                    ' lgc enables reversing only the pending installments of the original
                    ' current-account debt, and only for credit notes with the parameter set to
                    ' "1". chkNc turns it off when a saved original invoice had no CTA CTE
                    ' payment.
                    Dim lgc As Boolean = False
                    Dim chkNc As Boolean = True
                    If Factura.tipo_factura = "NOTA DE CREDITO" Then
                        lgc = (parametro.GetValor("NC REVIERTE CTA CTE", "0", "1= Hace el asiento contable de una NC con la nueva lógica, donde sólo se revierte la parte pendiente de la Cta Cte. 0=Funciona como siempre, creando nuevos registros de Cta Cte que deben vincularse luego con un recibo.", , "CONTABLE") = "1")

                        If FacturaOrig IsNot Nothing AndAlso FacturaOrig.id <> Nothing Then
                            ''' Si tiene mas tipos de pago ctacte no compensa
                            If Not FacturaOrig.lst_Pago.Exists(Function(x) x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE") Then chkNc = False
                        End If

                    End If

                    If lgc AndAlso chkNc Then
                        ' The first line that credits a line of another invoice identifies the
                        ' invoice whose installments are reversed. If no line does, nothing is
                        ' posted for this payment.
                        Dim fl As factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.CredDeb.factura_linea_id > 0)
                        If fl IsNot Nothing Then
                            Dim nvasFctCtaCte As factura = fl.CredDeb.Factura_linea.Factura
                            ' Ids already present in this run and in the invoice's process are
                            ' passed to the installment query, so entries belonging to this run or
                            ' process are kept apart from the pending installments it returns.
                            Dim nvoaCtaCte As List(Of Integer) = lstDiario.Select(Function(x) x.id).ToList
                            Dim pPr As New proceso()
                            pPr.FillByproceso(Factura.Proceso.id, ClsVariablesSesion.Instancia.getConn)
                            nvoaCtaCte.AddRange(pPr.lstLibroDiario.Select(Function(x) x.id).ToList)
                            Dim nvosRgCta As List(Of libro_diario) = libro_diario.FillListByCuotasCliente(ClsVariablesSesion.Instancia.getConn, nvasFctCtaCte.entidad_id, nvoaCtaCte, True, nvasFctCtaCte.vNroComprobanteContable, Nothing, nvasFctCtaCte.conciliado, Nothing, Nothing, 0, False, nvasFctCtaCte.reg_real)
                            ' Unless the parameter is "1", installments booked on any financing
                            ' plan's interest account are dropped, so the credit note does not
                            ' reverse interest.
                            If parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", String.Empty, , "CONTABLE,VENTA") <> "1" Then
                                Dim ctacf As List(Of Integer) = modEntities.ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.cuenta_interes_id > 0).Select(Function(x) x.cuenta_interes_id).ToList()
                                nvosRgCta = nvosRgCta.FindAll(Function(x) Not ctacf.Contains(x.cuenta_id))
                            End If
                            ' Both ratios scale each pending installment so that the credits add
                            ' up to the payment. For example, 600 financed on the note, 1200
                            ' pending, and a 300 payment give 0.5 and 0.5, and a 400 installment
                            ' is credited 400 × 0.5 × 0.5 = 100. The 1200 pending yield 300 in
                            ' total.
                            Dim totalFinanciadoPosible As Decimal = System.Math.Round(Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.vAdicImporteFinanciado), 2)
                            Dim totalFinanciadoDiarios As Decimal = nvosRgCta.Sum(Function(x) x.v_Importe) * -1
                            Dim proporcionFinanciado As Decimal = 0

                            If totalFinanciadoDiarios <> 0 Then proporcionFinanciado = totalFinanciadoPosible / totalFinanciadoDiarios

                            Dim porcionDePago As Decimal = 0
                            If totalFinanciadoPosible <> 0 Then porcionDePago = p.importe / totalFinanciadoPosible

                            For Each rcta As libro_diario In nvosRgCta
                                ' Resetting the id makes the loaded installment save as a new
                                ' entry rather than overwrite the original. Its currency and
                                ' process are replaced with those of this run.
                                rcta.id = 0
                                Dim impCuota As Decimal = M.CotizarDePeso(rcta.v_ImportePeso)
                                rcta.moneda_id = M.id
                                rcta.Moneda = M
                                rcta.debe = 0
                                rcta.haber = proporcionFinanciado * impCuota * porcionDePago
                                rcta.proceso_id = Diario.proceso_id
                                lstDiario.Add(rcta)
                            Next
                        End If
                    Else
                        ' Plans are sorted by installment count and the first one not below the
                        ' payment's count is taken. For example, with plans of 3, 6 and 12 and a
                        ' 4-installment payment, the 6 plan is used. With 13 installments none
                        ' matches, and interest stays on the payment method's account.
                        Dim pfin As planes_financiacion =
                            ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x) x.cuota).ToList.Find(Function(x) x.forma_pago_id = p.forma_pago_id AndAlso x.cuota >= p.PagoCtaCte.cuotas)
                        Dim cuentaInteres As cuenta = p.Forma_pago.Cuenta
                        If pfin IsNot Nothing AndAlso pfin.cuenta_interes_id > 0 Then
                            cuentaInteres = pfin.CuentaInteres
                        End If
                        ' One debit per installment, each due one month after the previous one.
                        ' The account and Cuenta are reset on each pass because the interest clone
                        ' below changes them on the shared Diario.
                        For ncuota As Integer = 1 To p.PagoCtaCte.cuotas
                            .cuenta_id = p.Forma_pago.cuenta_id
                            .Cuenta = Nothing
                            .haber = 0
                            ' Rounded to 2 decimals away from zero, so 100.005 becomes 100.01 and
                            ' not the banker's 100.00. The first installment is replaced by
                            ' pago_ctacte.PrimerCuota over the full converted amount and the
                            ' installment count.
                            .debe = System.Math.Round(M.CotizarDePeso(p.v_importeCuotaSinInteres), 2, MidpointRounding.AwayFromZero)
                            If ncuota = 1 Then
                                .debe = pago_ctacte.PrimerCuota(M.CotizarDePeso(p.ImportePesos), p.PagoCtaCte.cuotas, M)
                            End If
                            .vencimiento = p.PagoCtaCte.vencimiento.AddMonths(ncuota - 1)
                            .cuota = ncuota
                            .cuotas = p.PagoCtaCte.cuotas
                            lstDiario.Add(Diario.Clone())
                            ' A surcharge adds a second debit per installment on the interest
                            ' account chosen above. The first installment's interest also goes
                            ' through PrimerCuota, rounded the same way.
                            If p.recargo > 0 Then
                                Dim debeInteres As Decimal = p.vRecargoCuota
                                If ncuota = 1 Then debeInteres = System.Math.Round(pago_ctacte.PrimerCuota(p.vRecargoPesos, p.PagoCtaCte.cuotas, M), 2, MidpointRounding.AwayFromZero)
                                .debe = debeInteres
                                .haber = 0
                                .cuenta_id = cuentaInteres.id
                                .Cuenta = Nothing
                                lstDiario.Add(Diario.Clone())
                            End If
                        Next

                    End If
                ' Retention payments post to the retention's own account, with its number and date
                ' as voucher and due date.
                Case "RETENCION"
                    .cuenta_id = p.PagoRetencion.Retencion.cuenta_id
                    .comprobante = p.PagoRetencion.nro_retencion
                    .vencimiento = p.PagoRetencion.fecha
                    lstDiario.Add(Diario)

                Case Else
                    lstDiario.Add(Diario)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Posts the revenue credit for one line. Only the first branch that matches the line's ids is
    ''' used, in the order stock product, product, work price, workshop order, service, expense
    ''' type, so a line with both producto_stk_id and servicio_id books on the stock product's
    ''' account.
    ''' </summary>
    Private Shared Sub AsentarVenta(ByVal fl As factura_linea, ByVal M As moneda)
        ' Net of IVA, luxury tax and interest, then scaled. For example, a 1210 subtotal with 210
        ' IVA and proporcion 0.9 gives (1210 − 210) × 0.9 = 900 before conversion.
        Dim iImporteAcostar As Decimal = M.CotizarDePeso((fl.v_SubtotalSinBonificacion - fl.v_montoIvaPeso - fl.v_montoSuntuarioPeso - fl.vInteresPeso) * proporcion)
        Dim importeAcostarSinBonificacion As Decimal
        If fl.producto_stk_id > 0 Then
            Diario = New libro_diario(fl.Producto_stk.Rubro.Cuenta.ingreso, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.producto_id > 0 Then
            Diario = New libro_diario(fl.Producto.Rubro.Cuenta.ingreso, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.trabajo_precio_id > 0 Then
            Diario = New libro_diario(fl.TrabajoPrecio.Cuenta.ingreso, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.orden_id > 0 And fl.servicio_id = 0 And fl.promocion_linea_id = 0 Then '' 05 nov 19
            AsentarVentaOrdenCompostura(iImporteAcostar, fl, M)
        ElseIf fl.servicio_id > 0 Then
            ' A deposit line is either a deposit service itself, or a service without its own
            ' account whose credited line was a deposit. Configuration is validated before any
            ' entry is built, so a missing setup throws instead of posting partly.
            If lstServicioSeniaIds.Contains(fl.servicio_id) OrElse (fl.Servicio.cuenta_id = 0 And lstServicioSeniaIds.Contains(fl.CredDeb.Factura_linea.servicio_id)) Then
                If lstServicioSenia.Count = 0 Then Throw New Exception("No se encuentra definido el parámetro de Servicio de Seña.")
                If lstServicioSenia.Exists(Function(x) x.Cuenta.ingreso = 0) Then
                    Throw New Exception("No se encuentra definida la cuenta de INGRESO para la cuenta " & String.Join(", ", lstServicioSenia.FindAll(Function(x) x.Cuenta.ingreso = 0).Select(Function(x) x.cuenta_id)) & " (Servicio de Seña)")
                End If

                If CuentaServicioParcial.id = 0 Then Throw New Exception("No se encuentra definido el parámetro de Cuenta de Servicio Parcial.")

                '' de la cuenta del servicio
                Diario = New libro_diario(fl.Servicio.Cuenta.ingreso, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                ' The deposit posting has three entries: revenue on the service's income account,
                ' a credit of the full subtotal on the service's own account, and a matching debit
                ' on the partial-service account.
                lstDiario.Add(Diario)
                '' el total sin financiación, pero de la suc de origen, a la cta del servicio de la sucursal receptora
                importeAcostarSinBonificacion = M.CotizarDePeso(fl.v_SubtotalSinBonificacion)
                ' The pair goes to the branch that originally took the deposit when the line knows
                ' it; otherwise it goes to the invoice's branch.
                If fl.vSucursalOrigenId > 0 Then
                    Diario = New libro_diario(fl.Servicio.cuenta_id, 0, importeAcostarSinBonificacion, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, fl.vSucursalOrigenId, Factura.vRealAdic, Factura.nro_factura)
                Else
                    Diario = New libro_diario(fl.Servicio.cuenta_id, 0, importeAcostarSinBonificacion, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                End If

                ' The voucher is set so this credit carries the same comprobante as the original
                ' deposit entry or invoice, where one is known.
                If fl.v_LibroDiario.id > 0 Then
                    '' Comprobante que corresponde al ESCENARIO 2 - ASIENTO ORIGINAL en el Diario de entrada de la seña.
                    Diario.comprobante = fl.v_LibroDiario.comprobante
                ElseIf lstServicioSeniaIds.Contains(fl.CredDeb.Factura_linea.servicio_id) Then
                    Diario.comprobante = fl.CredDeb.Factura_linea.Factura.nro_factura
                End If
                lstDiario.Add(Diario)

                '' como estará formado el asiento de entrada de la seña
                If fl.vSucursalOrigenId > 0 Then
                    Diario = New libro_diario(CuentaServicioParcial.id, importeAcostarSinBonificacion, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, fl.vSucursalOrigenId, Factura.vRealAdic, Factura.nro_factura)
                Else
                    Diario = New libro_diario(CuentaServicioParcial.id, importeAcostarSinBonificacion, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                End If
                lstDiario.Add(Diario)
            Else
                Dim cuentaImporte As Integer
                '' En la primera línea se cargaba la cuenta del precio del servicio. Ahora se registran como renglones de la factura
                If Not fl.Servicio.cuenta_id > 0 Then
                    ' With no account on the service, the account comes from the item of the
                    ' credited line. A cheque on the line uses the bank account for an own cheque,
                    ' or the account of the first third-party cheque payment method otherwise.
                    If fl.CredDeb.factura_linea_id > 0 Then
                        If fl.CredDeb.Factura_linea.producto_stk_id > 0 Then
                            cuentaImporte = fl.CredDeb.Factura_linea.Producto_stk.Rubro.Cuenta.ingreso
                        ElseIf fl.CredDeb.Factura_linea.producto_id > 0 Then
                            cuentaImporte = fl.CredDeb.Factura_linea.Producto.Rubro.Cuenta.ingreso
                        ElseIf fl.CredDeb.Factura_linea.servicio_id > 0 Then
                            cuentaImporte = fl.CredDeb.Factura_linea.Servicio.cuenta_id
                        ElseIf fl.CredDeb.Factura_linea.orden_id > 0 Then
                            cuentaImporte = CuentaServicio.ingreso
                        ElseIf fl.Cheque_Movimiento.Cheque.id > 0 Then
                            fl.Cheque_Movimiento.LibroDiario = Diario
                            If fl.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                                cuentaImporte = fl.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                            Else
                                Dim lstFps = ClsEnumerados.Instancia.Formas_Pago
                                Dim fpi As forma_pago = lstFps.Find(Function(x) x.tipo = "CHEQUE TERCERO" Or x.tipo = "E-CHEQ CHEQUE TERCERO")
                                If fpi IsNot Nothing Then cuentaImporte = fpi.cuenta_id
                            End If
                        End If
                    End If
                Else
                    cuentaImporte = fl.Servicio.cuenta_id
                End If
                ' An account still at 0 means no source applied, and posting stops here instead of
                ' booking to account 0.
                If Not cuentaImporte > 0 Then
                    Throw New Exception("El concepto " & fl.Servicio.descripcion & " no tiene una cuenta válida.")
                Else
                    Diario = New libro_diario(cuentaImporte, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    If fl.v_LibroDiario.id > 0 Then Diario.comprobante = fl.v_LibroDiario.comprobante

                    ' A line-level entity overrides the invoice's entity on this entry.
                    If fl.entidad_id <> 0 Then
                        Diario.entidad_id = fl.entidad_id
                    End If

                    lstDiario.Add(Diario)
                    ' Points the cheque movement at this entry, replacing any earlier assignment,
                    ' so InsertarMovimientosCheques copies this entry's id.
                    If fl.Cheque_Movimiento.Cheque.id > 0 Then
                        fl.Cheque_Movimiento.LibroDiario = Diario
                    End If
                End If

            End If
        ElseIf fl.gasto_tipo_id > 0 Then
            ' Expense-type lines credit the expense type's account with the same net amount.
            Diario = New libro_diario(fl.Gasto_tipo.cuenta_id, 0, iImporteAcostar, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        End If
    End Sub

    <Obsolete("Ya no se asienta acá y con esta cuenta, sino línea por línea ya sea con producto_stk_id>0 o con trabajo_precio_id>0")>
    Private Shared Sub AsentarVentaOrdenVehiculo(ByVal fl As factura_linea, ByVal M As moneda)
        For Each ord As orden_trabajo In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.anulado = "1900-01-01 00:00:00" And x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            Dim valor As Decimal = ord.vPrecioPactadoPesos * 100 / (100 + fl.iva + fl.suntuario)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                valor = valor * -1
            End If

            Diario = New libro_diario(CuentaServicio.ingreso, 0, valor, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, True, Factura.nro_factura)
            '' NOTA: ojo si el cliente es una Sociedad ?!?!?!?
            lstDiario.Add(Diario)
        Next
    End Sub

    ''' <summary>
    ''' Posts revenue per component of a workshop order, skipping components whose promotion is of
    ''' type ANULACION: findings, workshop materials, then each job. Each value is the component's
    ''' tax-inclusive price brought to net, and the amount passed in is not posted.
    ''' </summary>
    Private Shared Sub AsentarVentaOrdenCompostura(ByVal importe As Decimal, ByVal fl As factura_linea, ByVal M As moneda)
        'Busca las Fornituras
        For Each os As orden_producto_stk In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            ' Strips IVA and luxury tax from the agreed price. For example, 121 with 21% IVA and
            ' no luxury tax gives 121 × 100 / 121 = 100, and a credit note books −100.
            Dim valor As Decimal = os.precio_pactado * 100 / (100 + fl.iva + fl.suntuario)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                valor = valor * -1
            End If
            Diario = New libro_diario(os.Producto_stk.Rubro.Cuenta.ingreso, 0, valor, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            ' The component id is stored on the entry, so each entry can be traced back to its
            ' order item.
            Diario.setAdicional("orden_producto_stk_id", os.id)
            lstDiario.Add(Diario)
            '' Asentado el precio pactado de todas las fornituras del servicio UNA VEZ PARA CADA SERVICIO DE CADA ORDEN	
            importe -= valor
        Next
        'Se buscan los materiales
        For Each om As orden_material In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            ' Only materials belonging to the workshop are billed here, at their amount brought to
            ' net, on the cached materials income account.
            Dim valor As Decimal = om.importe * 100 / (100 + fl.iva + fl.suntuario)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                valor = valor * -1
            End If
            Diario = New libro_diario(CuentaMateriales.ingreso, 0, valor, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            Diario.setAdicional("orden_material_id", om.id)
            lstDiario.Add(Diario)
            '' Total Facturado - valor de las Fornituras - valor de los Materiales
            importe -= valor

        Next
        'Se busca el servicio
        For Each ots As orden_trabajo In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            ' Each job is credited to the income account of its work price.
            Dim valor As Decimal = ots.precio_pactado * 100 / (100 + fl.iva + fl.suntuario)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                valor = valor * -1
            End If
            Diario = New libro_diario(ots.Trabajo_precio.Cuenta.ingreso, 0, valor, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            Diario.setAdicional("orden_trabajo_id", ots.id)
            lstDiario.Add(Diario)
            importe -= valor
        Next
    End Sub

    ''' <summary>Contabiliza impuestos de la línea de la factura</summary>
    Private Shared Sub AsentarImpuestos(ByVal fl As factura_linea, ByVal M As moneda)
        ' No hace asientos de los impuestos si no se concilia azul
        If Factura.conciliado Then
            ' Lines that only reference an order take their taxes from the order's components. The
            ' other lines take IVA and luxury tax from the line itself, scaled by proporcion.
            If fl.orden_id > 0 And fl.servicio_id = 0 And fl.producto_id = 0 And fl.producto_stk_id = 0 And fl.trabajo_precio_id = 0 And fl.promocion_linea_id = 0 Then '' 02 dic 19
                AsentarImpuestosOrdenTrabajo(fl, M)
            Else
                Dim importeDebito As Decimal
                ' A zero rate posts nothing. A nonzero rate with no configured account throws,
                ' naming the line.
                If fl.iva <> 0 Then '' si la alícuota es 0 no hacer el impuesto
                    importeDebito = M.CotizarDePeso(fl.v_montoIvaPeso * proporcion)
                    Dim CuentaImpuesto As Integer = modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva)
                    If CuentaImpuesto = 0 Then
                        Throw New Exception(String.Format("No se encuentra configurado el impuesto IVA {0}% para la línea: {1} {2}.", fl.iva, fl.cod_bar, fl.descripcion))
                    End If
                    Diario = New libro_diario(CuentaImpuesto, 0, importeDebito, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                End If
                If fl.suntuario <> 0 Then
                    ' Luxury tax uses a single account looked up with rate zero, whatever the
                    ' line's rate.
                    Dim CuentaImpuesto As Integer = modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", Decimal.Zero)
                    If CuentaImpuesto = 0 Then
                        Throw New Exception(String.Format("No se encuentra configurado el impuesto SUNTUARIO {0}% para la línea: {1} {2}.", fl.suntuario, fl.cod_bar, fl.descripcion))
                    End If
                    Diario = New libro_diario(CuentaImpuesto, 0, M.CotizarDePeso(fl.v_montoSuntuarioPeso * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                End If
            End If
        End If
    End Sub

    ''' <summary>Contabiliza impuestos de la línea de la factura con orden de trabajo</summary>
    Private Shared Sub AsentarImpuestosOrdenTrabajo(ByVal fl As factura_linea, ByVal M As moneda)
        ''FORNITURA PRODUCTOS
        For Each ord As orden_producto_stk In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            Dim importeDebito As Decimal
            If fl.iva <> 0 Then '' si la alícuota es 0 no hacer el impuesto
                ' The tax share of a tax-inclusive amount. For example, a 121 subtotal with 21%
                ' IVA gives 121 × 21 / 121 = 21. Finding entries are always added, while material
                ' and job entries below are skipped when they come to zero.
                importeDebito = (ord.vSubTotal * fl.iva) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(importeDebito * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", ord.id)
                lstDiario.Add(Diario)
            End If
            If fl.suntuario <> 0 Then
                Dim ivaSuntuario As Decimal = (ord.vSubTotal * fl.suntuario) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", Decimal.Zero), 0, M.CotizarDePeso(ivaSuntuario * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", ord.id)
                lstDiario.Add(Diario)
            End If
        Next
        'Materiales Productos
        For Each ord As orden_material In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            Dim importeDebito As Decimal
            If fl.iva <> 0 Then '' si la alícuota es 0 no hacer el impuesto
                importeDebito = (ord.vSubTotal * fl.iva) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(importeDebito * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", ord.id)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
            End If
            If fl.suntuario <> 0 Then
                Dim ivaSuntuario As Decimal = (ord.vSubTotal * fl.suntuario) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", Decimal.Zero), 0, M.CotizarDePeso(ivaSuntuario * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", ord.id)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
            End If
        Next
        'Se busca el servicio
        For Each ord As orden_trabajo In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            Dim importeDebito As Decimal
            If fl.iva <> 0 Then '' si la alícuota es 0 no hacer el impuesto
                ' Jobs use vSubTotalPrecio, while findings and materials use vSubTotal.
                importeDebito = (ord.vSubTotalPrecio * fl.iva) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(importeDebito * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ord.id)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
            End If
            If fl.suntuario <> 0 Then
                Dim ivaSuntuario As Decimal
                ivaSuntuario = (ord.vSubTotalPrecio * fl.suntuario) / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", Decimal.Zero), 0, M.CotizarDePeso(ivaSuntuario * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ord.id)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Posts the invoice-level taxes as credits when the currency shares its base with currency 1.
    ''' VentaContable passes only M, so concilAzul is Nothing and the stored tax amount is used
    ''' unconverted.
    ''' </summary>
    Private Shared Sub AsentarFacturaImpuesto(ByVal M As moneda, Optional ByVal AsentarProveedor As Boolean = False, Optional concilAzul As Boolean? = Nothing, Optional ExcluirIva As Boolean = False, Optional ByVal fechaCotizacion As Date = Nothing)
        If M.TienenMismaBase(New moneda(1)) Then
            Dim importeHaber As Decimal
            For Each imp As factura_impuesto In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                Dim Cuenta_id As Integer = imp.Impuesto.cuenta_id
                importeHaber = 0
                If concilAzul Is Nothing Then
                    importeHaber = imp.importe
                Else
                    If fechaCotizacion = Nothing Then
                        ' IIf evaluates both branches, so the conversion runs even when M.id is 1,
                        ' although the unconverted amount is then used.
                        importeHaber = IIf(M.id = 1, imp.importe, M.CotizarDePeso(imp.importe))
                    Else
                        importeHaber = IIf(M.id = 1, imp.importe, M.CotizarDePesoAFecha(imp.importe, fechaCotizacion))
                    End If
                End If
                Diario = New libro_diario(Cuenta_id, 0, importeHaber, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.v_real, Factura.nro_factura)
                ' Zero-amount taxes are not posted. Only the posted entries get their
                ' factura_impuesto_id.
                If Not Diario.v_Importe = 0 Then
                    Diario.setAdicional("factura_impuesto_id", imp.id)
                    lstDiario.Add(Diario)
                End If
                If ExcluirIva Then Diario.Libro_Iva_Linea.excluir = True
            Next
        End If
    End Sub

    ''' <summary>Contabiliza bonificación/recargo de las líneas de la factura</summary>
    Private Shared Sub AsentarBonificacionRecargo(ByVal fl As factura_linea, ByVal M As moneda)

        Dim importeAntesBonificacion As Decimal = 0

        ' For order lines, the promotions of the order's components are posted first. Their
        ' returned total is taken off the line's own bonus, so the same discount is not booked
        ' twice. AsentarBonifOrdenTrabajo returns 0 when the line has a servicio_id.
        If fl.orden_id > 0 And fl.producto_id = 0 And fl.producto_stk_id = 0 And fl.trabajo_precio_id = 0 And fl.promocion_linea_id = 0 Then '' 02 dic 19 ... 04dic19: + and fl.promocion_linea_id = 0 
            importeAntesBonificacion = AsentarBonifOrdenTrabajo(fl, M)
        End If
        If fl.bonificacion <> 0 Then
            ' solo si la factura se concilia azul
            If Factura.conciliado And (fl.iva <> 0 Or fl.suntuario <> 0) Then
                ' si la alícuota es 0 no hacer el impuesto
                If Factura.conciliado Then
                    ' Reverses IVA on the bonus as a debit. For example, a 121 bonus with 21% IVA,
                    ' nothing already posted and proporcion 1 debits 21 to the IVA account.
                    Dim ivaBonificacion As Decimal = (fl.Moneda.Cotizar(fl.bonificacion) - importeAntesBonificacion) * fl.iva / (100 + fl.iva + fl.suntuario)
                    ' se obtiene el VAT de la bonificación
                    Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva), M.CotizarDePeso(ivaBonificacion * proporcion), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    If Not Diario.v_Importe = 0 Then lstDiario.Add(Diario)
                    If fl.suntuario <> 0 Then
                        Dim ivaSuntuario As Decimal = (fl.Moneda.Cotizar(fl.bonificacion) - importeAntesBonificacion) * fl.suntuario / (100 + fl.iva + fl.suntuario)
                        Diario = New libro_diario(modEntities.impuesto.getCuentaId("SUNTUARIO", "DEBITO", Decimal.Zero), M.CotizarDePeso(ivaSuntuario * proporcion), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                        If Not Diario.v_Importe = 0 Then lstDiario.Add(Diario)
                    End If

                End If
            End If
            If fl.promocion_linea_id > 0 Then '' 03 dic 19
                ' The line price gives the sign used to choose the account. A zero price falls
                ' back to −1 on a credit note and 1 otherwise, so the choice still works.
                Dim neto As Decimal = fl.precio
                If neto = 0 Then
                    If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        neto = -1
                    Else
                        neto = 1
                    End If
                End If
                ' The bonus net of its IVA and luxury tax, scaled and converted, minus what the
                ' order components already posted.
                Dim importe As Decimal = M.CotizarDePeso((fl.bonificacion - fl.v_iva_bonificacion - fl.v_suntuario_bonificacion) * proporcion)

                importe -= importeAntesBonificacion
                ' A positive bonus × sign goes to the promotion's discount account, and a negative
                ' one to its surcharge account. For example, bonus 50 at price 100 uses cuenta_id,
                ' bonus −50 uses cuenta_recargo_id, and bonus −50 at price −100 on a credit note
                ' uses cuenta_id.
                Dim cuenta As Object = IIf((fl.bonificacion * neto) > 0, fl.Promocion_linea.Promocion.cuenta_id, fl.Promocion_linea.Promocion.cuenta_recargo_id)
                Diario = New libro_diario(cuenta, importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
            End If
        End If
    End Sub

    ''' <summary>Contabiliza bonificación/recargo de las órdenes de la línea de la factura</summary>
    Private Shared Function AsentarBonifOrdenTrabajo(ByVal fl As factura_linea, ByVal M As moneda) As Decimal
        ' Returns the gross bonuses of NORMAL promotions, scaled by proporcion, so the caller can
        ' subtract them. The entries themselves use the bonus brought to net.
        Dim TotalBonificado As Decimal = 0
        Dim importe As Decimal
        If fl.orden_id > 0 And fl.servicio_id = 0 Then
            For Each ot As orden_trabajo In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.promocion_linea_cliente_id > 0 AndAlso x.PromocionLineaCliente.Promocion.tipo <> "ANULACION") '' se muestran s/n '' 02 dic 19
                'Companando con la factura de lote1 se ve que no se toma en cuenta el iva/suntuario hasta aqui.
                importe = M.CotizarDePeso(ot.bonificacion_cliente * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                ' Discount or surcharge account chosen by the sign of the net amount. A zero
                ' amount picks the surcharge account, and the entry is then filtered by the
                ' v_Importe check.
                Dim cuenta As Object = IIf(importe > 0, ot.PromocionLineaCliente.Promocion.cuenta_id, ot.PromocionLineaCliente.Promocion.cuenta_recargo_id)
                Diario = New libro_diario(cuenta, importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                If Not Diario.v_Importe = 0 Then
                    lstDiario.Add(Diario)
                End If
                ' Adds the gross bonus, not the net one posted. For example, a 121 client bonus
                ' with 21% IVA posts 100 but adds 121 here.
                If ot.PromocionLineaCliente.Promocion.tipo = "NORMAL" Then TotalBonificado += ot.bonificacion_cliente * proporcion
            Next
            ' Findings and materials are only included for orders without a vehicle. Materials
            ' owned by the client are excluded.
            If fl.Orden.vehiculo_id = 0 Then
                ''PRODUCTOS FORNITURA
                For Each osp As orden_producto_stk In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.promocion_linea_id > 0 AndAlso x.PromocionLinea.Promocion.tipo <> "ANULACION") '' se muestran s/n'' 02 dic 19
                    importe = M.CotizarDePeso(osp.bonificacion * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                    Dim cuenta As Object = IIf(importe > 0, osp.PromocionLinea.Promocion.cuenta_id, osp.PromocionLinea.Promocion.cuenta_recargo_id)
                    Diario = New libro_diario(cuenta, importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_producto_stk_id", osp.id)
                    If Not Diario.v_Importe = 0 Then
                        lstDiario.Add(Diario)
                    End If
                    If osp.PromocionLinea.Promocion.tipo = "NORMAL" Then TotalBonificado += (osp.bonificacion * proporcion)
                Next
                ''MATERIALES
                For Each osp As orden_material In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece <> "CLIENTE" And x.promocion_linea_id > 0 AndAlso x.PromocionLinea.Promocion.tipo <> "ANULACION") '' se muestran s/n '' 02 dic 19
                    importe = M.CotizarDePeso(osp.bonificacion * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                    Dim cuenta As Object = IIf(importe > 0, osp.PromocionLinea.Promocion.cuenta_id, osp.PromocionLinea.Promocion.cuenta_recargo_id)
                    Diario = New libro_diario(cuenta, importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_material_id", osp.id)
                    If Not Diario.v_Importe = 0 Then
                        lstDiario.Add(Diario)
                    End If
                    If osp.PromocionLinea.Promocion.tipo = "NORMAL" Then TotalBonificado += (osp.bonificacion * proporcion)
                Next
            End If
        End If
        ' Jobs are included whatever the vehicle. A line with a servicio_id or without an order
        ' returns 0.
        AsentarBonifOrdenTrabajo = TotalBonificado
    End Function

    ''' <summary>Contabiliza ingreso de mercadería de cada línea de la factura</summary>
    Private Shared Sub AsentarCostoDeVenta(ByVal fl As factura_linea, ByVal M As moneda)
        '' 03 Mar 2020: llegamos a 12 mil renglones en la factura. Todos de un cliente_proveedor y en el proceso ElegidosDePeriodo entran todos los renglones, comprobando (ahí) si están conciliados.
        '' Esto genera demasiado peso y la nomina se abre en 5 segundos, contra 1 cuando estaba esta condición agregada y son sólo 1000 filas en el proceso.
        '' Ver si esto también pasaría por el lado de las compras. Los conciliados son Proceso_ID = 0 (hay 2 o 3 Proceso_ID = 1). Se debería mejorar de todas maneras porque no se ven las ctas cbles. en la pantalla del proceso ElegidosDePeriodo
        If Factura.tipo_factura = "VENTA" And Factura.Proceso.proceso_id > 0 And Not Factura.conciliado Then Exit Sub
        ' Each branch posts a pair: a debit on the rubro account's acobrar and a credit on the
        ' cost-of-sales account, with the same cost. On a credit note the cost is negated, which
        ' reverses the pair.
        If fl.producto_stk_id > 0 Then ''  Producto tipo Stk
            'PRODUCTO_STK		COSTO CTA MERC. EN DEPOSITO		COMPRA DE MERCADERIA	 
            Dim costo As Decimal = M.CotizarDePeso(fl.Producto_stk.v_CostoVariable)
            ' A stock product with no variable cost falls back to its stored cost, which is taken
            ' as is, without currency conversion.
            If costo = 0 Then costo = fl.Producto_stk.costo ''' Devolución de Ventas de PStk no resueltas.
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                costo = costo * -1
            End If
            Diario = New libro_diario(fl.Producto_stk.Rubro.Cuenta.acobrar, costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
            'PRODUCTO_STK		COSTO VENTAS MERCADERIA VENDIDA		COSTO VENTAS MERCADERIA VENDIDA	 
            Diario = New libro_diario(fl.Producto_stk.Producto.Rubro.cuenta_id, 0, costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)

        ElseIf fl.producto_id > 0 And fl.servicio_id = 0 Then  ''  Producto tipo Mercadería
            ' Product cost is the gross unit cost times the quantity. It only applies when the
            ' line has no service.
            Dim costo As Decimal = M.CotizarDePeso(fl.Producto.vCostoBruto * fl.cantidad)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                costo = costo * -1
            End If
            'PRODUCTO COSTO CTA MERCADERIA	COMPRA DE MERCADERIA	 
            Diario = New libro_diario(fl.Producto.Rubro.Cuenta.acobrar, costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)

            'PRODUCTO COSTO DE VENTA	COSTO VENTAS MERCADERIA VENDIDA	COSTO VENTAS MERCADERIA VENDIDA	 
            Diario = New libro_diario(fl.Producto.Rubro.cuenta_id, 0, costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)

        ElseIf fl.trabajo_precio_id > 0 Then  ''  Servicios a orden términos contables igual que productos
            Dim costo As Decimal = M.CotizarDePeso(fl.TrabajoPrecio.v_costoPesos)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                costo = costo * -1
            End If
            'PRODUCTO COSTO CTA MERCADERIA	COMPRA DE MERCADERIA	 
            Diario = New libro_diario(fl.TrabajoPrecio.Cuenta.acobrar, costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)

            'PRODUCTO COSTO DE VENTA	COSTO VENTAS MERCADERIA VENDIDA	COSTO VENTAS MERCADERIA VENDIDA	 
            Diario = New libro_diario(fl.TrabajoPrecio.cuenta_id, 0, costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)

        ElseIf fl.orden_id > 0 And fl.servicio_id = 0 Then  ''  Servicios a orden
            ''SERVICIO A ORDEN COSTO DE VENTA DE PRODUCTOS  DESCRIPCION CTA. CTE.	HABER  MONTO CTA. CTE.
            Dim costo As Decimal

            ' Order cost is computed and adjusted below, but the entries come from each finding,
            ' material and job separately.
            costo = M.CotizarDePeso(fl.Orden.v_costoConTalleres)

            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then costo = costo * -1

            'Se busca las fornituras de la orden del servicio
            For Each ods As orden_producto_stk In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA")
                Dim costosFornituras As Decimal
                costosFornituras = M.CotizarDePeso(ods.Producto_stk.v_CostoVariable)
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    costosFornituras = costosFornituras * -1
                End If
                'SERVICIO A ORDEN COSTO DE VENTA DE FORNITURAS COSTO CTA. MERCADERIA	
                Diario = New libro_diario(ods.Producto_stk.Rubro.Cuenta.acobrar, costosFornituras, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", ods.id)
                lstDiario.Add(Diario)
                'SERVICIO A ORDEN COSTO DE VENTA DE FORNITURAS COSTO VENTAS DE MERCADERIA VENDIDA	
                Diario = New libro_diario(ods.Producto_stk.Producto.Rubro.cuenta_id, 0, costosFornituras, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", ods.id)
                lstDiario.Add(Diario)

            Next

            ' Only workshop materials carry cost. Each one moves its cost between the materials
            ' account's acobrar and the materials account itself.
            For Each om As orden_material In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER")
                Dim costosMateriales As Decimal
                costosMateriales = M.CotizarDePeso(om.v_costo)
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    costosMateriales = costosMateriales * -1
                End If

                'SERVICIO A ORDEN COSTO DE VENTA DE MATERIALES COSTO CTA. MATERIALES	
                Diario = New libro_diario(CuentaMateriales.acobrar, costosMateriales, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", om.id)
                lstDiario.Add(Diario)

                Diario = New libro_diario(CuentaMateriales.id, 0, costosMateriales, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", om.id)
                lstDiario.Add(Diario)
                ' correccion de conciliacion
                costo = costo - costosMateriales
                ' In currency 1, an extra pair moves om.cantidad between the same two accounts
                ' under the material's own currency id. The clones inherit the other fields of the
                ' previous entry.
                If M.id = 1 Then
                    Diario = Diario.Clone
                    Diario.cuenta_id = CuentaMateriales.acobrar
                    Diario.debe = om.cantidad
                    Diario.haber = 0
                    Diario.moneda_id = om.Material.moneda_id
                    lstDiario.Add(Diario)

                    Diario = Diario.Clone
                    Diario.cuenta_id = CuentaMateriales.id
                    Diario.debe = 0
                    Diario.haber = om.cantidad
                    lstDiario.Add(Diario)
                End If

            Next

            ''SERVICIO A ORDEN COSTO DE VENTA DE SERVICIOS COSTO CTA. MERCADERIA	COSTO VENTAS DE MERCADERIA VENDIDA

            For Each ot As orden_trabajo In fl.Orden.lst_OrdenTrabajo
                ' Jobs whose work price has no account use the cached CuentaServicio. Unlike the
                ' revenue side, no job is filtered out by promotion type here.
                Dim ctaServicio As cuenta = ot.Trabajo_precio.Cuenta
                If ot.Trabajo_precio.cuenta_id = 0 Then
                    ctaServicio = CuentaServicio
                End If
                Dim valor As Decimal = M.CotizarDePeso(ot.vSubTotalCosto)
                Diario = New libro_diario(ctaServicio.acobrar, valor, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                lstDiario.Add(Diario)
                Diario = New libro_diario(ctaServicio.id, 0, valor, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                lstDiario.Add(Diario)
            Next
        End If
    End Sub

    ''' <summary>Contabiliza intereses de las líneas de la factura y mete en la lista lstFlCtaCte los que hay que contabilizar en cta cte.</summary>
    Private Shared Sub AsentarInteres(ByVal fl As factura_linea, ByVal M As moneda, ByRef lstFlCtaCte As List(Of factura_linea))
        ' Card interest is posted at once, net of IVA, with its IVA entry. Any other nonzero
        ' interest is deferred to AsentarIntereses through lstFlCtaCte. Zero interest posts
        ' nothing.
        If fl.interes <> 0 Then
            'INTERESES SERVICIO DE INTERESES TARJ		SERVICIOS DE INTERES	fl.interes 
            'Controlar si es Mora (lista lstFlCtaCte) o Tarjeta
            Dim bTarjeta As Boolean = True
            ' Trim and ToUpper make the test tolerate spacing and case in the stored service type.
            If fl.servicio_id > 0 AndAlso fl.Servicio.tipo.Trim.ToUpper = "INTERES TARJETA" Then
                Dim importeTarjeta As Decimal = M.CotizarDePeso((fl.vInteresPeso - fl.vMontoIvaInteresPeso) * proporcion)
                Diario = New libro_diario(fl.Servicio.Cuenta.id, 0, importeTarjeta, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            Else ' asume que son intereses de cta cte.
                bTarjeta = False
                ' The list is the caller's, so adding to it is visible back in VentaContable.
                ' ByRef is not needed for that.
                lstFlCtaCte.Add(fl)
            End If

            If bTarjeta Then
                'IVA SUNTUARIO	IVA	fl.iva%/fl.suntuario%
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(fl.vMontoIvaInteresPeso * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            End If
        End If
    End Sub

    ''' <summary>Contabiliza intereses de cta cte. Incluye el iva</summary>
    Private Shared Sub AsentarIntereses(ByVal lstFlCtaCte As List(Of factura_linea), ByVal M As moneda)
        ' Credit notes take every CTA CTE payment. Other documents only take CTA CTE payments with
        ' a surcharge.
        Dim lstFctPgCta As New List(Of pago)
        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            lstFctPgCta = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo.Trim.ToUpper = "CTA CTE")
        Else
            lstFctPgCta = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo.Trim.ToUpper = "CTA CTE" And x.recargo > 0)
        End If
        For Each pc As pago In lstFctPgCta
            Dim sCuenta As cuenta = pc.Forma_pago.Cuenta
            ' Same plan choice as AsentarPago: the smallest plan for this payment method with at
            ' least as many installments. It supplies the interest account when it has one.
            Dim pfin As planes_financiacion =
                    ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x As planes_financiacion) x.cuota).ToList.
                                            Find(Function(x) x.forma_pago_id = pc.forma_pago_id AndAlso x.cuota >= pc.PagoCtaCte.Cuotas) '' ordenado x cuota ascendente, toma el 1ro que sea mayor o igual al nro dado.
            If pfin IsNot Nothing Then
                If pfin.cuenta_interes_id > 0 Then sCuenta = pfin.CuentaInteres
            End If

            ' Deferred interest lines are grouped by IVA rate. Each rate gets one IVA entry and
            ' its net interest is spread over the installments. The grouping runs inside the
            ' payment loop, so each qualifying payment books the full grouped interest of all
            ' lines.
            For Each f In lstFlCtaCte.Where(Function(fl) fl.interes <> 0).GroupBy(Function(fl) fl.iva, Function(iva, a) New With {iva, .Group = a}).Select(Function(a) New With {a.iva, .interesPeso = a.Group.Sum(Function(x) x.vInteresPeso), .ivaInteresPeso = a.Group.Sum(Function(x) x.vMontoIvaInteresPeso)}).ToList
                Diario = New libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", f.iva), 0, M.CotizarDePeso(f.ivaInteresPeso * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
                For cuota As Integer = 1 To pc.PagoCtaCte.cuotas
                    ' Example: 121 interest containing 21 IVA over 3 installments, proporcion 1,
                    ' gives an IVA entry of 21 and three entries of 33.333… due at the due date
                    ' and the two following months. With 0 installments only the IVA entry is
                    ' posted.
                    Dim diarioInteresSinIva As Decimal = M.CotizarDePeso(((f.interesPeso - f.ivaInteresPeso) / pc.PagoCtaCte.cuotas) * proporcion)
                    Diario = New libro_diario(sCuenta.ingreso, 0, diarioInteresSinIva, Factura.conciliado, pc.PagoCtaCte.vencimiento.AddMonths(cuota - 1), Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                Next
            Next
        Next
    End Sub

    ''' <summary>Inserta los movimientos de cheques para los pagos y para las líneas de la factura</summary>
    Private Shared Sub InsertarMovimientosCheques()
        ' Third-party and e-cheque payments copy the id of the entry AsentarPago stored on their
        ' movement, and save within the session transaction.
        For Each pagoCheque As pago In Factura.lst_Pago.Where(Function(pg) pg.Forma_pago.tipo = "CHEQUE TERCERO" Or pg.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO").ToList  ' v que se inserte antes del diario
            pagoCheque.ChequeMovimiento.libro_diario_id = pagoCheque.ChequeMovimiento.LibroDiario.id
            pagoCheque.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next
        ' Lines carrying a cheque get the same treatment, using the entry AsentarVenta assigned.
        For Each fl As factura_linea In Factura.lst_FacturaLinea.Where(Function(l) l.Cheque_Movimiento.Cheque.id > 0).ToList  ' v que se inserte antes del diario
            fl.Cheque_Movimiento.libro_diario_id = fl.Cheque_Movimiento.LibroDiario.id  ' 30-03-21. Parece que ya está seteado el LIbroDiario.ID antes.
            fl.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next
    End Sub

    ''' <summary>Asiento contable de la devolución del cheque</summary>
    Public Sub EntregarChequeContable(ByVal cm As cheque_movimiento, ByVal Cliente As cliente)
        Dim kcm As cheque_movimiento = cm
        Dim ckt As Integer

        ' The movement before the cheque's latest one is found by sorting descending by time and
        ' taking the first strictly earlier one. Its entry's account is where the cheque was held,
        ' and the return is booked against that account.
        Dim ktsCm As cheque_movimiento = kcm.Cheque.lstChequeMovimiento.OrderByDescending(Function(mov) mov.fechahora).Where(Function(mov) mov.fechahora < kcm.Cheque.vUltimoMovimiento.fechahora).FirstOrDefault
        If ktsCm Is Nothing Then Throw New Exception("No se encontró el movimiento anterior del cheque. Consulte con el administrador del sistema.")  ''' MEJOR NO EJECUTAR NADA
        ckt = ktsCm.LibroDiario.cuenta_id

        If ckt > 0 Then ' y todos los datos ok
            Dim odiar As New List(Of libro_diario)
            ' The process name comes from the type of a cheque-related service on that account, or
            ' defaults to "DEVOLUCION CHEQUE" when none exists.
            Dim servDevolucion As servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.cuenta_id = ckt And x.tipo.ToUpper.Contains("CHEQUE"))
            Dim servNombre As String = "DEVOLUCION CHEQUE"
            If servDevolucion IsNot Nothing Then servNombre = servDevolucion.tipo
            Dim prc As New proceso(servNombre, cm.Cheque.nro_cheque, kcm.fechahora, "")
            prc.Insert(Me.getConn, Me.gettrn)

            Dim kia As libro_diario
            Dim ooFp As forma_pago
            ' Debit on the previous holding account for the cheque amount, dated today, in
            ' currency 1.
            kia = New libro_diario(ckt, kcm.Cheque.importe, 0, kcm.Cheque.vConciliado, FechaHoy, prc.id, Cliente.id, 1, True, kcm.Cheque.nro_cheque)
            odiar.Add(kia)

            ooFp = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) (x.tipo.ToUpper = "CHEQUE TERCERO" Or x.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And x.cuenta_id > 0)
            If ooFp Is Nothing Then Throw New Exception("No se encontró la forma de pago para CHEQUE DE TERCEROS.")

            ' Credit on the account of the first cheque payment method that has one, dated at the
            ' cheque's due date. With no such method it throws before saving.
            kia = New libro_diario(ooFp.cuenta_id, 0, kcm.Cheque.importe, kcm.Cheque.vConciliado, kcm.Cheque.vencimiento, prc.id, Cliente.id, 1, True, kcm.Cheque.nro_cheque)
            odiar.Add(kia)
            libro_diario.AsientoContable(odiar, getConn, gettrn)
            ' The movement is linked to the credit entry, after AsientoContable has saved the
            ' pair.
            kcm.libro_diario_id = kia.id 'para el caso de que se haya asentado contablente
            kcm.Update(getConn, gettrn)
        Else
            Throw New Exception("No se encontró la cuenta contable para registrar la operación. Consulte con el administrador del sistema.")
        End If
    End Sub

    ''' <summary>Devuelve colección de formas de pago (pago) de CF/Anticipo con diario sin conciliar del cliente</summary>
    Public Shared Function getSaldosAFavorCliente(ByVal VariableSesion As ClsVariablesSesion, ByVal Cliente As cliente, Optional ByVal conciliado As Boolean? = Nothing) As List(Of pago)
        ' Sets the shared session the balance queries use, just like VentaContable.
        ClsVariablesSesion.Instancia = VariableSesion '' ojo, no hay clon, pero como es una variable en la que se puede asignar otro valor, a la vuelta lo seteo

        Dim listForPago As New List(Of pago)
        Dim pg As pago

        ' Only client-applicable advance methods in currency 1 are checked. The tipo test ignores
        ' case under Option Compare Text, but aplicable.Contains is case-sensitive.
        For Each formaAnticipo As forma_pago In modEntities.ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "ANTICIPO" And fp.moneda_id = 1 And fp.aplicable.Contains("CLIENTE")).ToList
            ' The balance covers every branch of the company, optionally filtered by
            ' reconciliation state through the conciliado argument.
            Dim saldo As Decimal = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, formaAnticipo.cuenta_id, Date.MinValue, True, Cliente.id, conciliado, ClsVariablesSesion.Instancia.Empresa.Sucursales.Select(Function(x) x.id).ToList, Nothing)
            If saldo <> 0 Then
                pg = New pago
                With pg
                    .Forma_pago = formaAnticipo
                    .forma_pago_id = formaAnticipo.id
                    ' Negated so that a credit balance becomes a positive amount. For example,
                    ' −250 gives a pago of 250. Any nonzero balance is returned, so a debit
                    ' balance appears as a negative pago.
                    .importe = saldo * -1
                    .EstadoFila = "N"c
                End With
                listForPago.Add(pg)
            End If
        Next
        getSaldosAFavorCliente = listForPago
    End Function
End Class
