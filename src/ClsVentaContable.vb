' Turns a sales invoice (factura) into journal entries (libro_diario) and stores them in the
' session's transaction. VentaContable resets the shared state and posts one or more debit entries
' per payment. For each invoice line it then posts revenue, taxes, discounts, cost of sale and
' interest, followed by installment interest and invoice-level taxes, and finally inserts the
' whole batch and links cheque movements to their entries. Every step appends to the shared
' lstDiario list, and line amounts are scaled by proporcion, which is computed from the posted
' payments, so payments must be posted before any line. Two further public methods post a cheque
' handover and list a client's advance balances. Option Compare Text makes every String = and
' Select Case in this file case-insensitive, while .NET methods such as Contains still compare
' exactly.
Option Compare Text
Option Explicit On

Imports modEntities

''' <summary>
''' Only EntregarChequeContable is an instance member; it calls the unqualified getConn and gettrn,
''' whereas every Shared method reaches the connection and transaction through
''' ClsVariablesSesion.Instancia, which VentaContable and getSaldosAFavorCliente overwrite with the
''' session they receive.
''' </summary>
Public Class ClsVentaContable
    Inherits ClsMain

    ''' <summary>
    ''' Running sum of the debit of every entry built by AsentarPago during one VentaContable call,
    ''' already converted by M.CotizarDePeso; VentaContable zeroes it before the payments are posted
    ''' and reads it afterwards to derive proporcion.
    ''' </summary>
    Private Shared totalPagado As Decimal = 0.0

    ''' <summary>
    ''' Share of the invoice covered by the posted payments, used as a multiplier on revenue, tax,
    ''' discount and interest amounts. It stays 1 when the invoice total rounds to zero; with a
    ''' cotized payment sum of 500 against an invoice total of 1000 it is 0.5, so a line whose net
    ''' revenue is 200 posts 100.
    ''' </summary>
    Private Shared proporcion As Decimal = 1.0

#Region "Variables"

    ''' <summary>
    ''' Invoice being posted; every entry built in this class takes its date, process, entity,
    ''' branch, conciliado flag and number from it.
    ''' </summary>
    Private Shared _Factura As factura
    ''' <summary>
    ''' Original invoice passed with a credit note; AsentarPago reads it only to check whether the
    ''' original was paid on CTA CTE.
    ''' </summary>
    Private Shared _FacturaOrig As factura
    ''' <summary>
    ''' Entry under construction. Each Asentar method reassigns it, and the VALE, CTA CTE and
    ''' material-quantity steps edit the same object between clones, so only the clones reflect each
    ''' step's values.
    ''' </summary>
    Private Shared _Diario As libro_diario
    ''' <summary>
    ''' Account caches, each filled on first read from a parameter and the shared account list by
    ''' the properties below.
    ''' </summary>
    Private Shared _CuentaServicio As cuenta
    Private Shared _CuentaMateriales As cuenta
    Private Shared _CuentaBonificacion As cuenta
    Private Shared _CuentaRecargo As cuenta
    ''' <summary>
    ''' Cache of deposit (seña) services, filled once and kept for the life of the process.
    ''' </summary>
    Private Shared _lstServicioSenia As List(Of servicio)
    Private Shared _CuentaServicioParcial As cuenta

    ''' <summary>
    ''' Batch of entries for the current invoice in build order; VentaContable tags entries by index
    ''' ranges in this list, so the Asentar methods only ever append to it.
    ''' </summary>
    Private Shared _lstDiario As List(Of libro_diario)
#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Reading the property while nothing is stored yields a new empty factura rather than Nothing,
    ''' so callers need no null check; FacturaOrig and Diario follow the same rule.
    ''' </summary>
    Private Shared Property Factura() As factura
        Get
            If _Factura Is Nothing Then _Factura = New factura()
            Return _Factura
        End Get
        Set(ByVal value As factura)
            _Factura = value
        End Set
    End Property

    Private Shared Property FacturaOrig() As factura
        Get
            If _FacturaOrig Is Nothing Then _FacturaOrig = New factura()
            Return _FacturaOrig
        End Get
        Set(ByVal value As factura)
            _FacturaOrig = value
        End Set
    End Property

    Private Shared Property Diario() As libro_diario
        Get
            If _Diario Is Nothing Then _Diario = New libro_diario
            Return _Diario
        End Get
        Set(ByVal value As libro_diario)
            _Diario = value
        End Set
    End Property

    ''' <summary>
    ''' Obsoleto. Para Mano de Obra la CuentaServicio debe ser una cuenta singular
    ''' en la lista de precio vigente, en contraposición de la Cuenta de materiales.
    ''' Ahora la contabilidad debe registrarse en la cuenta de los trabajo_precios
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Ahora la contabilidad debe registrarse en la cuenta de los trabajo_precios")>
    Public Shared ReadOnly Property CuentaServicio() As cuenta
        Get
            ' The lookup runs only while the field is Nothing. The field is set to an empty cuenta
            ' before the parameter is read, so a non-numeric parameter or an id missing from the
            ' account list leaves that empty cuenta cached, and the lookup is not retried in this
            ' process.
            If _CuentaServicio Is Nothing Then
                _CuentaServicio = New cuenta()
                Dim cta As String
                cta = parametro.GetValor("Cuenta de Servicios", 62100002, "Cuenta de movimiento para Mano de Obra de servicios.")
                ' IsNumeric keeps a non-numeric parameter from reaching the comparison against
                ' each account's id.
                If IsNumeric(cta) Then
                    Dim vCta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = cta)
                    If vCta IsNot Nothing Then _CuentaServicio = vCta
                End If
            End If
            Return _CuentaServicio
        End Get
    End Property

    ''' <summary>
    ''' Obsoleta. Ahora las cuentas de materiales están en la lista de precio
    ''' computable desde la Promoción.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>La cuenta de Materiales estaba fija, para mano de obra razonable que sean muchas.</remarks>
    Public Shared ReadOnly Property CuentaMateriales() As cuenta
        Get
            ' Same caching as CuentaServicio: a failed lookup leaves an empty cuenta cached, and
            ' its acobrar and id are then what AsentarVentaOrdenCompostura and AsentarCostoDeVenta
            ' post to.
            If _CuentaMateriales Is Nothing Then
                _CuentaMateriales = New cuenta()
                Dim cta As String
                cta = parametro.GetValor("Cuenta de Materiales", 62100001, "Cuenta de movimiento para Materiales de servicios.")
                If IsNumeric(cta) Then
                    Dim vCta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = cta)
                    If vCta IsNot Nothing Then _CuentaMateriales = vCta
                End If
            End If
            Return _CuentaMateriales
        End Get
    End Property

    <Obsolete("No usar más, ahora las cuentas están en la promocion.")>
    Public Shared ReadOnly Property CuentaBonificacion() As cuenta
        Get
            ' Same lazy lookup, with the bonus account parameter read through the two-argument
            ' GetValor overload.
            If _CuentaBonificacion Is Nothing Then
                _CuentaBonificacion = New cuenta()
                Dim cta As String
                cta = parametro.GetValor("CUENTA BONIFICACION VENTA", False)
                If IsNumeric(cta) Then
                    Dim vCta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = cta)
                    If vCta IsNot Nothing Then _CuentaBonificacion = vCta
                End If
            End If
            Return _CuentaBonificacion
        End Get
    End Property

    <Obsolete("No usar más, ahora las cuentas están en la promocion.")>
    Public Shared ReadOnly Property CuentaRecargo() As cuenta
        Get
            ' Same lazy lookup for the surcharge account parameter.
            If _CuentaRecargo Is Nothing Then
                _CuentaRecargo = New cuenta()
                Dim cta As String
                cta = parametro.GetValor("CUENTA RECARGO VENTA", False)
                If IsNumeric(cta) Then
                    Dim vCta As cuenta = ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = cta)
                    If vCta IsNot Nothing Then _CuentaRecargo = vCta
                End If
            End If
            Return _CuentaRecargo
        End Get
    End Property

    Public Shared ReadOnly Property lstServicioSenia() As List(Of servicio)
        Get
            ' First choice is every service for which vEsTipo("SENIA") is true. Only when there is
            ' none does it fall back to the single service whose id is in the SERVICIO SENA
            ' parameter; if that also fails the cached list stays empty and AsentarVenta throws
            ' when a deposit line needs it.
            If _lstServicioSenia Is Nothing Then
                _lstServicioSenia = New List(Of servicio)
                Dim l = modEntities.ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vEsTipo("SENIA"))
                If l IsNot Nothing AndAlso l.Count > 0 Then
                    _lstServicioSenia = l
                Else
                    Dim strSSenia As String
                    strSSenia = parametro.GetValor("SERVICIO SENA", False)
                    If IsNumeric(strSSenia) Then
                        Dim sS As servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = strSSenia)
                        If sS IsNot Nothing Then _lstServicioSenia.Add(sS)
                    End If
                End If
            End If
            Return _lstServicioSenia
        End Get
    End Property

    Public Shared ReadOnly Property lstServicioSeniaIds() As List(Of Integer)
        Get
            ' Rebuilt on each read as distinct ids; AsentarVenta uses it to tell whether a line,
            ' or the line it credits or debits, is a deposit service.
            Return lstServicioSenia.Select(Function(x) x.id).Distinct().ToList()
        End Get
    End Property

    Public Shared ReadOnly Property lstServicioSeniaCuentaIds() As List(Of Integer)
        Get
            ' Rebuilt on each read from the cached deposit services, one id per distinct account.
            Return lstServicioSenia.Select(Function(x) x.cuenta_id).Distinct().ToList()
        End Get
    End Property

    Public Shared ReadOnly Property CuentaServicioParcial() As cuenta
        Get
            ' Account debited for the gross amount of a deposit line; with the same
            ' empty-on-failure caching, AsentarVenta detects a missing parameter by id = 0.
            If _CuentaServicioParcial Is Nothing Then
                _CuentaServicioParcial = New cuenta()
                Dim strCtaSP As String
                strCtaSP = parametro.GetValor("CUENTA SERVICIO PARCIAL", False)
                If IsNumeric(strCtaSP) Then
                    Dim ctaSP As cuenta = modEntities.ClsEnumerados.Instancia.Cuentas.Find(Function(x) x.id = strCtaSP)
                    If ctaSP IsNot Nothing Then _CuentaServicioParcial = ctaSP
                End If
            End If
            Return _CuentaServicioParcial
        End Get
    End Property

    Private Shared Property lstDiario() As List(Of libro_diario)
        Get
            ' Setting the property to Nothing, as VentaContable does, makes the next read start a
            ' fresh empty list.
            If _lstDiario Is Nothing Then
                _lstDiario = New List(Of libro_diario)
            End If
            Return _lstDiario
        End Get
        Set(ByVal value As List(Of libro_diario))
            _lstDiario = value
        End Set
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Posts one invoice in currency M inside the session's open transaction. Payments come first
    ''' because they set totalPagado and proporcion; then the per-line methods; then installment
    ''' interest and invoice taxes; then the batch insert and the cheque links. An exception from
    ''' any build step propagates after nro_factura is restored, and no journal entry from this call
    ''' has been inserted yet, since the insert comes after all building.
    ''' </summary>
    Public Shared Sub VentaContable(ByVal unaFactura As factura, ByVal M As moneda, ByVal ClsVarSes As ClsVariablesSesion, Optional ByVal FactOriginal As factura = Nothing)

        ' The session passed in becomes the process-wide instance, so every connection and
        ' transaction used below is the caller's.
        modEntities.ClsVariablesSesion.Instancia = ClsVarSes

        ' Con vRealAdic no es necesario buscar la factura en la DB
        Factura = unaFactura
        ' Nothing when no original is passed; the lazy getter then hands out an empty factura
        ' whose id is 0, which AsentarPago treats as no original.
        FacturaOrig = FactOriginal
        ' Drops the entries of the previous invoice; the getter creates a new list on first use.
        lstDiario = Nothing

        Dim NroFactAnt As String
        NroFactAnt = unaFactura.nro_factura

        ' Every libro_diario constructed below receives Factura.nro_factura, so for the length of
        ' the call the invoice number is swapped for the accounting voucher number; NroFactAnt
        ' keeps the original and Finally puts it back even when posting throws.
        Factura.nro_factura = Factura.vNroComprobanteContable
        Try

        ' Convierte los pagos a la moneda en pesos 
        totalPagado = 0.0
        ' The credit-balance check runs only when M is the currency with id 1; it writes a log
        ' row, not an entry, and never stops the posting.
        If M.id = 1 Then
            ControlarCreditoAFavor()
        End If
        ' AsentarPagoCF may add one entry, several clones (voucher lines, installments, credit
        ' split over branches) or none for a payment.
        For Each p In Factura.lst_Pago
            AsentarPagoCF(p, M)
            ' Entries still without pago_id are exactly the ones just added for this payment,
            ' because the previous pass tagged everything added before; they receive p.id.
            For Each d In lstDiario.FindAll(Function(x) String.IsNullOrWhiteSpace(x.getAdicional("pago_id")))
                d.setAdicional("pago_id", p.id)
            Next
        Next

        proporcion = 1D
        ' Both totals go through M.Cotizar before dividing. The total is rounded to cents for the
        ' zero test, so an invoice whose total rounds to 0.00 keeps proporcion at 1 instead of
        ' dividing by it.
        If Math.Round(Factura.v_TotalFactura, 2) <> 0 Then proporcion = M.Cotizar(totalPagado) / M.Cotizar(Factura.v_TotalFactura)

        'Si la factura es en CUENTA CORRIENTE para cuando ella esta conciliada.
        Dim lstFLctacte As New List(Of factura_linea)
        ' Index in lstDiario where the scan for the next line's untagged entries starts, so
        ' entries already inspected are not revisited.
        Dim lastFl As Integer = 0
        ' The five Asentar calls append this line's entries and the loop after them marks the new
        ' ones with the line id; interest lines that are not card interest are only collected into
        ' lstFLctacte here and posted after the loop.
        For Each fl In Factura.lst_FacturaLinea
            ' Crea los asientos contables
            AsentarVenta(fl, M)

            ' Asentar Impuestos
            AsentarImpuestos(fl, M)

            ' Asentar Recargo y Bonificación
            AsentarBonificacionRecargo(fl, M)

            ' Asentar Costo de Venta
            AsentarCostoDeVenta(fl, M)

            ' Asienta intereses (NO AGRUPA IGUAL)
            AsentarInteres(fl, M, lstFLctacte)
            Dim pagoIdAntMismaLin As Boolean = False
            ' Entries carrying neither pago_id nor factura_linea_id are the ones this line
            ' produced, and get fl.id.
            For i = lastFl To (lstDiario.Count - 1)
                Dim d As libro_diario = lstDiario(i)
                If String.IsNullOrWhiteSpace(d.getAdicional("pago_id")) And String.IsNullOrWhiteSpace(d.getAdicional("factura_linea_id")) Then
                    d.setAdicional("factura_linea_id", fl.id)
                    ' If an entry still reads as blank right after being tagged, the flag keeps
                    ' lastFl where it was, so the next line rescans from the same index.
                    If String.IsNullOrWhiteSpace(d.getAdicional("factura_linea_id")) Then pagoIdAntMismaLin = True
                End If
            Next
            ' Otherwise the next scan starts after everything added so far.
            If Not pagoIdAntMismaLin Then lastFl = lstDiario.Count
        Next

        ' Si el pago es en cuenta corriente y recargo en los pagos el mismo tiene que ser por cuotas y no por objeto.
        AsentarIntereses(lstFLctacte, M)

        'ASENTAR IMPUESTOS DE LAS FORMAS DE PAGO COMO LIBRO DIARIO
        AsentarFacturaImpuesto(M)
        Dim diarCog As libro_diario
        ' Only for invoices whose tipo adicional is INTERES MORA: each entry tagged with a numeric
        ' pago_id copies its voucher, installment and installment count from that payment's
        ' adicionales. Entries from lines, interest and invoice taxes have no pago_id and keep
        ' their values.
        If Factura.getAdicional("tipo") IsNot Nothing AndAlso _
            Factura.getAdicional("tipo") = "INTERES MORA" Then
            For Each ld In lstDiario
                diarCog = ld
                If diarCog.getAdicional("pago_id") IsNot Nothing And IsNumeric(diarCog.getAdicional("pago_id")) Then
                    ' The adicional text is compared with each payment's id; when no payment
                    ' matches, the entry is left as it is.
                    Dim pg As pago = Factura.lst_Pago.Find(Function(x) x.id = diarCog.getAdicional("pago_id"))
                    If pg IsNot Nothing Then
                        diarCog.comprobante = pg.getAdicional("comprobante")
                        diarCog.cuota = CType(pg.getAdicional("cuota"), Integer)
                        diarCog.cuotas = CType(pg.getAdicional("nro_cuota"), Integer)
                    End If
                End If
            Next
        End If
        ' Insertar todo junto.
        modEntities.libro_diario.AsientoContableTodo(lstDiario, modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)

        ' Runs after the batch insert because it copies ids from the same libro_diario objects
        ' that were passed to that insert.
        InsertarMovimientosCheques()

        Finally
            ' Restores the number saved before the swap, whether posting ended normally or by
            ' exception.
            Factura.nro_factura = NroFactAnt
        End Try
    End Sub

    ''' <summary>
    ''' Only compares and logs; it changes no payment and no entry, and the log row is written in
    ''' the session's transaction together with everything else.
    ''' </summary>
    Private Shared Sub ControlarCreditoAFavor()

        'Si la factura tiene un tipo de pago que sea de aplicación cliente y tamnién tiene una entidad (cliente asignado) 
        'significa que ese tipo de formapago debió consumir un credito a favor del cliente
        'El mismo asiento que consume un credito la llamada a getCreditoAFavorDisponible, 
        'me está buscando un disponible imaginario basado en el efecto original 
        '(cuanto dispone para consumir, contando que hay asientos manuales, con lo cual habría que ir a buscar los consumos de ese asiento)
        '(me da el disponible imaginario para ORIGEN menos los consumos del mismo origen en esta transacción)
        'si el importe consumido es mayor a ese disponible registra un log para advertir la condición de infracción de crédito a favor del cliente 

        If Factura IsNot Nothing AndAlso Factura.Cliente IsNot Nothing AndAlso CType(Factura.Cliente, entidad).id > 0 Then
            ' Candidate payments use a forma de pago of type ANTICIPO (trimmed and upper-cased)
            ' whose aplicable contains CLIENTE, and have a positive importe; payments with no
            ' forma de pago are skipped.
            Dim l = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago IsNot Nothing AndAlso x.Forma_pago.tipo.Trim.ToUpper = "ANTICIPO" AndAlso x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.importe > 0)
            If l.Any Then
                ' Credit is looked up across every branch in the session's group, not only the
                ' invoice's branch.
                Dim sucursalesId = ClsEnumerados.Instancia.lstSucursalesEnMiGrupo.Select(Function(x) x.id).ToList
                ' Payments are grouped by their forma de pago account with importe summed; the
                ' name in the log is the forma de pago name of the first payment in each group.
                For Each grupoCta In (From p In l Group p By ctaId = p.Forma_pago.cuenta_id Into Grupo = Group Select cuenta_id = ctaId, consumido = Grupo.Sum(Function(x) x.importe), nombre = Grupo.First.Forma_pago.nombre).ToList
                    Dim creditoaFavorDisponible As Decimal = libro_diario.getCreditoAFavorDisponible(ClsVariablesSesion.Instancia.getConn, grupoCta.cuenta_id, CType(Factura.Cliente, entidad).id, Nothing, sucursalesId)
                    ' Both sides are rounded to cents before comparing, so differences under half
                    ' a cent go unreported. Example: 150.00 applied against 100.00 available logs
                    ' an excess of 50.00.
                    If Math.Round(creditoaFavorDisponible, 2) < Math.Round(grupoCta.consumido, 2) Then
                        Dim msg As String = String.Format("Factura {0} - Cliente {1} (id {2}): se aplicaron {3:c} de {4} teniendo {5:c} disponible. Exceso {6:c}.", Factura.nro_factura, Factura.Cliente.ApeyNom, CType(Factura.Cliente, entidad).id, Math.Round(grupoCta.consumido, 2), grupoCta.nombre, Math.Round(creditoaFavorDisponible, 2), Math.Round(grupoCta.consumido - creditoaFavorDisponible, 2))
                        ' The log row is keyed to the invoice id with the fixed type EXCEDE
                        ' CREDITO A FAVOR.
                        Dim l2 As New log("EXCEDE CREDITO A FAVOR", "factura", Factura.id, msg)
                        l2.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Por defecto asiente pesos, si se pasa sucursalId sólo si distinto de CERO asiente en esa sucursal para los pagos.
    ''' </summary>
    ''' <param name="p"></param>
    ''' <param name="M"></param>
    ''' <remarks></remarks>
    Private Shared Sub AsentarPagoCF(ByVal p As pago, ByVal M As moneda)
        'Asiento de PAGO 

        'Si el pago es con crédito a favor, 
        'la cuenta de contrapartido debitará los créditos a favor generados por el otro cliente en la misma cuenta.
        'en el modelo de créditos a favor que se propone, (en el cual en la cuenta sólo se pueden hacer asientos manuales y los asientos de créditos a favor)
        'Genero un saldo de créditos desde el libro_diario con los asientos manuales para el cliente actual, y con los asientos manuales y cred a favor para todos los clientes, 
        'esto me da un disponible imaginario, si el disponible imaginario es menor al total del pago
        'todo lo que exceda ese disponible lo caigo lógicamente a la cuenta de otro cliente, a la sucursal actual, y como las sucursales son de la empresa, los guardaré también en orden de proximidad a la empresa.
        'el primer crédito que encuentra lo vincula entero aunque exceda el monto del pago, y continúa con el resto.

        Dim miCta As forma_pago
        Dim creditosAFavorGral As Decimal
        Dim creditosAFavorGralInd As Decimal
        ' Picks the first forma de pago whose upper-cased name contains CREDITO A FAVOR. Only
        ' payments made with it on a VENTA or NOTA DE DEBITO invoice go through the branch logic;
        ' every other payment is posted once with branch 0, meaning the invoice's branch.
        miCta = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.nombre.ToUpper.Contains("CREDITO A FAVOR"))
        ' Array Contains is an exact, case-sensitive match, unlike the = comparisons of this file.
        If {"VENTA", "NOTA DE DEBITO"}.Contains(p.Factura.tipo_factura) AndAlso miCta IsNot Nothing AndAlso p.forma_pago_id = miCta.id Then
            ' Entries already built in a currency other than M; they are passed to every balance
            ' query below.
            Dim lstaCosiderarAsientos = lstDiario.FindAll(Function(x) x.moneda_id <> M.id).ToList()
            '1) Aplicar los créditos de la sucursal actual. identificando una sucursal 0 de tipo interna para aplicar los créditos en este caso fue el único método 
            creditosAFavorGralInd = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Nothing, False, p.Factura.entidad_id, True, Nothing, lstaCosiderarAsientos) * -1
            ' The two queries differ only in the Boolean before the branch list, True for the
            ' first and False for the second. Both results are negated, so a positive value is
            ' what the code treats as available credit.
            creditosAFavorGral = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Nothing, False, p.Factura.entidad_id, False, Nothing, lstaCosiderarAsientos) * -1

            ' When the two balances together fall short of ImportePesos the payment is split over
            ' branches; otherwise the Else branch posts it whole at the session's branch and
            ' returns.
            If (creditosAFavorGralInd + creditosAFavorGral) < p.ImportePesos Then
                Dim total As Decimal = p.ImportePesos
                Dim elSuc As New List(Of Integer)
                Dim sucursales As New List(Of sucursal)
                ' The session's own branch is tried first, followed by every other branch of the
                ' company in list order.
                sucursales.Add(ClsVariablesSesion.Instancia.Sucursal)
                sucursales.AddRange(ClsVariablesSesion.Instancia.Empresa.Sucursales.FindAll(Function(x) x.id <> ClsVariablesSesion.Instancia.Sucursal.id).ToList)
                ' elSuc holds only the current branch id during each pass and is cleared at its
                ' end, so each query is limited to that one branch.
                For Each s In sucursales
                    elSuc.Add(s.id)
                    ' total drops by the whole balance found, not only by the amount posted, so it
                    ' can turn negative and end the split. Example: total 300, a first balance of
                    ' 100 posts 100 (total 200), a second balance of 250 posts 200 (total -50),
                    ' and later branches are skipped. When all branches together hold less than
                    ' the payment, the rest is not posted.
                    If total > 0 Then
                        creditosAFavorGralInd = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Nothing, False, p.Factura.entidad_id, True, elSuc, lstaCosiderarAsientos) * -1
                        If creditosAFavorGralInd > 0 Then
                            ' p.importe is capped at the remaining total; p itself keeps the last
                            ' portion's importe once the loop ends.
                            If creditosAFavorGralInd > total Then
                                p.importe = total
                            Else
                                p.importe = creditosAFavorGralInd
                            End If
                            ' A clone is posted so each portion keeps its own importe; AsentarPago
                            ' adds each portion's debit to totalPagado.
                            AsentarPago(p.Clone, M, s.id)
                            total -= creditosAFavorGralInd
                        End If
                        If total > 0 Then
                            ' Second query on the same branch with the other Boolean flag, made
                            ' only while some amount remains.
                            creditosAFavorGral = libro_diario.getSaldoAFecha(ClsVariablesSesion.Instancia.getConn, p.Forma_pago.cuenta_id, Nothing, False, p.Factura.entidad_id, False, elSuc, lstaCosiderarAsientos) * -1
                            If creditosAFavorGral > 0 Then
                                If creditosAFavorGral > total Then
                                    p.importe = total
                                Else
                                    p.importe = creditosAFavorGral
                                End If
                                AsentarPago(p.Clone, M, s.id)
                                total -= creditosAFavorGral
                            End If
                        End If
                    End If
                    elSuc.Clear()
                Next
            Else
                AsentarPago(p, M, ClsVariablesSesion.Instancia.Sucursal.id)
                Exit Sub
            End If
        Else
            ' Branch 0 tells AsentarPago to use the invoice's own branch.
            AsentarPago(p, M, 0)
        End If
    End Sub

    ''' <summary>
    ''' Builds one debit on the forma de pago's account for p.v_total converted by M.CotizarDePeso,
    ''' adds it to totalPagado, then lets the payment type change the account, due date or voucher
    ''' and decide which entries reach lstDiario. The VALE and CTA CTE cases add only clones or
    ''' other entries, never the base entry itself.
    ''' </summary>
    Private Shared Sub AsentarPago(ByVal p As pago, ByVal M As moneda, Optional ByVal sucursalId As Integer = 0)
        'Asiento de PAGO 

        If sucursalId = 0 Then
            ' The two constructors differ only in the branch: the invoice's when sucursalId is 0,
            ' otherwise the one passed in.
            Diario = New libro_diario(p.Forma_pago.cuenta_id, M.CotizarDePeso(p.v_total), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
        Else
            Diario = New libro_diario(p.Forma_pago.cuenta_id, M.CotizarDePeso(p.v_total), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, sucursalId, Factura.vRealAdic, Factura.nro_factura)
        End If

        With Diario
            ' Added before any case edits .debe, so totalPagado takes the full payment amount on
            ' every path, even where VALE or CTA CTE then post other amounts.
            totalPagado += .debe

            ' In VB a Nothing string equals "", so an empty or missing number keeps the number
            ' given to the constructor.
            If p.Factura.nro_factura <> "" Then
                .comprobante = p.Factura.vNroComprobanteContable
            End If
            ' A payment tied to a bank account moves the debit to that bank account's ledger
            ' account, due at the payment's fechahora; the type cases below can still overwrite
            ' cuenta_id.
            If p.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                ' Not upper-cased here, but Option Compare Text makes the match case-insensitive
                ' anyway.
                Select Case p.Forma_pago.tipo
                    ' TRANSFERENCIA A RENDIR posts to the bank account's acobrar account and stops
                    ' the posting when that account is 0.
                    Case "TRANSFERENCIA A RENDIR"
                        If p.PagoCuenta.Banco_sucursal_cuenta.Cuenta.acobrar <> 0 Then
                            .cuenta_id = p.PagoCuenta.Banco_sucursal_cuenta.Cuenta.acobrar
                            .vencimiento = p.PagoCuenta.fechahora
                        Else
                            Throw New Exception("Falta configurar la Cuenta 'A Cobrar', en la cuenta elegida.")
                        End If
                    Case Else
                        .cuenta_id = p.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                        .vencimiento = p.PagoCuenta.fechahora
                End Select
            End If

            Dim dCuenta As libro_diario
            Select Case p.Forma_pago.tipo.ToUpper
                ' Card payments go to the card's account, due on the card's collection date, with
                ' the coupon and batch as voucher.
                Case "TARJETA"
                    .cuenta_id = p.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                    .vencimiento = p.PagoTarjeta.FechadeCobro
                    .comprobante = p.PagoTarjeta.v_cuponLote
                    lstDiario.Add(Diario)

                Case "CHEQUE TERCERO"
                    .vencimiento = p.ChequeMovimiento.Cheque.vencimiento
                    .comprobante = p.ChequeMovimiento.Cheque.nro_cheque
                    lstDiario.Add(Diario)
                    ' The entry is linked to the cheque movement so InsertarMovimientosCheques can
                    ' copy its id after the batch is stored; the E-CHEQ case does the same.
                    p.ChequeMovimiento.LibroDiario = Diario

                Case "E-CHEQ CHEQUE TERCERO"
                    '' El comportamiento en la contabilidad es el mismo que los chques de tercero
                    .vencimiento = p.ChequeMovimiento.Cheque.vencimiento
                    .comprobante = p.ChequeMovimiento.Cheque.nro_cheque
                    lstDiario.Add(Diario)
                    p.ChequeMovimiento.LibroDiario = Diario

                Case "VALE"
                    ' Per voucher line, the payment account is debited with the amount net of the
                    ' agreement's commission and the agreement's account with the commission.
                    ' Example: 1000 at 3 % gives 970 and 30. Both are clones of Diario, which is
                    ' edited line by line and never added itself.
                    For Each pVL In p.PagoVale.lstPagoValeLinea
                        .debe = M.CotizarDePeso(pVL.importe * (100 - pVL.Pago_vale.Convenio.comision) / 100)
                        .entidad_id = p.PagoVale.entidad_id
                        .vencimiento = pVL.vencimiento
                        .comprobante = pVL.nro_comprobante
                        .cuota = pVL.cuota
                        .cuotas = p.PagoVale.cuotas
                        lstDiario.Add(Diario.Clone())

                        ' Contrapartido de la comisión de la tarjeta detraída antes del débito
                        dCuenta = Diario.Clone()
                        dCuenta.debe = M.CotizarDePeso(pVL.importe * pVL.Pago_vale.Convenio.comision / 100)
                        dCuenta.cuenta_id = pVL.Pago_vale.Convenio.cuenta_id
                        ' When the agreement has a cost centre, it replaces the entity on the
                        ' commission entry only.
                        If pVL.Pago_vale.Convenio.centro_costo_id > 0 Then
                            dCuenta.entidad_id = pVL.Pago_vale.Convenio.centro_costo_id
                        End If
                        lstDiario.Add(dCuenta)
                    Next

                Case "CTA CTE"
                    ' Si es una Nota de Crédito no corresponde crear cuenta corriente
                    ' Hay que buscar la factura original para encontrar el Vale asociado e
                    ' invertir el comprobante
                    Dim ncRevierteCtaCte As Boolean = False
                    Dim revertirNC As Boolean = True
                    If Factura.tipo_factura = "NOTA DE CREDITO" Then
                        ' Credit notes use the reversal logic only when this parameter reads "1".
                        ncRevierteCtaCte = "1" = parametro.GetValor("NC REVIERTE CTA CTE", "0", "1= Hace el asiento contable de una NC con la nueva lógica, donde sólo se revierte la parte pendiente de la Cta Cte. 0=Funciona como siempre, creando nuevos registros de Cta Cte que deben vincularse luego con un recibo.", CType(1, ClsEnumerados.Acceso), "CONTABLE")

                        ' revertirNC turns False only when a real original (id not 0) is known and
                        ' none of its payments was CTA CTE; without an original it stays True.
                        If FacturaOrig IsNot Nothing AndAlso FacturaOrig.id <> 0 Then
                            ' Verificar si había sido Cta Cte, antes de revertir
                            If Not FacturaOrig.lst_Pago.Exists(Function(x) x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE") Then
                                revertirNC = False
                            End If
                        End If

                    End If

                    ' Reversal path: instead of new installments, the pending installments of the
                    ' previous invoice are credited in proportion to this payment. Sales, and
                    ' credit notes not reversing, take the Else branch and post fresh
                    ' installments.
                    If ncRevierteCtaCte AndAlso revertirNC Then
                        ' Aquí sólo hay que completar los centros de costo, las cuentas, etc.

                        Dim fl As factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.CredDeb.factura_linea_id > 0)
                        ' Only the first line that credits or debits another invoice line is used
                        ' to reach the previous invoice; when no line does, this payment adds no
                        ' entry.
                        If fl IsNot Nothing Then
                            Dim FacturaAnterior As factura = fl.CredDeb.Factura_linea.Factura
                            ' Ids of the entries already in the batch, plus those of every entry
                            ' already stored for the current process, go into the installment
                            ' query together with the previous invoice's client, voucher number,
                            ' conciliado flag and reg_real.
                            Dim listaAsientosIds As List(Of Integer) = lstDiario.Select(Function(x) x.id).ToList()
                            Dim pr As New proceso()
                            pr.FillByproceso(Factura.Proceso.id, ClsVariablesSesion.Instancia.getConn)
                            listaAsientosIds.AddRange(pr.lstLibroDiario.Select(Function(x) x.id).ToList)
                            Dim MarcasAnterior = libro_diario.FillListByCuotasCliente(ClsVariablesSesion.Instancia.getConn, FacturaAnterior.entidad_id,
                                                                                      listaAsientosIds, True,
                                                                                      FacturaAnterior.vNroComprobanteContable, Nothing,
                                                                                      FacturaAnterior.conciliado, Nothing, Nothing, 0, False, FacturaAnterior.reg_real)
                            Dim lstDifNC As List(Of libro_diario) = MarcasAnterior

                            ' Ignorar los intereses, si es "IVA Real"
                            If "1" <> parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", CType(1, ClsEnumerados.Acceso), "CONTABLE,VENTA") Then
                                ' Unless NC DEVUELVE INTERESES CTA CTE reads "1", entries on any
                                ' financing plan's interest account are dropped, so interest is
                                ' not credited back.
                                Dim ctasIntFin = ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.cuenta_interes_id > 0).Select(Function(x) x.cuenta_interes_id).ToList()
                                lstDifNC = lstDifNC.FindAll(Function(x) Not ctasIntFin.Contains(x.cuenta_id))
                            End If

                            ' totVenta sums the financed amount of the non-deleted lines, rounded
                            ' to cents; totDC is the negated sum of the remaining pending entries.
                            Dim totVenta = Math.Round(Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.vAdicImporteFinanciado), 2)
                            Dim totDC = lstDifNC.Sum(Function(x) x.v_Importe) * -1
                            Dim pDC As Decimal = 0
                            If totDC <> 0 Then
                                ' With both ratios non-zero, pDC times pCobra equals p.importe
                                ' divided by totDC, so each pending entry is credited in
                                ' proportion to its own amount. Example: p.importe 300 and totDC
                                ' 600 credit each entry with half of its converted value. A zero
                                ' totDC or totVenta leaves its ratio at 0 and every credit at 0.
                                pDC = totVenta / totDC
                            End If
                            Dim pCobra As Decimal = 0
                            If totVenta <> 0 Then
                                pCobra = p.importe / totVenta
                            End If

                            For Each d In lstDifNC
                                ' id 0 turns each reused entry into a new row, moved into currency
                                ' M and into this process with only a credit.
                                d.id = 0
                                Dim val As Decimal = M.CotizarDePeso(d.v_ImportePeso)
                                d.moneda_id = M.id
                                d.Moneda = M
                                d.debe = 0
                                d.haber = pDC * val * pCobra
                                d.proceso_id = .proceso_id
                                lstDiario.Add(d)
                            Next

                        End If
                    Else
                        Dim cta As cuenta = p.Forma_pago.Cuenta
                        ' Interest account: the forma de pago's account, unless the smallest plan
                        ' for this forma de pago with at least as many installments has its own
                        ' interest account. Example: plans of 3, 6 and 12 installments and a
                        ' 4-installment payment pick the 6 plan.
                        Dim plan As planes_financiacion = ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x) x.cuota).ToList().Find(Function(x) x.forma_pago_id = p.forma_pago_id AndAlso x.cuota >= p.PagoCtaCte.cuotas)
                        If plan IsNot Nothing AndAlso plan.cuenta_interes_id > 0 Then
                            cta = plan.CuentaInteres
                        End If
                        For i As Integer = 1 To p.PagoCtaCte.cuotas
                            ' Account, Cuenta and haber are reset on each pass because the
                            ' surcharge step of the previous pass changed them on the same object.
                            .cuenta_id = p.Forma_pago.cuenta_id
                            .Cuenta = Nothing
                            .haber = 0
                            ' Installments from the second on carry the interest-free installment
                            ' amount rounded away from zero; the first is replaced by
                            ' pago_ctacte.PrimerCuota computed on the whole payment.
                            .debe = Math.Round(M.CotizarDePeso(p.v_importeCuotaSinInteres), 2, MidpointRounding.AwayFromZero)
                            If i = 1 Then
                                .debe = pago_ctacte.PrimerCuota(M.CotizarDePeso(p.ImportePesos), p.PagoCtaCte.cuotas, M)
                            End If
                            ' Installment i falls due i-1 months after the first due date.
                            .vencimiento = p.PagoCtaCte.vencimiento.AddMonths(i - 1)
                            .cuota = i
                            .cuotas = p.PagoCtaCte.cuotas
                            ' A clone is added, since Diario is edited again for the surcharge and
                            ' the next installment.
                            lstDiario.Add(Diario.Clone())
                            'SI LA FORMA DE PAGO TIENE RECARGO POR EFECTIVO O INTERES AGREGAR AL ASIENTO
                            If p.recargo > 0 Then
                                ' With a surcharge each installment also gets a debit on the
                                ' interest account; the first again comes from PrimerCuota and is
                                ' rounded away from zero.
                                Dim rImporte As Decimal = p.vRecargoCuota
                                If i = 1 Then
                                    rImporte = Math.Round(pago_ctacte.PrimerCuota(p.vRecargoPesos, p.PagoCtaCte.cuotas, M), 2, MidpointRounding.AwayFromZero)
                                End If
                                .debe = rImporte
                                .haber = 0
                                .cuenta_id = cta.id
                                .Cuenta = Nothing
                                lstDiario.Add(Diario.Clone())
                            End If
                        Next
                    End If ' EsNC insertar CtaCte


                ' Retentions post to the retention's account with its number and date.
                Case "RETENCION"
                    .cuenta_id = p.PagoRetencion.Retencion.cuenta_id
                    .comprobante = p.PagoRetencion.nro_retencion
                    .vencimiento = p.PagoRetencion.fecha
                    lstDiario.Add(Diario)

                ' Any other type keeps the entry built above, possibly moved to the bank account.
                Case Else
                    lstDiario.Add(Diario)

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Credits the line's revenue: subtotal before discount minus IVA, suntuario and interest,
    ''' scaled by proporcion and converted to M. The account follows the first id that is set, in
    ''' the order stock product, product, trabajo_precio, repair order, service, expense type; a
    ''' line with none of these posts no revenue.
    ''' </summary>
    Private Shared Sub AsentarVenta(ByVal fl As factura_linea, ByVal M As moneda)
        Dim Importe As Decimal = M.CotizarDePeso((fl.v_SubtotalSinBonificacion - fl.v_montoIvaPeso - fl.v_montoSuntuarioPeso - fl.vInteresPeso) * proporcion)

        If fl.producto_stk_id > 0 Then
            Diario = New libro_diario(fl.Producto_stk.Rubro.Cuenta.ingreso, 0, Importe, Factura.conciliado, Factura.fecha,
                                      Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.producto_id > 0 Then
            Diario = New libro_diario(fl.Producto.Rubro.Cuenta.ingreso, 0, Importe, Factura.conciliado, Factura.fecha,
                                      Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.trabajo_precio_id > 0 Then
            Diario = New libro_diario(fl.TrabajoPrecio.Cuenta.ingreso, 0, Importe, Factura.conciliado, Factura.fecha,
                                      Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        ElseIf fl.orden_id > 0 And fl.servicio_id = 0 And fl.promocion_linea_id = 0 Then
            ' Repair-order lines without service or promotion line are split by order item.
            AsentarVentaOrdenCompostura(Importe, fl, M)
        ElseIf fl.servicio_id > 0 Then
            ' Deposit case: the line is itself a deposit service, or has no account of its own and
            ' credits or debits a deposit line.
            If lstServicioSeniaIds.Contains(fl.servicio_id) OrElse (fl.Servicio.cuenta_id = 0 And lstServicioSeniaIds.Contains(fl.CredDeb.Factura_linea.servicio_id)) Then
                '' VALIDAR QUE EXISTA EL PARÁMETRO "CUENTA SERVICIO PARCIAL"
                '' VALIDAR QUE EXISTA EL PARÁMETRO "SERVICIO SENA"
                If lstServicioSenia.Count = 0 Then Throw New Exception("No se encuentra definido el parámetro de Servicio de Seña.")
                ' All three checks throw before any entry of this line is added.
                If lstServicioSenia.Exists(Function(x) x.Cuenta.ingreso = 0) Then Throw New Exception("No se encuentra definida la cuenta de INGRESO para la cuenta " & String.Join(", ", lstServicioSenia.FindAll(Function(x) x.Cuenta.ingreso = 0).Select(Function(x) x.cuenta_id)) & " (Servicio de Seña)")
                If CuentaServicioParcial.id = 0 Then Throw New Exception("No se encuentra definido el parámetro de Cuenta de Servicio Parcial.")

                '' HACER LOS ASIENTOS
                ' 1
                Dim srvSenia As servicio = If(lstServicioSeniaIds.Contains(fl.servicio_id), fl.Servicio, fl.CredDeb.Factura_linea.Servicio)
                ' First entry: credit the deposit service's revenue account with the net,
                ' proportioned amount.
                Diario = New libro_diario(srvSenia.Cuenta.ingreso, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
                ' 2
                Importe = M.CotizarDePeso(fl.v_SubtotalSinBonificacion)
                If fl.vSucursalOrigenId > 0 Then
                    Diario = New libro_diario(srvSenia.cuenta_id, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, fl.vSucursalOrigenId, Factura.vRealAdic, Factura.nro_factura)
                Else
                    Diario = New libro_diario(srvSenia.cuenta_id, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                End If
                ' Voucher: the line's existing entry voucher if it has one, otherwise the number
                ' of the invoice that holds the deposit line being credited.
                If fl.v_LibroDiario.id > 0 Then
                    Diario.comprobante = fl.v_LibroDiario.comprobante
                ElseIf lstServicioSeniaIds.Contains(fl.CredDeb.Factura_linea.servicio_id) Then
                    Diario.comprobante = fl.CredDeb.Factura_linea.Factura.nro_factura
                End If
                lstDiario.Add(Diario)
                ' 3
                If fl.vSucursalOrigenId > 0 Then
                    Diario = New libro_diario(CuentaServicioParcial.id, Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, fl.vSucursalOrigenId, Factura.vRealAdic, Factura.nro_factura)
                Else
                    Diario = New libro_diario(CuentaServicioParcial.id, Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                End If
                lstDiario.Add(Diario)
            Else
                Dim cta As Integer
                Dim forma As forma_pago
                ' Account resolution: the service's own account, else the account implied by the
                ' original line this one credits or debits (its product's revenue, its service's
                ' account, CuentaServicio for orders) or, for cheques, a cheque account, checked
                ' in that order.
                If fl.Servicio.cuenta_id > 0 Then
                    cta = fl.Servicio.cuenta_id
                ElseIf fl.CredDeb.factura_linea_id > 0 Then
                    If fl.CredDeb.Factura_linea.producto_stk_id > 0 Then
                        cta = fl.CredDeb.Factura_linea.Producto_stk.Rubro.Cuenta.ingreso
                    ElseIf fl.CredDeb.Factura_linea.producto_id > 0 Then
                        cta = fl.CredDeb.Factura_linea.Producto.Rubro.Cuenta.ingreso
                    ElseIf fl.CredDeb.Factura_linea.servicio_id > 0 Then
                        cta = fl.CredDeb.Factura_linea.Servicio.cuenta_id
                    ElseIf fl.CredDeb.Factura_linea.orden_id > 0 Then
                        cta = CuentaServicio.ingreso
                    ElseIf fl.Cheque_Movimiento.Cheque.id > 0 Then
                        fl.Cheque_Movimiento.LibroDiario = Diario
                        ' Own cheques use their bank account's ledger account; others use the
                        ' first forma de pago of type CHEQUE TERCERO or E-CHEQ CHEQUE TERCERO.
                        If fl.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                            cta = fl.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                        Else
                            ''Tomar la cuenta de chques de tercero
                            forma = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" Or x.tipo = "E-CHEQ CHEQUE TERCERO")
                            If forma IsNot Nothing Then
                                cta = forma.cuenta_id
                            End If
                        End If
                    End If
                End If
                ' cta stays 0 when nothing matched, and the message names the service's
                ' description.
                If cta <= 0 Then
                    Throw New Exception("El concepto " & fl.Servicio.descripcion & " no tiene una cuenta válida.")
                End If

                ' 1
                Diario = New libro_diario(cta, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                If fl.v_LibroDiario.id > 0 Then
                    Diario.comprobante = fl.v_LibroDiario.comprobante
                End If
                ' A line entity other than 0 replaces the invoice's entity on this entry.
                If fl.entidad_id <> 0 Then
                    Diario.entidad_id = fl.entidad_id
                End If
                lstDiario.Add(Diario)
                ' Links the cheque movement to this revenue entry, so InsertarMovimientosCheques
                ' stores its id.
                If fl.Cheque_Movimiento.Cheque.id > 0 Then fl.Cheque_Movimiento.LibroDiario = Diario
            End If
        ElseIf fl.gasto_tipo_id > 0 Then
            ' Expense-type lines credit the expense type's account.
            Diario = New libro_diario(fl.Gasto_tipo.cuenta_id, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            lstDiario.Add(Diario)
        End If
    End Sub

    ''' <summary>
    ''' Posts one revenue credit on CuentaServicio per order work item that is not voided and not on
    ''' an ANULACION promotion, with tax removed from the agreed price: 121 at 21 % IVA and no
    ''' suntuario gives 100. Credit notes negate it.
    ''' </summary>
    <Obsolete("Ya no se asienta acá y con esta cuenta, sino línea por línea ya sea con producto_stk_id>0 o con trabajo_precio_id>0")>
    Private Shared Sub AsentarVentaOrdenVehiculo(ByVal fl As factura_linea, ByVal M As moneda)
        For Each ot In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.anulado = "1900-01-01 00:00:00" And x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            Dim Importe As Decimal = (ot.vPrecioPactadoPesos * 100) / (100 + fl.iva + fl.suntuario)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Importe = Importe * -1
            End If
            Diario = New libro_diario(CuentaServicio.ingreso, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, True, Factura.nro_factura)
            lstDiario.Add(Diario)
        Next
    End Sub

    ''' <summary>
    ''' Splits an order line's revenue over its items: FORNITURA stock products on their rubro's
    ''' revenue account, TALLER materials on CuentaMateriales, work items on their price's account,
    ''' skipping items on ANULACION promotions. Each amount is the item price with IVA and suntuario
    ''' removed, scaled by proporcion, negated on credit notes and tagged with the item id.
    ''' </summary>
    Private Shared Sub AsentarVentaOrdenCompostura(ByVal importe As Decimal, _
                                                     ByVal fl As factura_linea, _
                                                     ByVal M As moneda)
        Dim Importe_i As Decimal
        For Each osp In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            ' Example: price 242, IVA 21, suntuario 0 and proporcion 0.5 give 242 * 100 / 121 *
            ' 0.5 = 100 before conversion.
            Importe_i = M.CotizarDePeso((osp.precio_pactado * 100) / (100 + fl.iva + fl.suntuario) * proporcion)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Importe_i = Importe_i * -1
            End If
            Diario = New libro_diario(osp.Producto_stk.Rubro.Cuenta.ingreso, 0, Importe_i, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            Diario.setAdicional("orden_producto_stk_id", osp.id)
            lstDiario.Add(Diario)
            ' Asignar contablemente todo el precio a este objeto
            importe -= Importe_i
        Next
        Dim Importe_m As Decimal
        For Each om In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            Importe_m = M.CotizarDePeso((om.importe * 100) / (100 + fl.iva + fl.suntuario) * proporcion)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Importe_m = Importe_m * -1
            End If
            Diario = New libro_diario(CuentaMateriales.ingreso, 0, Importe_m, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            Diario.setAdicional("orden_material_id", om.id)
            lstDiario.Add(Diario)
            ' Asignar contablemente todo el precio a este objeto
            importe -= Importe_m
        Next
        For Each ot In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            Dim Imp As Decimal = M.CotizarDePeso((ot.precio_pactado * 100) / (100 + fl.iva + fl.suntuario) * proporcion)
            If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Imp = Imp * -1
            End If
            Diario = New libro_diario(ot.Trabajo_precio.Cuenta.ingreso, 0, Imp, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
            Diario.setAdicional("orden_trabajo_id", ot.id)
            lstDiario.Add(Diario)
            importe -= Imp
        Next
    End Sub

    ''' <summary>
    ''' Line tax credits are posted only for conciliado invoices; otherwise no IVA or suntuario
    ''' entry comes from the lines.
    ''' </summary>
    Private Shared Sub AsentarImpuestos(ByVal fl As factura_linea, ByVal M As moneda)

        If Factura.conciliado Then

            ' The same set of lines that AsentarVenta sends to AsentarVentaOrdenCompostura,
            ' because there the product and trabajo_precio branches come first; their taxes are
            ' posted per order item.
            If fl.orden_id > 0 And fl.servicio_id = 0 And fl.producto_id = 0 And fl.producto_stk_id = 0 And fl.trabajo_precio_id = 0 And fl.promocion_linea_id = 0 Then

                AsentarImpuestosOrdenTrabajo(fl, M)

            Else

                Dim CtaImp As Integer
                If fl.iva <> 0 Then
                    Dim Importe As Decimal = M.CotizarDePeso(fl.v_montoIvaPeso * proporcion)
                    ' The IVA account is looked up by rate, and a missing account stops the
                    ' posting with the line's code and description.
                    CtaImp = impuesto.getCuentaId("IVA", "DEBITO", fl.iva)
                    If CtaImp = 0 Then Throw New Exception(String.Format("No se encuentra configurado el impuesto IVA {0}% para la línea: {1} {2}.", fl.iva, fl.cod_bar, fl.descripcion))
                    Diario = New libro_diario(CtaImp, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                End If
                If fl.suntuario <> 0 Then
                    ' Suntuario uses one account for every rate, looked up with rate 0.
                    CtaImp = impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0)
                    If CtaImp = 0 Then Throw New Exception(String.Format("No se encuentra configurado el impuesto SUNTUARIO {0}% para la línea: {1} {2}.", fl.suntuario, fl.cod_bar, fl.descripcion))
                    Diario = New libro_diario(CtaImp, 0, M.CotizarDePeso(fl.v_montoSuntuarioPeso * proporcion),
                                              Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Tax share of each order item is its subtotal times the rate over 100 plus both rates, scaled
    ''' by proporcion. Example: 121 at 21 % IVA and no suntuario yields 21. Stock-product entries
    ''' are added even at zero; material and work entries only when non-zero.
    ''' </summary>
    Private Shared Sub AsentarImpuestosOrdenTrabajo(ByVal fl As factura_linea, ByVal M As moneda)

        Dim subt As Decimal
        Dim Importe As Decimal
        For Each osp In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            If fl.iva <> 0 Then
                subt = osp.vSubTotal * fl.iva / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(subt * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", osp.id)
                lstDiario.Add(Diario)
            End If
            If fl.suntuario <> 0 Then
                Importe = osp.vSubTotal * fl.suntuario / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0), 0, M.CotizarDePeso(Importe * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_producto_stk_id", osp.id)
                lstDiario.Add(Diario)
            End If
        Next
        For Each omm In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER" And x.PromocionLinea.Promocion.tipo <> "ANULACION")
            If fl.iva <> 0 Then
                subt = omm.vSubTotal * fl.iva / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(subt * proporcion),
                    Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", omm.id)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            End If
            If fl.suntuario <> 0 Then
                Importe = omm.vSubTotal * fl.suntuario / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0), 0, M.CotizarDePeso(Importe * proporcion),
                                          Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_material_id", omm.id)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            End If
        Next
        For Each ot In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
            If fl.iva <> 0 Then
                subt = ot.vSubTotalPrecio * fl.iva / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(subt * proporcion),
                    Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            End If
            If fl.suntuario <> 0 Then
                Importe = ot.vSubTotalPrecio * fl.suntuario / (100 + fl.iva + fl.suntuario)
                Diario = New libro_diario(impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0), 0, M.CotizarDePeso(Importe * proporcion),
                    Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Se recorre la lista linea por linea para acumular los importes de los impuestos y se agrupan en un solo asiento por impuesto, ej: 1 asiento por iva diferente, por isb diferente, etc... 
    ''' </summary>
    ''' <param name="M"></param>
    ''' <remarks></remarks>
    Private Shared Sub AsentarFacturaImpuesto(ByVal M As moneda, Optional ByVal AsentarProveedor As Boolean = False, Optional ByVal concilAzul As Nullable(Of Boolean) = Nothing, Optional ExcluirIva As Boolean = False, Optional ByVal fechaCotizacion As Date = Nothing)
        ' Runs only when M has the same base as currency 1; otherwise invoice-level taxes are not
        ' posted.
        If M.TienenMismaBase(New moneda(1)) Then
            Dim cta As Integer
            ' One credit per non-deleted invoice tax on the tax's account.
            For Each FIm In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                cta = FIm.Impuesto.cuenta_id

                ''inicializa el importe que se utiliza para la conversión al valor de la moneda de presentación
                Dim importeConversionMonedaIineaDeLaFactura As Decimal = 0.0
                ' With concilAzul left Nothing, as in VentaContable's call, the tax importe is
                ' used unconverted. Otherwise currency 1 keeps it and other currencies convert it,
                ' at fechaCotizacion when one is given.
                If concilAzul Is Nothing Then
                    importeConversionMonedaIineaDeLaFactura = FIm.importe
                Else
                    If fechaCotizacion = Nothing Then
                        importeConversionMonedaIineaDeLaFactura = IIf(M.id = 1, FIm.importe, M.CotizarDePeso(FIm.importe))
                    Else
                        importeConversionMonedaIineaDeLaFactura = IIf(M.id = 1, FIm.importe, M.CotizarDePesoAFecha(FIm.importe, fechaCotizacion))
                    End If

                End If

                Diario = New libro_diario(cta, 0, importeConversionMonedaIineaDeLaFactura, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.v_real, Factura.nro_factura)
                ' Zero entries are dropped; kept ones are tagged with the invoice tax id.
                If Diario.v_Importe <> 0 Then
                    Diario.setAdicional("factura_impuesto_id", FIm.id)
                    lstDiario.Add(Diario)
                End If

                If ExcluirIva Then
                    Diario.Libro_Iva_Linea.excluir = True
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Posts a line's discounts and surcharges as debits. For an order line without product,
    ''' trabajo_precio or promotion line, the per-item promotion entries come first, and the
    ''' NORMAL-promotion part they return is subtracted from the line's own discount amounts below.
    ''' </summary>
    Private Shared Sub AsentarBonificacionRecargo(ByVal fl As factura_linea, ByVal M As moneda)
        Dim bonifSobreOT As Decimal = 0
        If fl.orden_id > 0 And fl.producto_id = 0 And fl.producto_stk_id = 0 And fl.trabajo_precio_id = 0 And fl.promocion_linea_id = 0 Then
            bonifSobreOT = AsentarBonifOrdenTrabajo(fl, M)
        End If
        If fl.bonificacion <> 0 Then
            Dim Importe As Decimal
            ' When the invoice is conciliado, the IVA and suntuario on the discounted part are
            ' debited back. For example, a discount of 121 at 21 % debits 21. They are rounded to cents
            ' as the revenue debit below takes them off, so the entry balances.
            If Factura.conciliado And (fl.iva <> 0 Or fl.suntuario <> 0) Then
                If Factura.conciliado Then
                    Importe = Math.Round(((fl.Moneda.Cotizar(fl.bonificacion) - bonifSobreOT) * fl.iva) / (100 + fl.iva + fl.suntuario), 2)
                    Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", fl.iva), M.CotizarDePeso(Importe * proporcion), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
                    If fl.suntuario <> 0 Then
                        Importe = Math.Round(((fl.Moneda.Cotizar(fl.bonificacion) - bonifSobreOT) * fl.suntuario) / (100 + fl.iva + fl.suntuario), 2)
                        Diario = New libro_diario(impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0), M.CotizarDePeso(Importe * proporcion), 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                        If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
                    End If
                End If
            End If

            If fl.promocion_linea_id > 0 Then
                ' Mult carries the sign of the price, and a zero price falls back to -1 on credit
                ' notes and 1 otherwise. A positive bonificacion*Mult is a discount on the
                ' promotion's cuenta_id, anything else a surcharge on cuenta_recargo_id. Example:
                ' bonificacion 10 on price 50 uses cuenta_id; -10 uses cuenta_recargo_id.
                Dim Mult As Decimal = fl.precio
                If Mult = 0 Then
                    If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        Mult = -1
                    Else
                        Mult = 1
                    End If
                End If
                ' Discount net of its own IVA and suntuario, proportioned and converted, minus the
                ' amount already posted per order item.
                Importe = M.CotizarDePeso((fl.bonificacion - fl.v_iva_bonificacion - fl.v_suntuario_bonificacion) * proporcion)
                Importe -= bonifSobreOT
                Diario = New libro_diario(IIf(fl.bonificacion * Mult > 0, fl.Promocion_linea.Promocion.cuenta_id, fl.Promocion_linea.Promocion.cuenta_recargo_id), Importe,
                                          0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            ElseIf fl.producto_id > 0 Then
                ' La bonificación propia de la línea (sin promoción) descuenta, sin impuestos, el ingreso de su producto.
                Importe = M.CotizarDePeso((fl.bonificacion - fl.v_iva_bonificacion - fl.v_suntuario_bonificacion) * proporcion)
                Diario = New libro_diario(fl.Producto.Rubro.Cuenta.ingreso, Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posts a debit per order item with a promotion that is not ANULACION, tax removed and
    ''' proporcion applied, on the promotion's discount account when positive and its surcharge
    ''' account otherwise. Vehicle orders (vehiculo_id not 0) post only work items; others also
    ''' stock products and non-CLIENTE materials. Returns the gross bonuses times proporcion of
    ''' NORMAL promotions only.
    ''' </summary>
    Private Shared Function AsentarBonifOrdenTrabajo(ByVal fl As factura_linea, ByVal M As moneda) As Decimal
        Dim Importe As Decimal
        Dim result As Decimal
        If fl.orden_id > 0 And fl.servicio_id = 0 Then
            For Each ot In fl.Orden.lst_OrdenTrabajo.FindAll(Function(x) x.promocion_linea_cliente_id > 0 AndAlso x.PromocionLineaCliente.Promocion.tipo <> "ANULACION")
                Importe = M.CotizarDePeso(ot.bonificacion_cliente * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                Diario = New libro_diario(IIf(Importe > 0, ot.PromocionLineaCliente.Promocion.cuenta_id, ot.PromocionLineaCliente.Promocion.cuenta_recargo_id),
                    Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                Diario.setAdicional("orden_trabajo_id", ot.id)
                If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
                ' Example: bonificacion_cliente 121, IVA 21 and proporcion 1 post 100 and, for a
                ' NORMAL promotion, add 121 to the result.
                If ot.PromocionLineaCliente.Promocion.tipo = "NORMAL" Then result += ot.bonificacion_cliente * proporcion
            Next
            If fl.Orden.vehiculo_id = 0 Then
                For Each osp In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.promocion_linea_id > 0 AndAlso x.PromocionLinea.Promocion.tipo <> "ANULACION")
                    Importe = M.CotizarDePeso(osp.bonificacion * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                    Diario = New libro_diario(IIf(Importe > 0, osp.PromocionLinea.Promocion.cuenta_id, osp.PromocionLinea.Promocion.cuenta_recargo_id),
                        Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_producto_stk_id", osp.id)
                    If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
                    If osp.PromocionLinea.Promocion.tipo = "NORMAL" Then result += osp.bonificacion * proporcion
                Next
                For Each omm In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece <> "CLIENTE" And x.promocion_linea_id > 0 AndAlso x.PromocionLinea.Promocion.tipo <> "ANULACION")
                    Importe = M.CotizarDePeso(omm.bonificacion * 100 / (100 + fl.iva + fl.suntuario) * proporcion)
                    Diario = New libro_diario(IIf(Importe > 0, omm.PromocionLinea.Promocion.cuenta_id, omm.PromocionLinea.Promocion.cuenta_recargo_id),
                        Importe, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_material_id", omm.id)
                    If Diario.v_Importe <> 0 Then lstDiario.Add(Diario)
                    If omm.PromocionLinea.Promocion.tipo = "NORMAL" Then result += omm.bonificacion * proporcion
                Next
            End If
        End If
        Return result
    End Function

    Private Shared Sub AsentarCostoDeVenta(ByVal fl As factura_linea, ByVal M As moneda)

        ' Cost of sale is skipped only for a VENTA that is not conciliado and whose Proceso has a
        ' proceso_id above 0. Each branch posts a balanced pair: debit the acobrar account of the
        ' relevant rubro or price account and credit its main account with the same cost, negated
        ' on credit notes.
        If Not (Factura.tipo_factura = "VENTA" And Factura.Proceso.proceso_id > 0 And Not Factura.conciliado) Then

            If fl.producto_stk_id > 0 Then
                ' Variable cost converted to M; when it comes out 0, the stored costo is used as
                ' it is.
                Dim Costo As Decimal = M.CotizarDePeso(fl.Producto_stk.v_CostoVariable)
                If Costo = 0 Then Costo = fl.Producto_stk.costo
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then Costo = Costo * -1
                Diario = New libro_diario(fl.Producto_stk.Rubro.Cuenta.acobrar, Costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
                Diario = New libro_diario(fl.Producto_stk.Producto.Rubro.cuenta_id, 0, Costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            ElseIf fl.producto_id > 0 And fl.servicio_id = 0 Then
                ' Products use gross cost times quantity; lines that also carry a service skip
                ' this branch.
                Dim Costo As Decimal = M.CotizarDePeso(fl.Producto.vCostoBruto * fl.cantidad)
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then Costo = Costo * -1
                Diario = New libro_diario(fl.Producto.Rubro.Cuenta.acobrar, Costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
                Diario = New libro_diario(fl.Producto.Rubro.cuenta_id, 0, Costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            ElseIf fl.trabajo_precio_id > 0 Then
                Dim Costo As Decimal = M.CotizarDePeso(fl.TrabajoPrecio.v_costoPesos)
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then Costo = Costo * -1
                Diario = New libro_diario(fl.TrabajoPrecio.Cuenta.acobrar, Costo, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
                Diario = New libro_diario(fl.TrabajoPrecio.cuenta_id, 0, Costo, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            ElseIf fl.orden_id > 0 And fl.servicio_id = 0 Then
                ' Calcular posibles costos
                ' Materiales
                Dim Costo As Decimal = M.CotizarDePeso(fl.Orden.v_costoConTalleres)
                If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then Costo = Costo * -1
                ' 1 Fornituras
                Dim CostoF As Decimal
                ' One pair per FORNITURA stock product, tagged with the item id.
                For Each osp In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA")
                    CostoF = M.CotizarDePeso(osp.Producto_stk.v_CostoVariable)
                    If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then CostoF = CostoF * -1
                    Diario = New libro_diario(osp.Producto_stk.Rubro.Cuenta.acobrar, CostoF, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_producto_stk_id", osp.id)
                    lstDiario.Add(Diario)
                    Diario = New libro_diario(osp.Producto_stk.Producto.Rubro.cuenta_id, 0, CostoF, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_producto_stk_id", osp.id)
                    lstDiario.Add(Diario)
                Next
                ' 2 Materiales x talleres
                For Each om In fl.Orden.lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER")
                    CostoF = M.CotizarDePeso(om.v_costo)
                    If fl.Factura.tipo_factura = "NOTA DE CREDITO" Then CostoF = CostoF * -1
                    Diario = New libro_diario(CuentaMateriales.acobrar, CostoF, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_material_id", om.id)
                    lstDiario.Add(Diario)
                    Diario = New libro_diario(CuentaMateriales.id, 0, CostoF, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_material_id", om.id)
                    lstDiario.Add(Diario)
                    Costo -= CostoF
                    ' In currency 1 each material also gets a quantity pair: debit acobrar and
                    ' credit the main materials account with om.cantidad as the amount, in the
                    ' material's own currency.
                    If M.id = 1 Then
                        Diario = Diario.Clone()
                        Diario.cuenta_id = CuentaMateriales.acobrar
                        Diario.debe = om.cantidad
                        Diario.haber = 0
                        Diario.moneda_id = om.Material.moneda_id
                        lstDiario.Add(Diario)
                        Diario = Diario.Clone()
                        Diario.cuenta_id = CuentaMateriales.id
                        Diario.debe = 0
                        Diario.haber = om.cantidad
                        lstDiario.Add(Diario)
                    End If
                Next
                ' Every work item of the order, with no promotion filter; an item whose price has
                ' no account falls back to CuentaServicio.
                For Each ot In fl.Orden.lst_OrdenTrabajo
                    Dim miCuenta As cuenta = ot.Trabajo_precio.Cuenta
                    If ot.Trabajo_precio.cuenta_id = 0 Then
                        miCuenta = CuentaServicio
                    End If
                    CostoF = M.CotizarDePeso(ot.vSubTotalCosto)
                    Diario = New libro_diario(miCuenta.acobrar, CostoF, 0, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_trabajo_id", ot.id)
                    lstDiario.Add(Diario)
                    Diario = New libro_diario(miCuenta.id, 0, CostoF, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    Diario.setAdicional("orden_trabajo_id", ot.id)
                    lstDiario.Add(Diario)
                Next

            End If

        End If

    End Sub

    Private Shared Sub AsentarInteres(ByVal fl As factura_linea, ByVal M As moneda, ByRef lstFlCtaCte As List(Of factura_linea))
        ' Only lines with interest. A service of type INTERES TARJETA posts its net interest and
        ' the IVA on it right away; any other interest line goes to lstFlCtaCte, and
        ' AsentarIntereses posts it per installment after all lines.
        If fl.interes <> 0 Then
            Dim NOCtaCte As Boolean = True
            ' 1
            If fl.servicio_id > 0 AndAlso fl.Servicio.tipo.Trim.ToUpper = "INTERES TARJETA" Then
                ' Interest minus its IVA, proportioned and converted, credited to the service's
                ' account.
                Dim Importe As Decimal = M.CotizarDePeso((fl.vInteresPeso - fl.vMontoIvaInteresPeso) * proporcion)
                Diario = New libro_diario(fl.Servicio.Cuenta.id, 0, Importe, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            Else
                NOCtaCte = False
                lstFlCtaCte.Add(fl)
            End If

            ' 2
            If NOCtaCte = True Then 'SI EL INTERES NO ES EN CTA CTE AGREGO EL IVA
                Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", fl.iva), 0, M.CotizarDePeso(fl.vMontoIvaInteresPeso * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Posts interest of the collected lines against CTA CTE payments: on credit notes every CTA
    ''' CTE payment, otherwise only those with a surcharge. Per payment, lines are grouped by IVA
    ''' rate; each rate gets one IVA credit, and the net interest is split evenly across the
    ''' installments on the interest account.
    ''' </summary>
    Private Shared Sub AsentarIntereses(ByVal lstFlCtaCte As List(Of factura_linea), ByVal M As moneda)
        Dim lstCtx As New List(Of pago)

        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            lstCtx = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo.Trim.ToUpper = "CTA CTE")
        Else
            lstCtx = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo.Trim.ToUpper = "CTA CTE" And x.recargo > 0)
        End If

        For Each pg In lstCtx
            Dim cta As cuenta = pg.Forma_pago.Cuenta
            ' Same plan choice as in AsentarPago: the smallest plan covering the installment
            ' count, if it has its own interest account.
            Dim plan As planes_financiacion = ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x) x.cuota).ToList().Find(Function(x) x.forma_pago_id = pg.forma_pago_id AndAlso x.cuota >= pg.PagoCtaCte.cuotas)
            If plan IsNot Nothing AndAlso plan.cuenta_interes_id > 0 Then
                cta = plan.CuentaInteres
            End If

            'Si el pago es en cuenta corriente y recargo en los pagos el mismo tiene que ser por cuotas y no por objeto.
            For Each ivaAgrup In (From fl In lstFlCtaCte Where fl.interes <> 0 Group By fl.iva Into Group Select iva, interesPeso = Group.Sum(Function(x) x.vInteresPeso), ivaInteresPeso = Group.Sum(Function(x) x.vMontoIvaInteresPeso)).ToList()
                'AGREGAR ASIENTOS DE IVA DE CADA LINEA
                Diario = New libro_diario(impuesto.getCuentaId("IVA", "DEBITO", ivaAgrup.iva), 0, M.CotizarDePeso(ivaAgrup.ivaInteresPeso * proporcion), Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstDiario.Add(Diario)

                For i As Integer = 1 To pg.PagoCtaCte.cuotas
                    ' Example: interest 363 including 63 of IVA, 3 installments and proporcion 1
                    ' credit 63 to IVA and 100 to each installment.
                    Dim Importe As Decimal = M.CotizarDePeso(((ivaAgrup.interesPeso - ivaAgrup.ivaInteresPeso) / pg.PagoCtaCte.cuotas) * proporcion)
                    ' Dated at the installment's due date, the first due date plus i-1 months,
                    ' instead of the invoice date.
                    Diario = New libro_diario(cta.ingreso, 0, Importe, Factura.conciliado, pg.PagoCtaCte.vencimiento.AddMonths(i - 1), Factura.proceso_id, Factura.entidad_id, M.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                    lstDiario.Add(Diario)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Links cheque movements to their stored entries: payment cheques through the LibroDiario set
    ''' in AsentarPago, then cheques on invoice lines through the one set in AsentarVenta. Each
    ''' movement gets the entry's id and is saved in the session transaction.
    ''' </summary>
    Private Shared Sub InsertarMovimientosCheques()

        ' Primero los cheques involucrados en pagos
        For Each pg In Factura.lst_Pago.Where(Function(pgos) pgos.Forma_pago.tipo = "CHEQUE TERCERO" Or pgos.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO").ToList()
            ' Obtener el libro_diario del cheque e insertar el movimiento_cheque para el asiento de 
            pg.ChequeMovimiento.libro_diario_id = pg.ChequeMovimiento.LibroDiario.id
            pg.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

        ' Traer los servicios y rellenar los faltantes, desde los factura_linea
        Factura.PrecargarChequesDeLineas()

        ' SEGUNDO los cheques involucrados con cheques vendidos en linea
        For Each fl In Factura.lst_FacturaLinea.Where(Function(l) l.Cheque_Movimiento.Cheque.id > 0).ToList()
            ' Obtener el libro_diario del cheque e insertar el movimiento_cheque para el asiento de 
            fl.Cheque_Movimiento.libro_diario_id = fl.Cheque_Movimiento.LibroDiario.id
            fl.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

    End Sub

    ' Entrega
    ' Asiento contrario a AsentarVenta
    ''' <summary>
    ''' Entrega Cheque Contablemente. Un par de asientos, crea el Movimiento_cheque para crear una relación con estos asientos y se actualiza el movimiento del cheque
    ''' </summary>
    ''' <param name="cm">Movimiento_cheque que contiene el cheque a entregar</param>
    ''' <param name="Cliente">Cliente al que se le entrega</param>
    ''' <remarks></remarks>
    Public Sub EntregarChequeContable(ByVal cm As cheque_movimiento, ByVal Cliente As cliente)
        ' Takes the cheque's movement with the latest fechahora strictly before its last movement;
        ' the entry of that earlier movement gives the account to debit.
        Dim cuenta = cm.Cheque.lstChequeMovimiento.OrderByDescending(Function(mov) mov.fechahora).Where(Function(mov) mov.fechahora < cm.Cheque.vUltimoMovimiento.fechahora).FirstOrDefault()
        If cuenta Is Nothing Then Throw New Exception("No se encontró el movimiento anterior del cheque. Consulte con el administrador del sistema.")
        Dim IdCta As Integer = cuenta.LibroDiario.cuenta_id
        ' Antes del movimiento de entrega, buscar el movimiento de donde se sacó el cheque
        If IdCta > 0 Then
            Dim lstD As New List(Of libro_diario)
            ' Process type: the type of a service on that account whose type contains CHEQUE, else
            ' DEVOLUCION CHEQUE.
            Dim servI As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.cuenta_id = IdCta And x.tipo.ToUpper.Contains("CHEQUE"))
            Dim tipoProc As String = "DEVOLUCION CHEQUE"
            If servI IsNot Nothing Then
                tipoProc = servI.tipo
            End If
            Dim Prc As proceso = New proceso(tipoProc, cm.Cheque.nro_cheque, cm.fechahora, "")
            ' The process is inserted first so both entries carry its id.
            Prc.Insert(getConn, gettrn)
            ' Deberes de la cuenta que saca el cheque
            Dim Diario As libro_diario = New libro_diario(IdCta, cm.Cheque.importe, 0, cm.Cheque.vConciliado, FechaHoy, Prc.id, Cliente.id, 1, True, cm.Cheque.nro_cheque)
            lstD.Add(Diario)
            ' Haberes de cheques de terceros
            Dim miCta = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) (x.tipo.ToUpper = "CHEQUE TERCERO" Or x.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And x.cuenta_id > 0)
            If miCta Is Nothing Then Throw New Exception("No se encontró la forma de pago para CHEQUE DE TERCEROS.")
            Diario = New libro_diario(miCta.cuenta_id, 0, cm.Cheque.importe, cm.Cheque.vConciliado, cm.Cheque.vencimiento, Prc.id, Cliente.id, 1, True, cm.Cheque.nro_cheque)
            lstD.Add(Diario)
            libro_diario.AsientoContable(lstD, getConn, gettrn)
            ' The movement keeps the credit entry's id, read after AsientoContable has run.
            cm.libro_diario_id = Diario.id
            ' Marcarlo como entregado
            cm.Update(getConn, gettrn)
        Else
            ' A previous movement whose entry has no positive account stops the handover here,
            ' before any process or entry is created.
            Throw New Exception("No se encontró la cuenta contable para registrar la operación. Consulte con el administrador del sistema.")
        End If
    End Sub

#End Region

#Region "Permisos"

    ''' <summary>
    ''' Lists the client's open advance balances as unsaved pagos, one per peso ANTICIPO forma de
    ''' pago applicable to CLIENTE with a non-zero balance across all company branches. importe is
    ''' the negated balance and EstadoFila N marks the pago as new. Returns an empty list when no
    ''' balance is open.
    ''' </summary>
    Public Shared Function getSaldosAFavorCliente(ByVal VariableSesion As modEntities.ClsVariablesSesion, ByVal Cliente As cliente, Optional ByVal conciliado As Boolean? = Nothing) As List(Of pago)
        ' As in VentaContable, the session passed in becomes the process-wide instance used for
        ' the balance queries.
        modEntities.ClsVariablesSesion.Instancia = VariableSesion
        Dim Pagos As New List(Of pago)
        Dim pag As pago
        For Each f In modEntities.ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "ANTICIPO" And fp.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos And fp.aplicable.Contains("CLIENTE")).ToList()
            ' Consultar el saldo del cliente en el ejercicio abierto
            Dim pend As Decimal
            pend = modEntities.libro_diario.getSaldoAFecha(modEntities.ClsVariablesSesion.Instancia.getConn, f.cuenta_id, Nothing, True, Cliente.id, conciliado, modEntities.ClsVariablesSesion.Instancia.Empresa.Sucursales.Select(Function(x) x.id).ToList(), Nothing)
            If pend <> 0 Then
                pag = New modEntities.pago()
                pag.Forma_pago = f
                pag.forma_pago_id = f.id
                pag.importe = pend * -1
                pag.EstadoFila = "N"c
                Pagos.Add(pag)
            End If
        Next
        Return Pagos
    End Function

#End Region

End Class
