' Manages benefit orders, which are stored as factura records, covering loading, saving, editing,
' deleting and printing them. Every comparison with = or <> on strings in this file ignores case,
' because of Option Compare Text; .NET methods such as Contains and Replace are not affected. Most
' instance methods work on the shared Factura property and the connection and transaction
' inherited from ClsMain. PersistirOrdenBeneficio writes inside a transaction it neither opens nor
' commits, so the caller owns it. The editing methods each open their own transaction, ask the
' user through dialogs, and commit or roll back.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modWebServices
Imports modEcom
Imports modEstilos
Imports modReportes

Public Class ClsOrdenBeneficio
    Inherits modEntities.ClsMain

    Private Property _Cliente As cliente
    ''' <summary>
    ''' The getter creates an empty cliente on first read, so it never returns Nothing. Setting
    ''' Nothing makes the next read build a new empty object. Proveedor, Factura and
    ''' lstOrdenesBeneficio follow the same pattern.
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
    ''' Loads the orders first. It then fetches lines, payments, current-account data, clients and
    ''' providers with one query each, keyed by the collected ids. Finally it attaches these to each
    ''' order in memory, so there is no query per order.
    ''' </summary>
    Public Sub ObtenerOrdenesBeneficio(desde As Date, hasta As Date, Optional sucursalId As Integer = 0, Optional proveedorId As Integer = 0, Optional entidadId As Integer = 0, Optional anulados As Boolean? = Nothing)
        lstOrdenesBeneficio = factura.GetOrdenesBeneficio(ClsVariablesSesion.Instancia.getConn, entidadId, proveedorId, sucursalId, desde, hasta, anulados)
        ' FACTURA_LINEA
        Dim ids As List(Of Integer) = lstOrdenesBeneficio.Select(Function(f) f.id).ToList
        Dim lstFacturaLinea = factura_linea.FillListByFacturaIDS(ids, ClsVariablesSesion.Instancia.getConn)
        ' PAGO
        Dim lstPago = pago.FillListByFacturaIds(ids, ClsVariablesSesion.Instancia.getConn)
        ' PAGO_CTACTE
        Dim lstpagoCtaCte = pago_ctacte.FillListByPagoIds(lstPago.Select(Function(p) p.id).ToList, ClsVariablesSesion.Instancia.getConn)
        ' CLIENTE/SOCIO
        Dim lstCliente = cliente.FillListByClienteIds(lstOrdenesBeneficio.Select(Function(f) f.entidad_id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        ' PROVEEDOR
        Dim lstProveedor = proveedor.FillListByIDS(lstOrdenesBeneficio.Select(Function(f) f.proveedor_id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)

        '================================================================================================================================================================
        '                                                        FILTRO
        '================================================================================================================================================================
        For Each unaOrden In lstOrdenesBeneficio
            ' List.Find returns Nothing when no client or provider matches, and that Nothing is
            ' what gets assigned.
            unaOrden.Cliente = lstCliente.Find(Function(c) c.id = unaOrden.entidad_id)
            unaOrden.Proveedor = lstProveedor.Find(Function(p) p.id = unaOrden.proveedor_id)
            unaOrden.lst_FacturaLinea = lstFacturaLinea.Where(Function(l) l.factura_id = unaOrden.id).ToList
            unaOrden.lst_Pago = lstPago.Where(Function(p) p.factura_id = unaOrden.id).ToList
            For Each unPago In unaOrden.lst_Pago
                ' Only the first pago_ctacte found for each payment is attached; any others with
                ' the same pago_id are ignored.
                unPago.PagoCtaCte = lstpagoCtaCte.Find(Function(pc) pc.pago_id = unPago.id)
            Next
        Next

    End Sub

    Public Sub PersistirOrdenBeneficio()
        With Factura
            ' When the number is already taken, it is replaced by the next one from
            ' ReturnLastNroOrdenBeneficio. That value goes through CerosAIzq with width 8 and
            ' filler "0", prefixed by the point of sale. Any line description that quoted the old
            ' number is rewritten to match.
            If .nroRepetido Then
                Dim vNro As String = CerosAIzq(.ReturnLastNroOrdenBeneficio(.pto_vta_id), 8, "0")
                Dim prevNro = .nro_factura
                .nro_factura = String.Format("{0}-{1}", .Pto_vta.vNro, vNro)
                For Each l In .lst_FacturaLinea.Where(Function(x) Not String.IsNullOrEmpty(x.descripcion))
                    l.descripcion = l.descripcion.Replace(prevNro, .nro_factura)
                Next
            End If
            ' The process is inserted before the factura so that its id can be stored in
            ' proceso_id.
            .Proceso = New proceso("ORDEN BENEFICIO", .nro_factura, .fecha)
            .Proceso.observacion = .observacion
            .Proceso.Insert(getConn, gettrn)
            .entrega_local = True
            .proceso_id = .Proceso.id
            ' This is the same parameter that makes PersistirAsientContableConProveedor credit the
            ' commission account instead of the service account.
            If cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR > 0 Then
                .setAdicional("comision_diferida", "1")
            End If
            .Insert(getConn, gettrn)
        End With

        ' Lines and payments are inserted only after the factura, because they need Factura.id.
        ' Each payment's PagoCtaCte is inserted after its pago so it can take pago_id. This means
        ' every payment here must carry a PagoCtaCte object.
        For Each ifl In Factura.lst_FacturaLinea
            ifl.factura_id = Factura.id
            ifl.Insert(getConn, gettrn)
        Next
        For Each ip In Factura.lst_Pago
            ip.factura_id = Factura.id
            ip.proceso_id = Factura.Proceso.id
            ip.Insert(getConn, gettrn)
            ip.PagoCtaCte.pago_id = ip.id
            ip.PagoCtaCte.Insert(getConn, gettrn)
        Next

        ' In the provider project, this posts its own entries and may queue the order for ECOM,
        ' leaving the outcome in OperacionEcom and MotivoEcom. Any other project goes through the
        ' per-currency sales posting instead.
        If ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.AltaOrdenBeneficioProveedor Then
            PersistirAsientContableConProveedor()
            If ClsEcomConfig.UsaEcom Then
                Dim resEcom = ClsAltaEcom.EncolarDesdeFactura(Factura, getConn, gettrn)
                OperacionEcom = resEcom.Operacion
                MotivoEcom = resEcom.Motivo
            End If
        Else
            PersistirAsientContable(Factura)
        End If
    End Sub

    ''' <summary>
    ''' OperacionEcom and MotivoEcom are set only on the ECOM path of PersistirOrdenBeneficio;
    ''' MotivoEcom stays empty otherwise.
    ''' </summary>
    Public Property OperacionEcom As ecom_alta
    Public Property MotivoEcom As String = ""

    ''' <summary>
    ''' Builds one journal entry set for the order. For each current-account payment and each
    ''' installment, it debits the payment's account for the member and credits account 21110001 for
    ''' the provider, net of the provider's commission. It then adds a single commission credit and
    ''' posts everything together.
    ''' </summary>
    Public Sub PersistirAsientContableConProveedor()
        Dim lstLd As New List(Of libro_diario)
        Dim LD As libro_diario
        Dim unaMoneda As New moneda(1)

        Dim decServicios As Decimal

        For Each p In Factura.lst_Pago
            ' Payments of any other type add neither ledger lines nor commission.
            If p.Forma_pago.tipo = "CTA CTE" Then
                'Forma de pago en cta cte, parto la comision en 2
                Dim CaracteristicaProveedorComision As Decimal = Factura.ProveedorOrdenBeneficio.vCaracteristicaProveedorComision
                ' cuotas must be greater than zero, because Decimal division by zero throws.
                ' Example: importe 1000, 3 cuotas, 10% commission gives an installment of about
                ' 333.33, a payment commission of 100, and a per-installment commission of about
                ' 33.33.
                Dim tmpImporte As Decimal = p.importe / p.PagoCtaCte.cuotas
                Dim decServiciosPago As Decimal = p.importe * CaracteristicaProveedorComision / 100
                decServicios += decServiciosPago
                Dim decServiciosCuota As Decimal = decServiciosPago / p.PagoCtaCte.cuotas

                Dim fechaPrimerVencimiento As Date
                Dim fechaSegundoVencimiento As Date

                For cuota As Integer = 1 To p.PagoCtaCte.cuotas
                    ' If vencimiento falls in month M, installment n is debited on the last day of
                    ' month M+n-1. The matching provider credit is dated one month later.
                    fechaPrimerVencimiento = getUltimoDiaDelMes(p.PagoCtaCte.vencimiento.AddMonths(cuota - 1))
                    fechaSegundoVencimiento = getUltimoDiaDelMes(p.PagoCtaCte.vencimiento.AddMonths(cuota))
                    If cuota = 1 Then
                        ' Installment 1 takes its amounts from PrimerCuota rather than the plain
                        ' division. In the example, installments 2 and 3 debit about 333.33 and
                        ' credit about 300 to the provider.
                        Dim decTotPrimeraCuota As Decimal = PrimerCuota(p.importe, p.PagoCtaCte.cuotas)
                        LD = New libro_diario(p.Forma_pago.cuenta_id, decTotPrimeraCuota, 0, Factura.conciliado, fechaPrimerVencimiento, Factura.proceso_id, Factura.entidad_id, unaMoneda.id, Factura.reg_real, Factura.nro_factura, cuota, p.PagoCtaCte.cuotas)
                        lstLd.Add(LD)
                        Dim decTotPrimeraCuotaServicio As Decimal = PrimerCuota(decServiciosPago, p.PagoCtaCte.cuotas)
                        LD = New libro_diario(21110001, 0, decTotPrimeraCuota - decTotPrimeraCuotaServicio, Factura.conciliado, fechaSegundoVencimiento, Factura.proceso_id, Factura.ProveedorOrdenBeneficio.entidad_id, unaMoneda.id, Factura.reg_real, Factura.nro_factura, cuota, p.PagoCtaCte.cuotas)
                        lstLd.Add(LD)
                    Else
                        LD = New libro_diario(p.Forma_pago.cuenta_id, tmpImporte, 0, Factura.conciliado, fechaPrimerVencimiento, Factura.proceso_id, Factura.entidad_id, unaMoneda.id, Factura.reg_real, Factura.nro_factura, cuota, p.PagoCtaCte.cuotas)
                        lstLd.Add(LD)
                        LD = New libro_diario(21110001, 0, tmpImporte - decServiciosCuota, Factura.conciliado, fechaSegundoVencimiento, Factura.proceso_id, Factura.ProveedorOrdenBeneficio.entidad_id, unaMoneda.id, Factura.reg_real, Factura.nro_factura, cuota, p.PagoCtaCte.cuotas)
                        lstLd.Add(LD)
                    End If
                Next
            End If
        Next

        ' 1107.0001 (Cta. de Activo)
        ' Cuenta por parametro
        ' El costo de servicio lo cargo por cada servicio prestado (Registro y siempre al debe)
        Dim cuentaIDcomisionAFacturar = If(cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR > 0, cfg_Configuracion.Param_ID_CUENTA_COMISION_A_FACTURAR, 0)

        ' The first line with a servicio_id posts decServicios as a credit. A configured
        ' commission-to-invoice account replaces the service's own account.
        For Each ifl In Factura.lst_FacturaLinea
            If ifl.servicio_id > 0 Then
                Dim cuentaContable = If(cuentaIDcomisionAFacturar > 0, cuentaIDcomisionAFacturar, ifl.Servicio.cuenta_id)
                LD = New libro_diario(cuentaContable, 0, decServicios, Factura.conciliado, Factura.fecha, Factura.proceso_id, Factura.entidad_id, unaMoneda.id, Factura.sucursal_id, Factura.vRealAdic, Factura.nro_factura)
                lstLd.Add(LD)
                Exit For
            End If
        Next

        ' All entries collected above are passed in a single call, using the session connection
        ' and transaction.
        libro_diario.AsientoContable(lstLd, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
    End Sub

    ''' <summary>
    ''' Runs VentaContable once per distinct currency: currency 1 always, plus each payment method's
    ''' currency. Example: payments in currencies 1, 2 and 2 give the list 1, 1, 2, 2, which is
    ''' reduced to 1 and 2.
    ''' </summary>
    Public Sub PersistirAsientContable(FacOrdenBeneficio As factura)
        Dim lstMonedas As New List(Of moneda) From {New moneda(1)}
        lstMonedas.AddRange(Factura.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList)
        ' GroupBy on id keeps the first moneda of each id, so duplicates do not repeat the
        ' posting.
        For Each UnaMoneda In lstMonedas.GroupBy(Function(mo) mo.id, Function(id, a) New With {.id = id, .Group = a}).Select(Function(a) a.Group.First).ToList
            ClsVentaContable.VentaContable(Factura, UnaMoneda, ClsVariablesSesion.Instancia)
        Next
    End Sub

    ''' <summary>
    ''' Changes the seller inside its own transaction and records the previous and new names in a
    ''' log. Because the text always starts with a fixed prefix, the log is always inserted. It
    ''' returns False and shows a message on any failure, after rolling back.
    ''' </summary>
    Public Function ActualizarVenderorOrdenBeneficio(ByRef vendedorNuevo As usuario, ByRef vendedorAnterior As usuario) As Boolean
        IniciarTrn()
        Try
            Factura.usuario_id = vendedorNuevo.id
            Factura.Usuario = vendedorNuevo
            Factura.Update(getConn, gettrn)
            Dim Obs = ""
            Obs &= "Vendedor Cambiado: " & vendedorAnterior.ApeyNom & " por " & vendedorNuevo.ApeyNom

            If Obs.Trim.Length > 0 Then
                Dim plog As New log("MODIFICACION VENDEDOR ORDEN BENEFICION", "factura", Obs)
                plog.setAdicional("id", Factura.id)
                plog.Insert(getConn, gettrn)
            End If

            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show("No se pudo modificar el vendedor de la orden de beneficio." & VbCrLf & ex.Message,
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Changes the order number. This is refused for unsaved orders and for orders already sent to
    ''' ECOM. The user enters only the correlative; it is validated, checked for duplicates,
    ''' confirmed, and then saved. Related records are updated in the same transaction.
    ''' </summary>
    Public Function ModificarNroOrdenBeneficio() As Boolean
        If Factura.id = 0 Then Return False

        Dim facId = Factura.id
        Dim lstEcom = ecom_alta.FillListByFactura(facId, getConn)
        If lstEcom.Exists(Function(x) x.estado = "ENVIADA") Then
            MessageBox.Show($"La orden de beneficio {Factura.nro_factura} ya fue informada a ECOM con ese número." &
                            VbCrLf & "No se puede modificar el número: primero hay que darla de baja en ECOM.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' Punto de venta: primero 4 dígitos del Nro actual; a falta, 4 del Pto de Venta
        Dim pto = Factura.nro_factura.Split("-"c)(0)
        If pto.Length <> 4 Then pto = Factura.Pto_vta.vNro

        Dim frmNro As Form = New FrmIngresar($"Punto de venta {pto}. Indique el nuevo número de la orden:",
                                             "Nro Orden de Beneficio", vCorrelativoOrdenBeneficio(Factura.nro_factura), "S"c)
        ClsEstilo.AplicarEstilo(frmNro, ClsVariablesSesion.Instancia)
        If frmNro.ShowDialog <> DialogResult.OK Then Return False

        Dim vNro As String = CStr(frmNro.Tag).Trim
        ' IsNumeric also accepts decimals. Convert.ToInt32 then rounds to the nearest even number,
        ' so "12.5" becomes 12 and "13.5" becomes 14.
        If Not IsNumeric(vNro) OrElse CDec(vNro) <= 0 OrElse CDec(vNro) > 99999999 Then
            MessageBox.Show("El número de la orden debe ser un valor numérico entre 1 y 99999999.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Dim vNroActual = Factura.nro_factura
        ' Example: pto "0003" and input "125" give "0003-" followed by CerosAIzq's width-8 result
        ' for "125".
        Dim vNroNuevo = $"{pto}-{CerosAIzq(Convert.ToInt32(CDec(vNro)).ToString, 8, "0")}"

        If vNroNuevo = vNroActual Then Return False '; no se modificó el número actual

        ' The duplicate check runs on a clone, so Factura is left untouched until the user
        ' confirms.
        Dim facVtaClone = Factura.Clone()
        facVtaClone.nro_factura = vNroNuevo
        If facVtaClone.nroRepetido() Then
            MessageBox.Show($"No puede utilizar el número {vNroNuevo} porque ya existe otra orden de beneficio con ese número.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        If MessageBox.Show($"¿Confirma cambiar el número de la orden de beneficio {vNroActual} por {vNroNuevo}?",
                           "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False

        Dim ok As Boolean = False
        IniciarTrn()
        Try
            Factura.nro_factura = vNroNuevo
            Factura.Update(getConn, gettrn)
            ' Factura.nro_factura must already hold the new number here, because the sync reads it
            ' as the target. It runs in the same transaction, so a failure there also undoes the
            ' factura update.
            SincronizarNroOrdenBeneficio(vNroActual, lstEcom)

            Dim log = New log("MODIFICACION NUMERO ORDEN BENEFICIO", "factura", Factura.id, $"Nro anterior: {vNroActual} - Nro nuevo: {vNroNuevo}")
            log.Insert(getConn, gettrn)

            gettrn.Commit()
            ok = True
        Catch ex As Exception
            gettrn.Rollback()
            ' After a rollback, the in-memory number is restored so it matches the database again.
            Factura.nro_factura = vNroActual
            MessageBox.Show($"No se pudo modificar el número de la orden de beneficio.{vbNewLine}{ex.Message}",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        If ok Then
            MessageBox.Show($"El número de la orden de beneficio se modificó correctamente.{vbNewLine}Anterior: {vNroActual}{vbNewLine}Nuevo: {vNroNuevo}",
                            "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Edits the observation on the factura and on its linked process, if there is one. The text is
    ''' compared after trimming, so an unchanged value saves nothing. Both in-memory values are
    ''' restored if the transaction fails.
    ''' </summary>
    Public Function ModificarObservacionOrdenBeneficio() As Boolean
        If Factura.id = 0 Then Return False

        Dim prevObs = Factura.observacion
        If prevObs Is Nothing Then prevObs = ""

        'frmIngresar Para ingresar el valor
        Dim frmText As Form = New FrmIngresar("Ingrese una observación:", "Observación", prevObs, "V"c)
        ClsEstilo.AplicarEstilo(frmText, ClsVariablesSesion.Instancia)
        If frmText.ShowDialog <> DialogResult.OK Then Return False

        ' A Nothing Tag is treated as an empty string before trimming.
        Dim txtObs = (If(CStr(frmText.Tag), "")).Trim
        If txtObs = prevObs.Trim Then Return False

        Dim ok As Boolean = False
        IniciarTrn()
        Try
            Factura.observacion = txtObs
            Factura.Update(getConn, gettrn)

            If Factura.proceso_id > 0 Then
                Factura.Proceso.observacion = txtObs
                Factura.Proceso.Update(getConn, gettrn)
            End If

            Dim log = New log("MODIFICACION OBSERVACION ORDEN BENEFICIO", "factura", Factura.id, $"Observación anterior: {prevObs} - Observación nueva: {txtObs}")
            log.Insert(getConn, gettrn)

            gettrn.Commit()
            ok = True
        Catch ex As Exception
            gettrn.Rollback()
            Factura.observacion = prevObs
            If Factura.proceso_id > 0 Then Factura.Proceso.observacion = prevObs
            MessageBox.Show($"No se pudo modificar la observación de la orden de beneficio.{vbNewLine}{ex.Message}",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If ok Then
            MessageBox.Show("La observación de la orden de beneficio se modificó correctamente.",
                            "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Returns the text after the first dash, for example "00000125" from "0003-00000125". Without
    ''' a dash it returns the whole trimmed string, and Nothing gives "".
    ''' </summary>
    Private Function vCorrelativoOrdenBeneficio(nroFactura As String) As String
        Dim vNro = If(nroFactura, "").Trim
        Dim idx As Integer = vNro.IndexOf("-")
        If idx > -1 Then
            vNro = vNro.Substring(idx + 1)
        End If
        Return vNro
    End Function

    ' Actualiza el nro de la orden de beneficio en sus registros asociados: proceso, libro diario, líneas, recibos y vínculos en Ecom.
    Private Sub SincronizarNroOrdenBeneficio(nroAnterior As String, lstEcom As List(Of ecom_alta))
        ' The process comprobante is updated only when it is saved and still differs from the new
        ' number.
        With Factura

            If .Proceso.id > 0 AndAlso .Proceso.comprobante <> .nro_factura Then
                .Proceso.comprobante = .nro_factura
                .Proceso.Update(getConn, gettrn)
            End If

            Dim lstLd As New List(Of libro_diario)
            lstLd.AddRange(.Proceso.lst_libro_diario)
            ' Journal entries are collected from the process, from the annulment process when the
            ' order is annulled, and from a search by the old number.
            If .anulado > 0 Then lstLd.AddRange(.ProcesoAnulacion.lst_libro_diario)
            ' The search covers the member and the provider. Distinct avoids querying the same
            ' entity twice when both are equal, and id 0 is skipped.
            For Each enId In {.entidad_id, .ProveedorOrdenBeneficio.entidad_id}.Distinct.ToList
                If enId > 0 Then lstLd.AddRange(libro_diario.FillListByComprobantes({nroAnterior}.ToList, getConn, enId))
            Next
            ' The same entry can arrive from both the process and the search, so grouping by id
            ' updates each one only once.
            For Each ld In lstLd.GroupBy(Function(x) x.id).Select(Function(g) g.First).ToList
                If ld.id > 0 AndAlso ld.comprobante <> .nro_factura Then
                    ld.comprobante = .nro_factura
                    ld.Update(getConn, gettrn)
                End If
            Next

            For Each lin In .lst_FacturaLinea
                ' Contains and Replace are case-sensitive, unlike the = comparison on receipt
                ' lines below.
                If Not String.IsNullOrEmpty(lin.descripcion) AndAlso lin.descripcion.Contains(nroAnterior) Then
                    lin.descripcion = lin.descripcion.Replace(nroAnterior, .nro_factura)
                    lin.Update(getConn, gettrn)
                End If
            Next
            ' Receipt lines are updated only when their comprobante equals the old number exactly,
            ' ignoring case.
            For Each rl In recibo_linea.FillListByFactura(.id, getConn)
                If rl.comprobante = nroAnterior Then
                    rl.comprobante = .nro_factura
                    rl.Update(getConn, gettrn)
                End If
            Next
        End With

        ' Each ECOM record found before the change is pointed at the new number.
        For Each ea In lstEcom
            ClsAltaEcom.ActualizarComprobante(ea, Factura, getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Deletes the order. This is blocked while any payment order includes it, or while ECOM has it
    ''' marked as sent. After confirmation, it writes a log, deletes the ECOM records and then the
    ''' factura, all in one transaction.
    ''' </summary>
    Public Function EliminarOrdenBeneficio() As Boolean

        If Factura.id = 0 Then Return False

        If Factura.lst_OrdenPagoLinea.Any Then
            ' The initial value serves only as the separator, so orders "12" and "15" are listed
            ' as "12 | 15".
            Dim lstOps As String = " | "
            lstOps = String.Join(lstOps, Factura.lst_OrdenPagoLinea.Select(Function(x) x.Orden_pago.vNroOrden).Distinct)
            MessageBox.Show($"La orden de beneficio está incluida en la/s Orden/es de Pago Nro: {lstOps}." &
                            vbNewLine & "Primero hay que eliminar esa/s orden/es de pago.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Dim facId = Factura.id
        Dim lstEcom = ecom_alta.FillListByFactura(facId, getConn)
        If lstEcom.Exists(Function(x) x.estado = "ENVIADA") Then
            MessageBox.Show($"La orden de beneficio {Factura.nro_factura} ya fue informada a ECOM." &
                            VbCrLf & "No se puede eliminar: primero hay que darla de baja en ECOM.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' This summary is shown in the confirmation dialog and also stored as the log text.
        Dim strMsg As String = $"Orden {Factura.nro_factura} del {Factura.fecha:dd/MM/yyyy}"
        strMsg &= $" - Socio: {Factura.AyNentidad}"
        strMsg &= $" - Proveedor: {Factura.ProveedorOrdenBeneficio.razon_social}"
        strMsg &= $" - Importe: {String.Format("{0:C2}", Factura.v_TotalFactura)}"
        If MessageBox.Show($"¿Confirma ELIMINAR definitivamente la orden de beneficio?{vbNewLine}{vbNewLine}{strMsg}{vbNewLine}{vbNewLine}La acción no se puede deshacer.",
                                                               "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False

        Dim ok As Boolean = False
        IniciarTrn()
        Try
            Dim log = New log("ELIMINACION ORDEN BENEFICIO", "factura", Factura.id, strMsg)
            log.Insert(getConn, gettrn)

            For Each ea In lstEcom
                ea.Delete(getConn, gettrn)
            Next

            Dim objFactura As New ClsFacturaVta
            objFactura.Factura = Factura

            ' When EliminarFactura returns False, the rollback also undoes the log insert and the
            ' ECOM deletions made above.
            If objFactura.EliminarFactura() Then
                gettrn.Commit()
                ok = True
            Else
                gettrn.Rollback()
            End If
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show($"No se pudo eliminar la orden de beneficio.{vbNewLine}{ex.Message}",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        If ok Then
            MessageBox.Show("La orden de beneficio se eliminó correctamente.",
                            "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Uses the configured day as the cut-off. With a value of 20, any day up to the 19th gives the
    ''' last day of this month, and the 20th onwards gives the last day of next month.
    ''' </summary>
    Public Function getPrimerVencimientoOrdenBeneficio() As Date
        Dim primerVencimiento As Date
        Dim lastDayVenc As Integer = cfg_Configuracion.Param_DIA_CAMBIO_MES_VENCIMIENTO
        If ClsVariablesSesion.Instancia.FechaHoy.Day < lastDayVenc Then
            'Facturacion adelantada, Este mes me genera deuda
            primerVencimiento = LastDay(ClsVariablesSesion.Instancia.FechaHoy)
        Else
            'Facturacion atrasada, No me genera deuda en este corte
            primerVencimiento = LastDay(ClsVariablesSesion.Instancia.FechaHoy.AddMonths(1))
        End If
        Return primerVencimiento
    End Function

    ''' <summary>
    ''' Shared, so it needs no instance. The report class decides through UsarFormato whether the
    ''' order uses the V2 layout. The viewer form is shown non-modally.
    ''' </summary>
    Public Shared Sub ImprimirOrdenBeneficio(OrdenBeneficio As factura)
        With New FrmConsultaReports
            Dim rpt As Telerik.Reporting.Report
            If rptOrdenBeneficioV2.UsarFormato(OrdenBeneficio) Then
                Dim aRpt As New rptOrdenBeneficioV2
                aRpt.CargarDatos(OrdenBeneficio)
                rpt = aRpt
            Else
                Dim aRpt As New rptOrdenBeneficio
                aRpt.CargarDatos(OrdenBeneficio)
                rpt = aRpt
            End If
            .ReportViewer1.Report = rpt
            .ReportViewer1.RefreshReport()
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Loads the member into the application report and shows it in a non-modal viewer.
    ''' </summary>
    Public Shared Sub ImprimirSolicitudAltaSocio(Socio As cliente)
        With New FrmConsultaReports
            Dim aRpt As New rptSolicitudAltaSocio
            aRpt.CargarDatos(Socio)
            .ReportViewer1.Report = aRpt
            .ReportViewer1.RefreshReport()
            .Show()
        End With
    End Sub

End Class
