' Manages benefit orders, which are stored as factura records. It loads a filtered list of orders
' and attaches their lines, payments, cuenta corriente data, clients and providers. It saves a new
' order with its proceso, lines, payments and ledger entries, and it changes the seller or number,
' deletes an order, computes a first due date and opens reports. Most instance methods read and
' write the lazily created Factura property and use the connection and transaction inherited from
' ClsMain. Under Option Compare Text, = and <> on strings ignore case, but String.Replace and
' Contains stay case-sensitive.
Option Compare Text
Imports modEntities
Imports modFunciones
Imports modEcom

''' <summary>
''' Wraps one working order in Factura, plus a list of orders in lstOrdenesBeneficio, with the
''' database work for each operation.
''' </summary>
Public Class ClsOrdenBeneficio
    Inherits ClsMain
    Public Sub New()
        ' Starts MotivoEcom as an empty string, because it is only assigned later when the ECOM
        ' branch of PersistirOrdenBeneficio runs.
        MotivoEcom = ""
    End Sub
    Private Property _Cliente As cliente
    ''' <summary>
    ''' The getter creates an empty instance whenever the backing value is Nothing, so reads never
    ''' return Nothing. Assigning Nothing makes the next read return a fresh object. Proveedor,
    ''' Factura and lstOrdenesBeneficio follow the same pattern.
    ''' </summary>
    Public Property Cliente As cliente
        Get
            If _Cliente Is Nothing Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
        Set(value As cliente)
            _Cliente = value
        End Set
    End Property
    Private Property _Proveedor As proveedor
    Public Property Proveedor As proveedor
        Get
            If _Proveedor Is Nothing Then
                _Proveedor = New proveedor
            End If
            Return _Proveedor
        End Get
        Set(value As proveedor)
            _Proveedor = value
        End Set
    End Property
    Private Property _Factura As factura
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
    Private Property _lstOrdenesBeneficio As List(Of factura)
    Public Property lstOrdenesBeneficio As List(Of factura)
        Get
            If _lstOrdenesBeneficio Is Nothing Then
                _lstOrdenesBeneficio = New List(Of factura)
            End If
            Return _lstOrdenesBeneficio
        End Get
        Set(value As List(Of factura))
            _lstOrdenesBeneficio = value
        End Set
    End Property
    ''' <summary>
    ''' Loads orders with a fixed number of batched queries instead of one query per order: first
    ''' the orders, then lines and payments by order id, then cta cte rows by payment id, then
    ''' clients and providers by distinct id. Everything is matched up in memory afterwards. The
    ''' optional filters are passed to factura.GetOrdenesBeneficio exactly as received.
    ''' </summary>
    Public Sub ObtenerOrdenesBeneficio(desde As Date, hasta As Date, Optional ByVal sucursalId As Integer = 0, Optional ByVal proveedorId As Integer = 0, Optional ByVal entidadId As Integer = 0, Optional ByVal anulados As Boolean? = Nothing)
        lstOrdenesBeneficio = factura.GetOrdenesBeneficio(ClsVariablesSesion.Instancia.getConn, entidadId, proveedorId, sucursalId, desde, hasta, anulados)
        Dim lstIDS = lstOrdenesBeneficio.[Select](Function(f) f.id).ToList
        Dim lstFacturaLinea = factura_linea.FillListByFacturaIDS(lstIDS, ClsVariablesSesion.Instancia.getConn)
        Dim lstPagos = pago.FillListByFacturaIds(lstIDS, ClsVariablesSesion.Instancia.getConn)
        ' Has to run after the payments are loaded, because it is keyed by payment ids rather than
        ' order ids.
        Dim lstPagoCtaCte = pago_ctacte.FillListByPagoIds(lstPagos.[Select](Function(p) p.id).ToList, ClsVariablesSesion.Instancia.getConn)
        Dim lstClientes = cliente.FillListByClienteIds(lstOrdenesBeneficio.[Select](Function(f) f.entidad_id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        Dim lstproveedores = proveedor.FillListByIDS(lstOrdenesBeneficio.[Select](Function(f) f.proveedor_id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        ' Find returns Nothing when no client or provider has the matching id, so an order's
        ' Cliente or Proveedor can end up Nothing here.
        For Each sc As factura In lstOrdenesBeneficio
            sc.Cliente = lstClientes.Find(Function(c) c.id = sc.entidad_id)
            sc.Proveedor = lstproveedores.Find(Function(p) p.id = sc.proveedor_id)
            sc.lst_FacturaLinea = lstFacturaLinea.Where(Function(l) l.factura_id = sc.id).ToList
            sc.lst_Pago = lstPagos.Where(Function(p) p.factura_id = sc.id).ToList
            For Each p In sc.lst_Pago
                ' Only the first matching cta cte row is kept for each payment. A payment with no
                ' row gets Nothing.
                p.PagoCtaCte = lstPagoCtaCte.Find(Function(pc) pc.pago_id = p.id)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Inserts the order and everything attached to it using gettrn, but never opens, commits or
    ''' rolls back that transaction. The caller must have it open and must finish it. The steps run
    ''' in order because each insert needs the id produced by the one before.
    ''' </summary>
    Public Sub PersistirOrdenBeneficio()
        With Factura
            'AJUSTE NRO DE FACTURA (POR ELIMINACIÓN DE ÚLTIMO NRO INGRESANDO UNO MANUAL)
            If .nroRepetido(0) Then
                ' When the current number is already taken, it is rebuilt as "PV-N". PV is
                ' Pto_vta.vNro, and N is the value from ReturnLastNroOrdenBeneficio for this point
                ' of sale, passed through CerosAIzq with width 8 and fill "0".
                Dim NroFantasia As String = FuncUtiles.CerosAIzq(.ReturnLastNroOrdenBeneficio(.pto_vta_id), 8, "0", True)
                ' Keeps the old number so that line descriptions mentioning it can be rewritten.
                ' Replace matches case-sensitively.
                Dim NroOrdenAnterior As String = .nro_factura
                .nro_factura = String.Format("{0}-{1}", .Pto_vta.vNro, NroFantasia)
                'AJUSTO EL NRO DE FACTURA EN LAS DESCRIPCIONES DE LA ORDEN
                For Each l In .lst_FacturaLinea
                    If Not String.IsNullOrEmpty(l.descripcion) Then
                        l.descripcion = l.descripcion.Replace(NroOrdenAnterior, .nro_factura)
                    End If
                Next
            End If
            '/AJUSTE NRO DE FACTURA
            'DATOS DEL PROCESO
            .Proceso = New proceso("ORDEN BENEFICIO", .nro_factura, .fecha, "")
            ' The proceso is inserted before the factura because proceso_id below is copied from
            ' the id the proceso gets on insert.
            .Proceso.observacion = .observacion
            .Proceso.Insert(getConn, gettrn)
            .entrega_local = True
            .proceso_id = .Proceso.id
            ' Marcar comisión diferida si corresponde
            If cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR > 0 Then
                ' Uses the same configuration test that PersistirAsientContableConProveedor uses
                ' to send the commission to the commission account.
                .setAdicional("comision_diferida", "1")
            End If
            ' Inserted after proceso_id is set and before the lines and payments, which then take
            ' Factura.id.
            .Insert(getConn, gettrn)
        End With
        'PERSISTO LAS LINEAS
        For Each fl In Factura.lst_FacturaLinea
            With fl
                ' Lines are inserted only after the factura, so their factura_id points to the
                ' newly generated id.
                .factura_id = Factura.id
                .Insert(getConn, gettrn)
            End With
        Next
        '/PERSISTO LAS LINEAS
        'PERSISTIR PAGO(S)
        For Each p In Factura.lst_Pago
            With p
                .factura_id = Factura.id
                ' Each payment is tied both to the order and to the order's proceso.
                .proceso_id = Factura.Proceso.id
                .Insert(getConn, gettrn)
            End With
            ' The cta cte row is inserted after its payment so it can carry the payment's new id.
            ' This happens for every payment in lst_Pago.
            p.PagoCtaCte.pago_id = p.id
            p.PagoCtaCte.Insert(getConn, gettrn)
        Next
        'PERSISTIR ASIENTO/S
        If ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.ECOM Then
            PersistirAsientContableConProveedor()
            ' INTEGRACIÓN ECOM: encolar el alta
            If ClsEcomConfig.UsaEcom Then
                ' The order is queued inside the same transaction, so a later rollback by the
                ' caller also removes the queue entry. The result is exposed through OperacionEcom
                ' and MotivoEcom.
                Dim r = ClsAltaEcom.EncolarDesdeFactura(Factura, getConn, gettrn)
                OperacionEcom = r.Operacion
                MotivoEcom = r.Motivo
            End If
        Else
            PersistirAsientContable(Factura)
        End If
    End Sub
    ''' <summary>
    ''' Set only when the ECOM branch of PersistirOrdenBeneficio runs; it stays unset otherwise.
    ''' </summary>
    Public Property OperacionEcom As ecom_alta
    Public Property MotivoEcom As String
    ''' <summary>
    ''' Builds the whole journal entry in memory and then posts it with a single AsientoContable
    ''' call. For each installment of each CTA CTE payment it adds two lines: the payment account
    ''' with the installment in the first amount position, and account 21110001, under the
    ''' provider's entity, with the installment minus the provider's share in the second. A single
    ''' commission line follows.
    ''' </summary>
    Public Sub PersistirAsientContableConProveedor()
        Dim lstLineas As New List(Of libro_diario)

        Dim linea As libro_diario
        Dim MonPeso As New moneda(1)
        Dim montoTotalPorcenCompra As Decimal
        Dim cuotaProveedor As Decimal
        For Each p In Factura.lst_Pago
            ' Any other payment type adds no lines and nothing to montoTotalPorcenCompra.
            If p.Forma_pago.tipo = "CTA CTE" Then
                ' The commission percentage comes from the order's provider, so it is the same for
                ' every payment.
                Dim PorcenCompra As Decimal = Factura.ProveedorOrdenBeneficio.vCaracteristicaProveedorComision
                ' Per-payment amounts, e.g. importe 1000, 3 cuotas and a 10 percent provider
                ' commission give montoCuota 333.33…, montoPorcenCompraPago 100 and
                ' cuotaProveedor 33.33…; cuotas of zero throws DivideByZeroException.
                Dim montoCuota As Decimal = (p.importe / p.PagoCtaCte.cuotas)
                ' Summed over every CTA CTE payment, so the service lines below use the total,
                ' or 0 when there is none.
                Dim montoPorcenCompraPago As Decimal = p.importe * PorcenCompra / 100
                montoTotalPorcenCompra += montoPorcenCompraPago
                ' Overwritten for each payment, but it is only read inside that payment's
                ' installment loop.
                cuotaProveedor = montoPorcenCompraPago / p.PagoCtaCte.cuotas
                Dim UltimoDiaMesVenc As Date
                Dim UltimoDiaMesAcred As Date
                'RECORRO LAS CUOTAS DE CADA PAGO. SU VENCIMIENTO DETERMINA CUAL ES SU MES
                For i = 1 To p.PagoCtaCte.cuotas
                    'ASI LLEVO EL DEVENGAMIENTO DE LOS INGRESOS EN EL MES QUE CORRESPONDEN. EL PAGO ES UN INGRESO DIFERIDO
                    'UNA COMPRA DEL 15/10 AL 20/10 SE RECONOCE COMO INGRESO EN EL MES DE NOVIEMBRE
                    UltimoDiaMesVenc = FuncUtiles.getUltimoDiaDelMes(p.PagoCtaCte.vencimiento.AddMonths(i - 1))
                    ' Each installment is dated at the end of its due month, and the provider line
                    ' is dated one month later. With 3 installments, i=3 uses the due date plus 2
                    ' months and plus 3 months.
                    UltimoDiaMesAcred = FuncUtiles.getUltimoDiaDelMes(p.PagoCtaCte.vencimiento.AddMonths(i))
                    If i = 1 Then
                        ' The first installment uses FuncUtiles.PrimerCuota for both the payment
                        ' amount and the provider share. Later installments use the plain
                        ' quotients montoCuota and cuotaProveedor.
                        Dim montoPrimerCuota As Decimal = FuncUtiles.PrimerCuota(p.importe, p.PagoCtaCte.cuotas)
                        linea = New libro_diario(p.Forma_pago.cuenta_id, montoPrimerCuota, 0, Factura.conciliado, UltimoDiaMesVenc, Factura.proceso_id, Factura.entidad_id, MonPeso.id, Factura.reg_real, Factura.nro_factura, i, p.PagoCtaCte.cuotas)
                        lstLineas.Add(linea)
                        'Cuenta Proveedores (por Cta Cte) 21110001
                        Dim montoPrimerCuotaProveedor As Decimal = FuncUtiles.PrimerCuota(montoPorcenCompraPago, p.PagoCtaCte.cuotas)
                        ' The entity here is the provider's entity, not the member's entity used
                        ' on the payment-account line.
                        linea = New libro_diario(21110001, 0, montoPrimerCuota - montoPrimerCuotaProveedor, Factura.conciliado, UltimoDiaMesAcred, Factura.proceso_id, Factura.ProveedorOrdenBeneficio.entidad_id, MonPeso.id, Factura.reg_real, Factura.nro_factura, i, p.PagoCtaCte.cuotas)
                        lstLineas.Add(linea)
                    Else
                        ' Using the figures above (1000, 3 installments, 10 percent), each later
                        ' installment puts 333.33… in the payment account and 333.33… − 33.33… =
                        ' 300 in 21110001.
                        linea = New libro_diario(p.Forma_pago.cuenta_id, montoCuota, 0, Factura.conciliado, UltimoDiaMesVenc, Factura.proceso_id, Factura.entidad_id, MonPeso.id, Factura.reg_real, Factura.nro_factura, i, p.PagoCtaCte.cuotas)
                        lstLineas.Add(linea) 'positivo
                        'Cuenta Proveedores (por Cta Cte) 21110001
                        linea = New libro_diario(21110001, 0, montoCuota - cuotaProveedor, Factura.conciliado, UltimoDiaMesAcred, Factura.proceso_id, Factura.ProveedorOrdenBeneficio.entidad_id, MonPeso.id, Factura.reg_real, Factura.nro_factura, i, p.PagoCtaCte.cuotas)
                        lstLineas.Add(linea)
                    End If
                Next
            End If
        Next
        ' Evaluates to 0 when the parameter is zero or negative, which means "use each service's
        ' own account".
        Dim CuentaComisionFacturarId As Integer = If(cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR > 0, cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR, 0)
        'LINEAS
        For Each fl In Factura.lst_FacturaLinea
            ' Only lines with a positive servicio_id count. If there are none, no line carries
            ' montoTotalPorcenCompra.
            If fl.servicio_id > 0 Then
                ' When a commission account is configured, it takes priority over the service's
                ' own account.
                Dim CuentaDestinoServ As Integer = If(CuentaComisionFacturarId > 0, CuentaComisionFacturarId, fl.Servicio.cuenta_id)
                ' The whole montoTotalPorcenCompra is credited once, on the first service line.
                linea = New libro_diario(CuentaDestinoServ, 0, montoTotalPorcenCompra, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, MonPeso.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura, 0, 0)
                lstLineas.Add(linea)
                Exit For
            End If
        Next
        ' Posts the lines through the session's connection and transaction objects rather than the
        ' inherited getConn and gettrn.
        libro_diario.AsientoContable(lstLineas, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
    End Sub
    ''' <summary>
    ''' Calls ClsVentaContable.VentaContable once for each distinct currency, working from Factura.
    ''' The currencies are currency 1 plus each payment method's currency, deduplicated by id with
    ''' the first kept. For example, payments in currencies 1, 2 and 2 produce calls for 1 and 2.
    ''' </summary>
    Public Sub PersistirAsientContable(ByVal FacOrdenBeneficio As factura)
        Dim lstMonedas As New List(Of moneda)
        ' Currency 1 is always processed, even when the order has no payments.
        lstMonedas.Add(New moneda(1))
        'PAGOS
        lstMonedas.AddRange(Factura.lst_Pago.[Select](Function(p) p.Forma_pago.Moneda).ToList)
        For Each m In (From mo In lstMonedas Group By mo.id Into Group Select Group.First()).ToList
            ClsVentaContable.VentaContable(Factura, m, ClsVariablesSesion.Instancia, Nothing)
        Next
    End Sub
    'MODIFICACIONES
    Public Function ActualizarVenderorOrdenBeneficio(ByRef vendedorNuevo As usuario, ByRef vendedorAnterior As usuario) As Boolean
        ' Runs in its own transaction: it updates the seller, writes a log entry with the order
        ' id, and commits. Any exception rolls back, shows the message and returns False. Factura
        ' keeps the new seller in memory even after a rollback.
        IniciarTrn()
        Try
            Factura.usuario_id = vendedorNuevo.id
            Factura.Usuario = vendedorNuevo
            Factura.Update(getConn, gettrn)

            Dim msjLog As String = ""
            msjLog &= "Vendedor Cambiado: " & vendedorAnterior.ApeyNom & " por " & vendedorNuevo.ApeyNom
            If msjLog.Trim.Length > 0 Then
                With New log("MODIFICACION VENDEDOR ORDEN BENEFICION", "factura", msjLog)
                    .setAdicional("id", Factura.id)
                    .Insert(getConn, gettrn)
                End With
            End If
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show("No se pudo modificar el vendedor de la orden de beneficio." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function
    'Si la orden ya fue informada a ECOM Y tiene nro recibido ahi, NO se puede modificar el nro.
    ''' <returns>True si el número fue cambiado, False en cualquier caso de cancelación/error.</returns>
    Public Function ModificarNroOrdenBeneficio() As Boolean
        ' An order that has not been saved yet (id 0) is rejected without any message.
        If Factura.id = 0 Then Return False
        Dim lstEcom As List(Of ecom_alta) = ecom_alta.FillListByFactura(Factura.id, getConn)
        ' A single ECOM record in state "ENVIADA" blocks the change. The comparison ignores case.
        If lstEcom.Exists(Function(x As ecom_alta) x.estado = "ENVIADA") Then
            MessageBox.Show($"La orden de beneficio {Factura.nro_factura} ya fue informada a ECOM con ese número." & vbCrLf &
                            "No se puede modificar el número: primero hay que darla de baja en ECOM.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' The PV prefix is the text before the first "-". For example, "0003-00000125" gives
        ' "0003". Text without a dash, such as "125", has length 3, so the point of sale's vNro is
        ' used instead.
        Dim nroPV As String = Factura.nro_factura.Split("-"c)(0)
        If nroPV.Length <> 4 Then
            nroPV = Factura.Pto_vta.vNro
        End If
        Dim frm As Form = New FrmIngresar($"Punto de venta {nroPV}. Indique el nuevo número de la orden:", "Nro Orden de Beneficio", vCorrelativoOrdenBeneficio(Factura.nro_factura), "S"c, 0D, True, True)
        Call modEstilos.ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False
        ' The dialog returns the typed text through its Tag property. A Nothing Tag converts to an
        ' empty string, which then fails the numeric check.
        Dim inputBox As String = CStr(frm.Tag).Trim
        ' Accepts values from 1 to 99999999. Decimals pass this check, and Convert.ToInt32 then
        ' rounds half to even, so "12.5" becomes 12 and "13.5" becomes 14.
        If Not (IsNumeric(inputBox) AndAlso CDec(inputBox) > 0) OrElse CDec(inputBox) > 99999999 Then
            MessageBox.Show("El número de la orden debe ser un valor numérico entre 1 y 99999999.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Dim nroOrdenAnterior As String = Factura.nro_factura
        Dim nroOrdenNuevo As String = $"{nroPV}-{FuncUtiles.CerosAIzq(Convert.ToInt32(CDec(inputBox)).ToString(), 8, "0", True)}"
        ' Entering the current number ends the method silently, with no update and no message.
        If nroOrdenNuevo = nroOrdenAnterior Then Return False
        ' The duplicate check runs on a clone, so Factura is left unchanged if the user cancels
        ' later.
        Dim facOrdenBnf As factura = Factura.Clone()
        facOrdenBnf.nro_factura = nroOrdenNuevo
        If facOrdenBnf.nroRepetido(0) Then
            MessageBox.Show($"No puede utilizar el número {nroOrdenNuevo} porque ya existe otra orden de beneficio con ese número.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' The default button is No, so pressing Enter cancels.
        If MessageBox.Show($"¿Confirma cambiar el número de la orden de beneficio {nroOrdenAnterior} por {nroOrdenNuevo}?", 'pregunta
                           "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then Return False

        Dim retorno As Boolean = False
        IniciarTrn()
        Try
            ' The factura is updated before the sync step, so SincronizarNroOrdenBeneficio reads
            ' the new number from .nro_factura and receives only the old one as an argument.
            Factura.nro_factura = nroOrdenNuevo
            Factura.Update(getConn, gettrn)

            SincronizarNroOrdenBeneficio(nroOrdenAnterior, lstEcom)
            With New log("MODIFICACION NUMERO ORDEN BENEFICIO", "factura", Factura.id, $"Nro anterior: {nroOrdenAnterior} - Nro nuevo: {nroOrdenNuevo}")
                .Insert(getConn, gettrn)
            End With

            gettrn.Commit()
            retorno = True

        Catch ex As Exception
            gettrn.Rollback()
            ' The database has been rolled back, so the in-memory number is restored to match it.
            Factura.nro_factura = nroOrdenAnterior
            MessageBox.Show($"No se pudo modificar el número de la orden de beneficio.{vbCrLf}{ex.Message}",
                           "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' The success message is shown only after the commit, outside the Try.
        If retorno Then
            MessageBox.Show($"El número de la orden de beneficio se modificó correctamente.{vbCrLf}Anterior: {nroOrdenAnterior}{vbCrLf}Nuevo: {nroOrdenNuevo}",
                            "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return retorno
    End Function
    ''' <summary>Cualquier número (con PV o no) lo convierte a su versión "pura", es decir, sin el PV.</summary>
    Private Function vCorrelativoOrdenBeneficio(ByVal nroFactura As String) As String
        ' For example, "0003-00000125" becomes "00000125", "125" stays "125", and Nothing becomes
        ' "".
        Dim ret As String = If(nroFactura, "").Trim()
        Dim idx As Integer = ret.IndexOf("-")
        If idx > -1 Then ret = ret.Substring(idx + 1)
        Return ret
    End Function
    ''' <summary>
    ''' Runs inside the transaction opened by ModificarNroOrdenBeneficio and changes every stored
    ''' copy of the old number to Factura's new one. That covers the proceso, the journal entries,
    ''' line descriptions, receipt lines and ECOM records.
    ''' </summary>
    Private Sub SincronizarNroOrdenBeneficio(nroAnterior As String, lstEcom As List(Of ecom_alta))
        With Factura
            ' proceso
            If .Proceso.id > 0 AndAlso .Proceso.comprobante <> .nro_factura Then
                .Proceso.comprobante = .nro_factura
                .Proceso.Update(getConn, gettrn)
            End If
            ' asientos
            Dim libDiarios As New List(Of libro_diario)
            ' Journal entries are gathered from three sources: the order's proceso, the
            ' cancellation proceso when anulado is positive, and entries filed under the old
            ' number for the member's and the provider's entities.
            libDiarios.AddRange(.Proceso.lst_libro_diario)
            If .anulado > 0 Then libDiarios.AddRange(.ProcesoAnulacion.lst_libro_diario)
            Dim objcGetLibroDiario As Integer() = {.entidad_id, .ProveedorOrdenBeneficio.entidad_id}
            ' Distinct stops the same entity from being queried twice, and a zero id is skipped.
            For Each entidadId As Integer In objcGetLibroDiario.Distinct().ToList()
                If entidadId > 0 Then
                    libDiarios.AddRange(libro_diario.FillListByComprobantes(New List(Of String) From {nroAnterior}, getConn, entidadId, 0, Nothing))
                End If
            Next
            ' Grouping by id makes an entry found through more than one source get updated only
            ' once. Entries with id 0 are skipped.
            For Each ld In libDiarios.GroupBy(Function(x) x.id).[Select](Function(g) g.First).ToList()
                If ld.id > 0 AndAlso ld.comprobante <> .nro_factura Then
                    ld.comprobante = .nro_factura
                    ld.Update(getConn, gettrn)
                End If
            Next
            ' lineas de la orden con su nro en la descripcion
            For Each ordenBnfcoLin In .lst_FacturaLinea
                ' Contains and Replace are case-sensitive here, unlike the = comparison used for
                ' receipt lines below.
                If Not String.IsNullOrEmpty(ordenBnfcoLin.descripcion) AndAlso ordenBnfcoLin.descripcion.Contains(nroAnterior) Then
                    ordenBnfcoLin.descripcion = ordenBnfcoLin.descripcion.Replace(nroAnterior, .nro_factura)
                    ordenBnfcoLin.Update(getConn, gettrn)
                End If
            Next
            ' recibo_linea
            For Each rl In recibo_linea.FillListByFactura(.id, getConn)
                If rl.comprobante = nroAnterior Then
                    rl.comprobante = .nro_factura
                    rl.Update(getConn, gettrn)
                End If
            Next
        End With
        ' ecom
        For Each ecom In lstEcom
            ' Every ECOM record of the order is updated. Orders with an "ENVIADA" record were
            ' already stopped in the caller.
            ClsAltaEcom.ActualizarComprobante(ecom, Factura, getConn, gettrn)
        Next
    End Sub
    Public Function EliminarOrdenBeneficio() As Boolean
        ' Deletion is refused for unsaved orders, for orders included in a payment order, and for
        ' orders with a sent ECOM record.
        If Factura.id = 0 Then Return False
        If Factura.lst_OrdenPagoLinea.Any Then
            Dim nrosOrdenPago As String = String.Join(" | ", Factura.lst_OrdenPagoLinea.[Select](Function(x) x.Orden_pago.vNroOrden).Distinct())
            MessageBox.Show($"La orden de beneficio está incluida en la/s Orden/es de Pago Nro: {nrosOrdenPago}." & vbCrLf &
                            "Primero hay que eliminar esa/s orden/es de pago.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim lstEcom As List(Of ecom_alta) = ecom_alta.FillListByFactura(Factura.id, getConn)
        If lstEcom.Exists(Function(x As ecom_alta) x.estado = "ENVIADA") Then
            MessageBox.Show($"La orden de beneficio {Factura.nro_factura} ya fue informada a ECOM." & vbCrLf &
                            "No se puede eliminar: primero hay que darla de baja en ECOM.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' The same summary text appears in the confirmation dialog and is stored in the deletion
        ' log.
        Dim info As String = $"Orden {Factura.nro_factura} del {Factura.fecha:dd/MM/yyyy}" &
                         $" - Socio: {Factura.AyNentidad}" &
                         $" - Proveedor: {Factura.ProveedorOrdenBeneficio.razon_social}" &
                         $" - Importe: {$"{Factura.v_TotalFactura:C2}"}"
        If MessageBox.Show($"¿Confirma ELIMINAR definitivamente la orden de beneficio?{vbCrLf}{vbCrLf}{info}{vbCrLf}{vbCrLf}La acción no se puede deshacer.", 'pregunta
                           "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then Return False
        Dim retorno As Boolean = False
        IniciarTrn()
        Try
            ' The log is written first but inside the transaction, so it is rolled back too if the
            ' deletion fails.
            Dim logEliminarOB As New log("ELIMINACION ORDEN BENEFICIO", "factura", Factura.id, info)
            logEliminarOB.Insert(getConn, gettrn)
            ' Only ECOM records that were never sent remain at this point, and they are deleted.
            For Each e In lstEcom
                e.Delete(getConn, gettrn)
            Next
            Dim fclass As New ClsFacturaVta
            fclass.Factura = Factura
            ' The actual removal is delegated to ClsFacturaVta.EliminarFactura. The transaction is
            ' committed only when it returns True, and a False result rolls back without a message
            ' from this method.
            If fclass.EliminarFactura() Then
                gettrn.Commit()
                retorno = True
            Else
                gettrn.Rollback()
            End If
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show($"No se pudo eliminar la orden de beneficio.{vbCrLf}{ex.Message}",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        If retorno Then
            MessageBox.Show("La orden de beneficio se eliminó correctamente.",
                            "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return retorno
    End Function
    Public Function getPrimerVencimientoOrdenBeneficio() As DateTime
        Dim result As Date
        ' The day of the current date decides the month. With DiaCambioMes 20, day 15 gives
        ' get_LastDay of the current month, while days 20 and later give get_LastDay of the next
        ' month.
        Dim DiaCambioMes As Integer = cfg_Configuracion.Param_DIA_CAMBIO_MES_VENCIMIENTO
        If ClsVariablesSesion.Instancia.FechaHoy.Day < DiaCambioMes Then
            result = get_LastDay(ClsVariablesSesion.Instancia.FechaHoy)
        Else
            result = get_LastDay(ClsVariablesSesion.Instancia.FechaHoy.AddMonths(1))
        End If
        Return result
    End Function
    ''' <summary>
    ''' Shared, so no instance is needed. It loads the order into the report and opens the viewer
    ''' without blocking.
    ''' </summary>
    Public Shared Sub ImprimirOrdenBeneficio(ByVal OrdenBeneficio As factura)
        Dim f As New modReportes.FrmConsultaReports
        Dim r As New modReportes.rptOrdenBeneficio
        r.CargarDatos(OrdenBeneficio)
        f.ReportViewer1.Report = r
        f.ReportViewer1.RefreshReport()
        f.Show()
    End Sub
    ''' <summary>
    ''' Works the same way as ImprimirOrdenBeneficio, but uses the member-registration report for a
    ''' client.
    ''' </summary>
    Public Shared Sub ImprimirSolicitudAltaSocio(ByVal Socio As cliente)
        Dim f As New modReportes.FrmConsultaReports
        Dim r As New modReportes.rptSolicitudAltaSocio
        r.CargarDatos(Socio)
        f.ReportViewer1.Report = r
        f.ReportViewer1.RefreshReport()
        f.Show()
    End Sub
End Class
