' Turns web-shop orders into sales invoices. Orders are fetched by status and grouped by delivery
' district, and each one is invoiced inside its own database transaction, after which the web
' order is marked as invoiced and the voucher may be e-mailed. FacturaFromOrder builds the whole
' invoice in memory from the order (branch, client and addresses, point of sale, number, lines
' with lots, shipping, discounts and one payment) and throws on any missing record.
' FacturarCarrito turns that throw into a rollback, a logged message and an administrator e-mail.
' The card helpers look up or insert card, plan and batch rows through the same session connection
' and transaction, so those inserts commit or roll back with the invoice. State is shared through
' the ClsVariablesSesion singleton, which is reset to Nothing between district groups, and through
' the message buffers strMjeLocal and strMensajes; Option Compare Text makes every string
' comparison written with = or <> in this file case-insensitive.
Option Compare Text

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.IO
Imports System.Linq.Expressions
Imports System.Windows.Forms
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modFunciones.FuncDB
Imports modFunciones.FuncUtiles
Imports modVentas.ClsPagoCtaCteIVA
Imports modVentas.ClsPagosTarjeta
Imports modWebServices.ent_zalritix


''' <summary>
''' Every member is Shared; an instance is only created by FacturarCarritosPendientes so
''' BuscarOrdenesAFacturar can run the order search and collect lstOrder.
''' </summary>
Public Class ClsZalritix
    Inherits modWebServices.ClsZalritix

#Region "FACTURACIÓN"
    ''' <summary>
    ''' Invoices one order end to end and returns True only when the invoice was saved, the
    ''' transaction committed and the order was marked as invoiced. conciliado is the requested
    ''' mode, where False means a test invoice, and FacturaFromOrder may still promote it unless
    ''' verificarConciliacionFactura is False. With usarInterfazGrafica True, messages go to message
    ''' boxes; otherwise they go to EscribirLinea and, on failure, to an administrator e-mail.
    ''' Errors are appended to strErrores rather than thrown, so a batch caller can continue with
    ''' the next order.
    ''' </summary>
    Public Shared Function FacturarCarrito(ByVal Ord As order, ByVal usarInterfazGrafica As Boolean, ByRef strErrores As String, ByVal conciliado As Boolean, Optional ByVal verificarConciliacionFactura As Boolean = True) As Boolean
        ' strMjeLocal collects the per-order messages (it is passed to ImportarCliente) and is
        ' quoted in the failure e-mail, so it is cleared here and again before returning.
        strMjeLocal = ""
        Dim FActual As Boolean = False
        Dim ClsFactura As New ClsFacturaVta
        Dim ExitoFacturacion As Boolean = False
        Dim CambioSector As Boolean = False
        Dim TrnConfirmada As Boolean = False
        Dim lstProdSinIVA As New List(Of producto)

        EscribirLinea($"* Venta de: {Ord.CustomerName}{IIf(Not conciliado, " (Prueba)", "")}")

        ' Everything up to the Commit runs on this session transaction, including rows inserted by
        ' the card helpers, so a throw anywhere in FacturaFromOrder or while persisting undoes the
        ' invoice work.
        ClsVariablesSesion.Instancia.IniciarTrn()
        Try
            'Se obtiene la factura
            Dim lstFac As List(Of factura) = factura.FillListbyIdWeb(Ord.Id, ClsVariablesSesion.Instancia.getConn)
            ' An order that already has one or more invoices linked to its web order id is not
            ' invoiced again. The first of them is reused and only the status change that follows
            ' is repeated, so rerunning a batch after a partial failure does not add a second
            ' invoice.
            If lstFac.Count = 1 Then
                ClsFactura.Factura = lstFac.First
                If Not (usarInterfazGrafica) Then EscribirLinea($"Ya existe la factura para la Orden Id {Ord.Id}. Se cambiara su estado a FACTURADA.")
            ElseIf lstFac.Count > 1 Then
                ClsFactura.Factura = lstFac.First
                If Not (usarInterfazGrafica) Then EscribirLinea($"Se encontraron {lstFac.Count} facturas asociadas a la Orden Id {Ord.Id}. Se cambiara su estado a FACTURADA.")
            Else
                If Not (usarInterfazGrafica) Then EscribirLinea("---------> Creando factura para la Orden Id: " & Ord.Id)
                ClsFactura.Factura = FacturaFromOrder(Ord, conciliado, verificarConciliacionFactura, lstProdSinIVA)
                ' Only test (non-conciliado) invoices have their IVA recalculated here; conciliado
                ' invoices keep the IVA built line by line in FacturaFromOrder.
                If Not ClsFactura.Factura.conciliado Then ClsFactura.RecalcularIVA()
                ' Interest for current-account and card payments is run on each line before the
                ' invoice is persisted, so the saved amounts already include it.
                AgregarInfoLineas(ClsFactura.Factura)
                If Not (usarInterfazGrafica) Then EscribirLinea("Guardando factura Nro: " & ClsFactura.Factura.v_PrefijoTipoNro)
                ClsFactura.PersistirFacturaVentaCantidad(True, FActual)
                If Not (usarInterfazGrafica) Then EscribirLinea("Se genero correctamente la FE Nro: " & ClsFactura.Factura.v_PrefijoTipoNro)
            End If
            ' The commit happens before the web order is marked as invoiced. If that later call
            ' throws, the invoice stays saved, the catch skips the rollback because TrnConfirmada
            ' is True, and the method returns False.
            ClsVariablesSesion.Instancia.getTrn.Commit()
            TrnConfirmada = True

            'Aqui una vez terminada la insercion en la base de datos, seteo la variable de entorno
            If ClsVariablesSesion.Instancia.Sucursal.id = 0 AndAlso ClsFactura.Factura.sucursal_id > 0 Then
                ' When the session has no branch (id 0) and the saved invoice has one, the session
                ' is pointed at that branch. CambioSector then makes the end of the method drop
                ' the session singleton, so the next order does not inherit this branch.
                CambioSector = True
                SetearVariablesSesion(ClsFactura.Factura.Sucursal)
            End If

            CambiarEstadoOrderFacturada(Ord, ClsFactura.Factura)
            If Not (usarInterfazGrafica) Then EscribirLinea("Se cambio a estado FACTURADA la Orden Id: " & Ord.Id)

            ExitoFacturacion = True
        Catch ex As Exception
            ' The rollback is only attempted while the transaction exists and has not been
            ' committed.
            If Not TrnConfirmada AndAlso ClsVariablesSesion.Instancia.getTrn IsNot Nothing Then
                ClsVariablesSesion.Instancia.getTrn.Rollback()
            End If
            Dim StrMje As String = My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message
            strErrores += StrMje & vbCrLf
            If usarInterfazGrafica Then
                MessageBox.Show(StrMje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                EscribirLinea("(X)(X)(X) ---------> No se pudo generar la factura. DETALLE: " & StrMje)
                'Si el parametro esta en 1 envio un mail al administrador como aviso para que se revise
                If conciliado AndAlso "1" = parametro.GetValor("FACTURACION MASIVA PRUEBA ANTE FALLOS", "0", "Para la facturación masiva de venta web. 1=Si falla la facturación oficial, se intenta facturar en Prueba. 0=Sólo se factura en oficial.", , "WEB") Then
                    StrMje += $"{vbCrLf}El parámetro FACTURACION MASIVA PRUEBA ANTE FALLOS está en 1: Se intentará facturar en PRUEBA.{vbCrLf}"
                End If
                ' The administrator message carries the order id, the customer name, the error and
                ' every message gathered in strMjeLocal for this order.
                StrMje = $"Orden Nro {Ord.Id} del cliente {Ord.CustomerName}. {vbCrLf}{vbCrLf} MENSAJE DE ERROR ERROR:{vbCrLf}{StrMje}{vbCrLf}{vbCrLf}TODOS LOS MENSAJES:{vbCrLf}{strMjeLocal}"
                EnviarMailAdministrador(StrMje, "ERRORES FACTURACION MASIVA")
            End If
        End Try

        ' This check sits outside the Try, so products found without IVA are reported to the
        ' administrator even when invoicing failed afterwards. The list is only filled when
        ' FacturaFromOrder built a new invoice.
        If lstProdSinIVA.Any Then
            Dim StrMje = "Los siguientes productos no poseen IVA:" & vbCrLf
            For Each Prod In lstProdSinIVA
                StrMje += $"Producto: {Prod.cod_bar} - {Prod.descripcion}." & vbCrLf
            Next
            EnviarMailAdministrador(StrMje, "ERRORES FACTURACION MASIVA")
        End If

        'Si se grabo, intento enviar el email al cliente
        If ExitoFacturacion Then
            'Se intenta realizar el envio del mensaje solo para el mail adicional
            If ClsFactura.Factura.Pto_vta.vEnviaMailAdic Then
                ' The voucher is only e-mailed when the invoice's point of sale has vEnviaMailAdic
                ' set, and only to the entity's first mail address. A sending failure is reported
                ' but does not change the returned result.
                Dim StrMail As String = ClsFactura.Factura.Entidad.v_FirstMail
                If Not String.IsNullOrWhiteSpace(StrMail) Then
                    If Not (usarInterfazGrafica) Then EscribirLinea("Enviando comprobante al mail: " & ClsFactura.Factura.Entidad.v_FirstMail)
                    Dim StrError = ""
                    ' Any sending problem comes back in StrError instead of an exception, and only
                    ' its emptiness is checked.
                    ClsFactura.ImprimirReporteComprobanteVenta(True, False, False, False, True, False, StrError, usarInterfazGrafica, "")
                    If Not (String.IsNullOrWhiteSpace(StrError)) Then
                        If usarInterfazGrafica Then
                            MessageBox.Show($"No se pudo enviar el comprobante al mail {StrMail}.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Else
                            EscribirLinea($"(x) No se pudo enviar el comprobante al mail {StrMail}.")
                        End If
                    End If
                Else
                    If usarInterfazGrafica Then
                        MessageBox.Show("El cliente no posee mail para enviar el comprobante.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        EscribirLinea($"(x) El cliente no posee mail para enviar el comprobante.")
                    End If
                End If
            End If
            Dim StrExito As String = $" Factura {ClsFactura.Factura.tipo} {ClsFactura.Factura.nro_factura}."
            If usarInterfazGrafica Then
                MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR & StrExito, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                EscribirLinea("--- EXITO ---")
            End If

            ' Runs only after a successful invoice, whether it was newly created or reused.
            ObtenerDatosMobbex(ClsFactura.Factura)
        End If

        If Not (usarInterfazGrafica) Then
            EscribirLinea("-----------------------------------------")
        End If

        ' The buffer is cleared on both outcomes so messages never carry over to the next order's
        ' failure e-mail.
        strMjeLocal = ""

        ' Clearing the singleton here forces the next caller to rebuild the session rather than
        ' keep the branch set above.
        If CambioSector Then ClsVariablesSesion.Instancia = Nothing

        ' A failure after the commit still returns False here, even though the invoice was saved.
        Return ExitoFacturacion
    End Function


    ''' <summary>
    ''' Builds a complete invoice for an order without saving it, and throws with a descriptive
    ''' message whenever a required record cannot be found. conciliado is ByRef because the checks
    ''' below can switch the invoice to conciliado, and the caller sees the new value. Order
    ''' matters: the client comes before the addresses, the billing address before the point of
    ''' sale, the point of sale before the number, and all lines, shipping and discounts before the
    ''' final payment-versus-total check.
    ''' </summary>
    Public Shared Function FacturaFromOrder(ByVal Ord As order, ByRef conciliado As Boolean, Optional ByVal verificarConciliacionFactura As Boolean = True, Optional ByRef lstProdSinIVA As List(Of producto) = Nothing) As factura
        Dim ClsFactura As New ClsFacturaVta
        ClsFactura.Factura = New factura

        ' The branch is chosen from configuration, not from the order. It is the first entry in
        ' lst_SucursalActivas with vVentasAdic whose locality has web id 1; the delivery district
        ' only appears in the error text.
        Dim Suc = ClsEnumerados.Instancia.lst_SucursalActivas.Find(Function(x) x.vVentasAdic AndAlso x.Localidad.vIdWebAdic = 1) '1=Ldad Cap Federal
        If Suc Is Nothing OrElse Suc.id = 0 Then Throw New Exception($"No se encontró una sucursal en la localidad de entrega del pedido: {Ord.shippingAddress.districtId} - {Ord.shippingAddress.districtName}.")

        ' A session without a branch (id 0) is pointed at this branch, so the session-dependent
        ' lookups below use it.
        If ClsVariablesSesion.Instancia.Sucursal.id = 0 Then
            SetearVariablesSesion(Suc)
        End If

        ClsFactura.Factura.Sucursal = Suc
        ClsFactura.Factura.sucursal_id = Suc.id
        ClsFactura.Factura.vIdWebAdic = Ord.Id
        ClsFactura.Factura.conciliado = conciliado
        ClsFactura.Factura.ticket_proforma = Ord.datosAdicionales.cartId
        ' Orders paid on delivery are saved as unpaid, which also keeps them out of the third
        ' conciliation check below.
        ClsFactura.Factura.pagado = Not Ord.datosAdicionales.pagoEnLaEntrega
        ClsFactura.Factura.vIdPagoWebAdic = Ord.paymentMethod

        'MEDIO DE PAGO
        ClsFactura.Factura.vMedioPagoWeb = Ord.datosAdicionales.medioDePagoEnLaEntrega

        'CLIENTE
        Dim U = modWebServices.api_zalritix.getUser(Ord.CustomerId)
        ' The web user must exist with a non-zero Id, and the import into the local client table
        ' must return a client with a non-zero id; either failure aborts the invoice.
        If U Is Nothing OrElse U.Id Is Nothing OrElse U.Id = 0 Then
            Throw New Exception($"No se pudo obtener los datos del cliente.")
        End If
        EscribirLinea($"Importar todos los datos del cliente.")
        Dim ClienteFact As cliente = ImportarCliente(U, strMjeLocal, Date.MinValue, Date.MinValue)
        If ClienteFact Is Nothing OrElse ClienteFact.id = 0 Then
            Throw New Exception($"No se pudo importar el cliente.")
        End If
        ClsFactura.Factura.Cliente = ClienteFact

        'Si se pidió verificar si se debe poner como conciliada, lo chequeo
        'Si hay algún parámetro que me indique que se debe poner en FC (ej: facturar en PF siempre), tiene prioridad.
        If verificarConciliacionFactura Then
            'Chequeo si hay algún parámetro que me indique que forzosamente la debe poner como FC
            If parametro.GetValor("FACTURA SIEMPRE CARRITO", "0", $"0 = Tiene en cuenta los demas parametros {vbCrLf}1 = Factura Siempre", ClsEnumerados.Acceso.Administrador, "ZALRITIX") = "1" Then
                ' When this parameter is "1", conciliado is forced and the three checks below are
                ' skipped. Any other value lets them run in order, each only while the invoice is
                ' still not conciliado and the order total is positive.
                ClsFactura.Factura.conciliado = True
                conciliado = True
            Else
                'Si no hay parámetro que me fuerce a FC, lo verifico según las condiciones definidas.
                'Si llega algún monto como dato adicional, pongo la factura en FC. Hay un parámetro que me indica que es necesario conciliar todas las facturas.
                If Not ClsFactura.Factura.conciliado AndAlso Ord.orderTotal > 0 Then
                    'Si el cliente es de facturar siempre pongo en conciliado
                    If ClsFactura.Factura.Cliente.get_CaractFacturarSiempre("SI") Then
                        ' First check: the client has the FACTURAR SIEMPRE characteristic set to
                        ' SI.
                        EscribirLinea("Cambiando a FACTURA CONCILIADA: El cliente tiene configurada la característica CLIENTE.FACTURAR SIEMPRE = 'SI'.")
                        ClsFactura.Factura.conciliado = True
                        conciliado = True
                    End If
                End If
                If Not ClsFactura.Factura.conciliado AndAlso Ord.orderTotal > 0 Then
                    'Si el medio de pago es de los que se deben conciliar por el adicional de conciliar_en_hr = 1, pongo en conciliado
                    If {"BilleteraVirtual", "Tarjetas"}.Contains(ClsFactura.Factura.vMedioPagoWeb) Then
                        ' Second check: medioDePagoEnLaEntrega is matched against the two names
                        ' through Contains, which uses exact string equality rather than the
                        ' case-insensitive rule of Option Compare Text.
                        EscribirLinea("Cambiando a FACTURA CONCILIADA: La Forma de Pago utilizada tiene configurado el adicional conciliar_en_hr = 1.")
                        ClsFactura.Factura.conciliado = True
                        conciliado = True
                    End If
                End If
                If Not ClsFactura.Factura.conciliado AndAlso ClsFactura.Factura.pagado AndAlso Ord.orderTotal > 0 Then
                    'Si el pago se aceptó en línea, no es pago contra entrega, y un método de pago necesita hacerlo conciliado.
                    If ClsFactura.Factura.vIdPagoWebAdic <> "" AndAlso ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.vIdWebAdic = ClsFactura.Factura.vIdPagoWebAdic) AndAlso ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = ClsFactura.Factura.vIdPagoWebAdic).vConciliarEnHR Then
                        ' Third check: this applies only to orders already paid online, when the
                        ' order's paymentMethod matches a forma_pago whose vConciliarEnHR is set.
                        ' It logs the same text as the second check.
                        EscribirLinea("Cambiando a FACTURA CONCILIADA: La Forma de Pago utilizada tiene configurado el adicional conciliar_en_hr = 1.")
                        ClsFactura.Factura.conciliado = True
                        conciliado = True
                    End If
                End If
            End If
        End If

        If ClsFactura.Factura.Cliente.id > 0 Then
            ClsFactura.Factura.entidad_id = ClsFactura.Factura.Cliente.entidad_id

            'Domicilios de Facturacion
            Dim ClienteAdicBill = ClsFactura.Factura.Cliente.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = Ord.billingAddress.userAddressId)
            ' An address is matched to the client's branches by its web userAddressId. When none
            ' matches, ObtenerCrearClienteSucursal is asked for one built from the order address,
            ' and a Nothing result aborts the invoice.
            If ClienteAdicBill Is Nothing Then ClienteAdicBill = ObtenerCrearClienteSucursal(ClsFactura.Factura.Cliente, Ord.billingAddress)

            If ClienteAdicBill Is Nothing Then
                Throw New Exception($"No se pudo identificar la dirección de facturación. Lat: {Ord.shippingAddress.latitud} Long: {Ord.shippingAddress.longitud} Id Web: {Ord.billingAddressId}")
            End If

            ' The billing branch stored here drives the point-of-sale search below through the
            ' province of its locality.
            ClsFactura.Factura.vIdClienteSucAdic = ClienteAdicBill.id
            ClsFactura.Factura.EstadoFila = ClsEnumerados.estados_fila.Insertado
            ClsFactura.Factura.fecha = ClsMain.FechaHoy
            ClsFactura.Factura.observacion = Ord.orderNote
            ' The web order id and the selected delivery date, time slot and time id are stored as
            ' named extra values on the invoice.
            ClsFactura.Factura.setAdicional("id_web_order", Ord.Id.ToString)

            'FECHA Y HORA DE ENTREGA
            ClsFactura.Factura.setAdicional("fecha_envio_seleccionada", Ord.fechaEnvioSeleccionada)
            ClsFactura.Factura.setAdicional("franja_horaria", Ord.franjaHoraria)
            ClsFactura.Factura.setAdicional("hora_entrega_id", Ord.horaDeEntregaId)

            Dim ClienteAdicShip As cliente_sucursal = ClsFactura.Factura.Cliente.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = Ord.shippingAddress.userAddressId)
            If ClienteAdicShip Is Nothing Then ClienteAdicShip = ObtenerCrearClienteSucursal(ClsFactura.Factura.Cliente, Ord.shippingAddress)

            If ClienteAdicShip Is Nothing Then
                Throw New Exception($"No se pudo identificar la dirección de entrega. Lat: {Ord.shippingAddress.latitud} Long: {Ord.shippingAddress.longitud} Id Web: {Ord.shippingAddressId}")
            End If

            ClsFactura.Factura.vIdClienteSucEntregaAdic = ClienteAdicShip.id


            '***************************************************
            'PUNTO DE VENTA
            '***************************************************
            'Busco un punto de venta para facturar
            Dim Ptov As pto_vta = ClsEnumerados.Instancia.lstPtoVta.Find(Function(x) ClienteAdicBill.Localidad.provincia_id = x.Sucursal.Localidad.provincia_id _
                                                   And Not x.v_Baja _
                                                   AndAlso x.conciliado = ClsFactura.Factura.conciliado _
                                                   AndAlso (Not ClsFactura.Factura.conciliado OrElse (x.vEsFiscal AndAlso x.v_FEWebService)))

            'Tuneado para que una facturación quede siempre en una misma sucursal: Si no encuentra pto_vta, verifica si hay alguna factura de la cuenta como prueba.
            'Si la hay, ficha con un PV de la misma sucursal, y si no hay facturas de esa cuenta, facturar igual que ahora.
            If Ptov IsNot Nothing Then
                ' The point of sale is the first one in lstPtoVta whose branch is in the same
                ' province as the billing address, that is not retired, and whose conciliado flag
                ' equals the invoice's. A conciliado invoice also needs a fiscal point with the
                ' electronic-invoice web service. Example: a test invoice billed in province 2
                ' accepts any active test point of a branch in province 2.
                ClsFactura.Factura.pto_vta_id = Ptov.id
            Else
                Dim TipoPtoVta = IIf(ClsFactura.Factura.conciliado, "electrónico", "prueba")
                Throw New Exception($"No se pudo encontrar un punto de venta {TipoPtoVta} para facturar." &
                                    $"{vbCrLf}Motivo: el domicilio de facturación del cliente {ClsFactura.Factura.Cliente.Entidad.ApeyNom} está en la localidad " &
                                    $"'{ClienteAdicBill.Localidad.nombre}' (id {ClienteAdicBill.localidad_id}), y no hay ninguna sucursal con un punto de venta {TipoPtoVta} en esa localidad." &
                                    $"{vbCrLf}Domicilio de facturación: {ClienteAdicBill.direccion}." &
                                    $"{vbCrLf}Se debe corregir la localidad del domicilio del cliente, o dar de alta el punto de venta en una sucursal de esa localidad.")
            End If

            ' The invoice's branch is overwritten with the point of sale's branch. It can
            ' therefore differ from the branch picked at the start, which still drives the depot
            ' search below.
            ClsFactura.Factura.sucursal_id = Ptov.sucursal_id
            '***************************************************
            '***************************************************

            'Determino el tipo de factura
            Dim lstTipoFact = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, ClsFactura.Factura.Entidad.iva, False, False, True, ClsFactura.Factura.conciliado, False)
            ' The invoice type comes from the company's and the client entity's IVA conditions
            ' plus the conciliado flag; the first candidate is taken.
            If lstTipoFact.Any Then
                ClsFactura.Factura.tipo = lstTipoFact.First
            Else
                Throw New Exception($"No se pudo detectar el tipo de factura.")
            End If

            ClsFactura.Factura.tipo_factura = "VENTA"

            ' The number is the point of sale's vNro, a dash, and the value from ReturnLastNro
            ' left-padded with zeros to eight digits. For example, vNro "0002" and 157 give
            ' "0002-00000157".
            ClsFactura.Factura.nro_factura = ClsFactura.Factura.Pto_vta.vNro & "-" & CerosAIzq(ClsFactura.Factura.ReturnLastNro(Ptov.sucursal_id, ClsFactura.Factura.tipo, ClsFactura.Factura.conciliado, ClsFactura.Factura.pto_vta_id), 8, "0", True)
            ClsFactura.Factura.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            ' The due date is the invoice date.
            ClsFactura.Factura.vencimiento = ClsFactura.Factura.fecha

            ClsFactura.Factura.entrega_local = False

            'LINEAS DE FACTURA
            For Each li In Ord.orderItems
                ' Each order item becomes one line, or several when the product uses lots.
                ' Quantity, description and price come from the web order as sent.
                Dim flin As New factura_linea
                flin.Factura = ClsFactura.Factura
                flin.cantidad = li.quantity

                Dim lstDeposito As New List(Of deposito)
                ' The depot does not depend on the item. With a branch group, web depots of the
                ' VENTA sectors of the group's branch are collected in sector order; without one,
                ' the enumerated branch depots are filtered the same way. The first match is used
                ' for every line.
                If Suc.sucursal_grupo_id > 0 Then
                    For Each Sector In Suc.Sucursal_Grupo.Sucursal.lst_Sector
                        If Sector.tipo = "VENTA" Then
                            lstDeposito.AddRange(Sector.lst_Deposito.Where(Function(d) d.vEsWebAdic).ToList)
                        End If
                    Next
                Else
                    lstDeposito = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA" AndAlso d.vEsWebAdic).ToList
                End If
                If lstDeposito.Any Then
                    flin.deposito_id = lstDeposito.First.id
                Else
                    Throw New Exception($"No se encontró un depósito de VENTA en la sucursal.")
                End If
                flin.v_deposito_id = flin.deposito_id

                flin.descripcion = li.productName
                flin.EstadoFila = estados_fila.Insertado
                flin.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                flin.precio = li.productPrice

                ' Obtengo el producto por ID
                Dim listaProductos As List(Of producto) = producto.FillListbyIdWeb(li.productId, ClsVariablesSesion.Instancia.getConn)
                ' Products are matched by their web id, and an unknown product aborts the invoice.
                If listaProductos.Any Then
                    flin.Producto = listaProductos.First
                    flin.producto_id = flin.Producto.id
                    flin.cod_bar = flin.Producto.cod_bar

                    ' The IVA rate and type are copied from the product. A zero rate with a blank
                    ' or "G" type is treated as missing IVA, recorded for the administrator
                    ' e-mail, and replaced by the default below.
                    flin.iva = flin.vProducto.vIva
                    flin.vTipoIvaAdic = flin.vProducto.vTipoIvaAdic

                    Dim ProdSinIvaOOtro As Boolean = False
                    If flin.iva = 0 Then
                        If String.IsNullOrWhiteSpace(flin.vTipoIvaAdic) OrElse flin.vTipoIvaAdic = "G" Then
                            ProdSinIvaOOtro = True
                            If lstProdSinIVA IsNot Nothing Then
                                lstProdSinIVA.Add(flin.Producto)
                            End If
                        End If
                    End If

                    If flin.trabajo_precio_id > 0 Then
                        ProdSinIvaOOtro = True
                    End If

                    If ProdSinIvaOOtro Then
                        ' Param_IVA_VENTA_POR_DEFECTO can hold a number or a type code. A numeric
                        ' value becomes the rate with type "G"; anything else becomes the type and
                        ' leaves the rate unchanged.
                        Dim StrIva As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                        If IsNumeric(StrIva) Then
                            flin.iva = StrIva
                            flin.vTipoIvaAdic = "G"
                        Else
                            flin.vTipoIvaAdic = StrIva
                        End If
                    End If

                    'Detalle
                    If flin.bonificacion <> 0 Then
                        ' The promotion lookup only runs for lines whose bonificacion is non-zero,
                        ' and the first matching FACTURA LINEA CLIENTE promotion line for the
                        ' product is linked.
                        Dim lstPromoL = promocion_linea.getLstPromocionLineaProducto(ClsVariablesSesion.Instancia.getConn, "FACTURA LINEA CLIENTE", flin.Producto, 1)
                        If lstPromoL.Any Then
                            flin.Promocion_linea = lstPromoL.First
                            flin.promocion_linea_id = flin.Promocion_linea.id
                        End If
                    End If

                    'Costo
                    If flin.producto_stk_id > 0 Then
                        ' Cost is taken from the first source present in this order: the stock
                        ' product, then the product, then the work price (its cost or its sale
                        ' price depending on Param_USA_COSTOS_TRABAJOS), otherwise zero.
                        flin.costo = flin.Producto_stk.vCostoBruto
                    ElseIf flin.producto_id > 0 Then
                        flin.costo = flin.Producto.vCostoBruto
                    ElseIf flin.trabajo_precio_id > 0 Then
                        If cfg_Configuracion.Param_USA_COSTOS_TRABAJOS Then
                            flin.costo = flin.TrabajoPrecio.costo
                        Else
                            flin.costo = flin.TrabajoPrecio.precio_vta
                        End If
                    Else
                        flin.costo = 0
                    End If
                Else
                    Throw New Exception($"No se encontró el producto: {li.productName} - Id Web = {li.productId}.")
                End If

                'Si es control de lote, genero 1 factura_linea x lote
                If flin.vProducto.control_lote Then
                    ' For lot-controlled products, the quantity is spread over lots. Each pass
                    ' takes the lot ObtenerUltimoLote returns, excluding lots already used up,
                    ' clones the line, and gives the clone either the whole remainder or that
                    ' lot's stock. Example: 10 units with lots of 4 and then 8 produce a line of 4
                    ' and a line of 6. A default lot absorbs whatever remains and ends the loop.
                    Dim CantALlenarConLotes As Decimal = flin.cantidad
                    Dim LoteActual As New producto_lote
                    Dim lstLotesExcluidos As New List(Of Integer)
                    While CantALlenarConLotes > 0
                        LoteActual = modStock.ClsProductoLote.ObtenerUltimoLote(flin.vProducto, flin.Deposito, lstLotesExcluidos, True)
                        Dim fl As factura_linea = flin.CloneAll
                        If LoteActual.cantidad >= CantALlenarConLotes OrElse LoteActual.vEsLoteDefecto Then
                            fl.cantidad = CantALlenarConLotes
                        Else
                            fl.cantidad = LoteActual.cantidad
                            lstLotesExcluidos.Add(LoteActual.id)
                        End If
                        fl.vAdicNroLote = LoteActual.nro_lote
                        fl.vAdicVencimientoLote = LoteActual.vencimiento
                        ClsFactura.Factura.lst_FacturaLinea.Add(fl)
                        If LoteActual.vEsLoteDefecto Then
                            CantALlenarConLotes = 0
                        Else
                            CantALlenarConLotes -= fl.cantidad
                        End If
                    End While
                Else
                    ' Products without lot control add the single line built above.
                    ClsFactura.Factura.lst_FacturaLinea.Add(flin)
                End If

            Next

            'SERVICIOS
            If Ord.shippingAmount <> 0 Then
                ' A non-zero shipping amount becomes a one-unit line for the first service marked
                ' as shipping cost, invoiceable and applicable to clients. The line uses that
                ' service's IVA and zero cost; without such a service the invoice fails.
                Dim ServEnvio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.get_vEsTipo("COSTO DE ENVIO") AndAlso x.get_vEsTipo("FACTURA") AndAlso x.get_vAplicableA("CLIENTE"))
                If ServEnvio IsNot Nothing Then
                    Dim fServ As New factura_linea
                    fServ.Factura = ClsFactura.Factura
                    fServ.cantidad = 1
                    fServ.precio = Ord.shippingAmount
                    fServ.descripcion = ServEnvio.descripcion
                    fServ.EstadoFila = estados_fila.Insertado
                    fServ.iva = ServEnvio.iva
                    fServ.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    fServ.servicio_id = ServEnvio.id
                    fServ.Servicio = ServEnvio
                    fServ.costo = 0
                    ClsFactura.Factura.lst_FacturaLinea.Add(fServ)
                Else
                    Throw New Exception($"No se encontró el concepto para : COSTO DE ENVIO.")
                End If
            End If

            'Promociones
            AplicarPromocion("DESCUENTO", Ord.discountAmount, ClsFactura.Factura)
            ' Discount, coin and promoted-product amounts each add discount lines only after
            ' products and shipping exist, because AplicarPromocion picks the IVA rate from the
            ' lines already on the invoice. Later calls also see the lines added by earlier ones,
            ' and a zero amount adds nothing.
            AplicarPromocion("Delicoins", Ord.delicoinsUsados, ClsFactura.Factura)
            AplicarPromocion("Productos Promocionados", Ord.discountProduct, ClsFactura.Factura)

            'PAGOS
            Dim Fdp As forma_pago
            ' The order's own payment method is used only for status "30". Every other status,
            ' such as "20" from the pending search, is booked to the CTA CTE form of payment.
            If Ord.orderStatus = "30" Then 'Pago Recibido
                Fdp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = Ord.paymentMethod)
            Else
                Fdp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CTA CTE")
            End If

            If Fdp IsNot Nothing Then

                'Genero factura_pago
                Dim fpago As New pago
                fpago.forma_pago_id = Fdp.id
                fpago.Factura = ClsFactura.Factura
                ' A single payment covers the whole orderTotal, and the check at the end compares
                ' it with the invoice total.
                fpago.importe = Ord.orderTotal

                ClsFactura.Factura.lst_Pago.Add(fpago)
                If Fdp.tipo.ToUpper = "CTA CTE" Then
                    ' The plan is the lowest-instalment entry with at most one instalment for this
                    ' form of payment, falling back to one with forma_pago_id 0. Its interest
                    ' becomes the surcharge and its rule sets the due date; without any plan, the
                    ' due date is the invoice date.
                    Dim cfg = ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x) x.cuota).ToList.Find(Function(x) x.cuota <= 1 And x.forma_pago_id = Fdp.id)
                    If cfg Is Nothing Then cfg = ClsEnumerados.Instancia.lst_PlanesFinanciacion.OrderBy(Function(x) x.cuota).ToList.Find(Function(x) x.cuota <= 1 And x.forma_pago_id = 0)
                    If cfg IsNot Nothing Then
                        'Genero cta cte.
                        fpago.recargo = cfg.interes
                        With fpago.PagoCtaCte
                            .Pago = fpago
                            .cuotas = 1
                            .vencimiento = cfg.CalcularVencimiento(ClsFactura.Factura.fecha)
                        End With
                    Else
                        With fpago.PagoCtaCte
                            .Pago = fpago
                            .cuotas = 1
                            .vencimiento = ClsFactura.Factura.fecha
                        End With
                    End If
                ElseIf Fdp.tipo.ToUpper = "TARJETA" Then

                    ' Card data comes from the Mobbex payload: the first six characters of
                    ' cardNumber, the source name and the ticket number. The six-character string
                    ' is converted to Integer when passed to the lookup helpers, which may insert
                    ' card and plan rows inside the open transaction.
                    Dim CodTarjeta As String = Ord.datosAdicionales.jsonMobbex.data.Find(Function(x) x.key = "cardNumber").value.Substring(0, 6)
                    Dim NombTarj As String = Ord.datosAdicionales.jsonMobbex.data.Find(Function(x) x.key = "sourceName").value
                    Dim NroTicket As String = Ord.datosAdicionales.jsonMobbex.data.Find(Function(x) x.key = "ticketNo").value

                    fpago.PagoTarjeta = Nothing
                    With fpago.PagoTarjeta
                        .Pago = fpago
                        .fecha = ClsMain.FechaHoy
                        ' The plan, the bank card, the plan's best promotion with its percentages
                        ' and limit, and the batch are all resolved here, and the ticket number is
                        ' stored as the coupon.
                        .Tarjeta_Cobro = getPlanTarjetaCobro(CodTarjeta, NombTarj)
                        .tarjeta_cobro_id = .Tarjeta_Cobro.id
                        .Tarjeta_Banco = getTarjetaBanco(CodTarjeta, NombTarj)
                        .tarjeta_banco_id = .Tarjeta_Banco.id
                        .v_Promocion = .Tarjeta_Cobro.v_mejor_promocion
                        .Tarjeta_Promocion = .Tarjeta_Cobro.v_mejor_promocion
                        .tarjeta_promocion_id = .Tarjeta_Promocion.id
                        .porcentaje_banco = .Tarjeta_Promocion.porcentaje_banco
                        .porcentaje_comercio = .Tarjeta_Promocion.porcentaje_comercio
                        .porcentaje_tarjeta = .Tarjeta_Promocion.porcentaje_tarjeta
                        .tope_cliente = .Tarjeta_Promocion.tope_cliente
                        .cuotas = 1
                        .cupon = NroTicket
                        .Lote_ = getLote(.Tarjeta_Banco.tarjeta_id)
                        .lote_id = .Lote_.id
                        .lote = .Lote_.nro_lote
                    End With
                End If
            Else
                Throw New Exception($"No se encontró la forma de pago: {Ord.paymentMethod}.")
            End If

            ' Both totals are rounded to cents away from zero, and only an invoice total above the
            ' payments by more than 0.20 fails. Example: 1000.25 against 1000.00 differs by 0.25
            ' and throws, while 1000.15 passes; payments above the invoice total always pass.
            Dim ttlF = Math.Round(ClsFactura.Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero)
            Dim ttlP = Math.Round(ClsFactura.Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)
            If (ttlF - ttlP) > 0.2 Then 'Tolerancia de 20 centavos de diferencia.
                Throw New Exception($"No coinciden los totales. Total Factura: {ttlF} Total Pagos: {ttlP} Total Orden {Ord.orderTotal}")
            End If

        Else
            Throw New Exception($"No se encontró el cliente: {Ord.CustomerName} - Id = {Ord.CustomerId}.")
        End If

        Return ClsFactura.Factura
    End Function

    ''' <summary>
    ''' Returns the first collection plan of the card's tarjeta, creating and inserting a
    ''' one-instalment plan when there is none. If getTarjetaBanco gives Nothing, an unsaved empty
    ''' plan is returned.
    ''' </summary>
    Private Shared Function getPlanTarjetaCobro(ByVal codTarjeta As Integer, Optional ByVal nombTarjeta As String = "") As tarjeta_cobro
        Dim retorno As tarjeta_cobro
        Dim listaP = New List(Of tarjeta_cobro)
        Dim planNuevo = New tarjeta_cobro

        'BUSCO EL BANCO DE LA TARJETA
        Dim TargBanc = getTarjetaBanco(codTarjeta, nombTarjeta)
        If TargBanc IsNot Nothing Then
            listaP = tarjeta_cobro.FillListByTarjeta(TargBanc.tarjeta_id, ClsVariablesSesion.Instancia.getConn)

            If listaP IsNot Nothing AndAlso listaP.Any Then
                'Ya existe el plan de cobro descontable
                retorno = listaP.First
                Return retorno
            End If

            'No existe el plan descontable, genero uno
            With planNuevo
                ' The new plan covers the widest possible date range and is inserted in the
                ' session transaction, so it is discarded if the invoice rolls back.
                .plan = "1 CUOTA"
                .desde = Date.MinValue
                .hasta = Date.MaxValue
                .pago_dias = 0
                .tipo = "FECHA CIERRE"
                .cuota = 1
                .dia_cierre = 30
                .dia_cobro = 14
                .activo = True
                .tarjeta_id = TargBanc.tarjeta_id
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End With
        End If

        retorno = planNuevo
        Return retorno
    End Function

    ''' <summary>
    ''' Looks up a bank card by its numeric code. When none exists, it inserts one under the generic
    ''' "OTRO" bank and card in the session transaction, so an unknown card is registered on first
    ''' use.
    ''' </summary>
    Private Shared Function getTarjetaBanco(ByVal codTarjeta As Integer, Optional ByVal nombTarjeta As String = "") As tarjeta_banco
        Dim retorno As tarjeta_banco
        Dim listaP As List(Of tarjeta_banco)

        Dim NombreTarjeta As String = nombTarjeta
        Dim CodigoTarjeta As Integer = codTarjeta

        Dim targetaBancoNueva = New tarjeta_banco
        listaP = tarjeta_banco.FillListByCodigo(CodigoTarjeta, ClsVariablesSesion.Instancia.getConn)
        If listaP IsNot Nothing AndAlso listaP.Any Then
            'Ya existe la tarjeta
            retorno = listaP.First
        Else
            'No existe la tarjeta genero una nueva y le asigno el plan de cobro descontable
            With targetaBancoNueva
                .Banco = ClsEnumerados.Instancia.lst_Banco.Find(Function(x) x.nombre = "OTRO")
                .banco_id = .Banco.id
                ' The generic card is the DEBITO one when the uppercased source name contains
                ' "DÉBITO" or "DEBITO", and the CREDITO one otherwise. For example, "Tarjeta de
                ' débito" selects DEBITO.
                .Tarjeta = ClsEnumerados.Instancia.lst_tarjeta.Find(Function(x) x.nombre = "OTRO" AndAlso If(NombreTarjeta.ToUpper.Contains("DÉBITO") OrElse NombreTarjeta.ToUpper.Contains("DEBITO"), x.tipo = "DEBITO", x.tipo = "CREDITO"))
                .tarjeta_id = .Tarjeta.id
                .codigo = codTarjeta
                .vLimiteUsoTotalAdic = NombreTarjeta.ToUpper
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End With
            retorno = targetaBancoNueva
        End If

        Return retorno
    End Function

    ''' <summary>
    ''' Returns a batch for the current session date and time on the first active terminal that
    ''' accepts the card's tarjeta, or inserts a new one.
    ''' </summary>
    Private Shared Function getLote(ByVal tarjetaId As Integer) As lote
        Dim retorno As lote
        Dim listaP As List(Of lote)
        Dim loteNuevo = New lote

        Dim terminal = ClsEnumerados.Instancia.lst_PosnetEmpresa.Find(Function(x) Not x.baja _
                                                                                  AndAlso x.lst_TarjetaComercioPosnet.Exists(Function(y) y.Tarjeta_comercio.tarjeta_id = tarjetaId))
        ' The filter passes the session's FechaHora as both ends of the range, with the other
        ' arguments fixed, and the first batch returned is reused.
        listaP = lote.FillListByFilter(ClsVariablesSesion.Instancia.getConn,
                                       terminal.id,
                                       ClsVariablesSesion.Instancia.FechaHora,
                                       ClsVariablesSesion.Instancia.FechaHora,
                                       0,
                                       0,
                                       "T",
                                       0,
                                       False)
        If listaP IsNot Nothing AndAlso listaP.Any Then
            'Ya existe el lote
            retorno = listaP.First
        Else
            'Genero lote nuevo
            With loteNuevo
                ' Day and month are left-padded to two digits and joined with the year.
                .nro_lote = CerosAIzq(ClsVariablesSesion.Instancia.FechaHora.Day, 2, "0", True) & CerosAIzq(ClsVariablesSesion.Instancia.FechaHora.Month, 2, "0", True) & ClsVariablesSesion.Instancia.FechaHora.Year
                .fecha_apertura = ClsVariablesSesion.Instancia.FechaHora
                ' A new batch opens now, closes at the end of the current day, and belongs to the
                ' terminal found above.
                .fecha_cierre = FechaHoraHastaFin(ClsVariablesSesion.Instancia.FechaHora)
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .posnet_id = terminal.id
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                retorno = loteNuevo
            End With
        End If

        Return retorno
    End Function


    ''' <summary>
    ''' Adds a discount line of ImportePromo for the promotion tied to the marketing entry whose
    ''' description matches NombrePromo, ignoring case and surrounding spaces. The line takes the
    ''' IVA rate of the largest positive-subtotal IVA group already on the invoice, and it is split
    ''' in two when its IVA would exceed that group's IVA and another group exists. A non-zero
    ''' amount without a matching marketing entry or promotion throws.
    ''' </summary>
    Private Shared Sub AplicarPromocion(ByVal NombrePromo As String, ByVal ImportePromo As Decimal, ByVal Factura As factura)
        If ImportePromo <> 0 Then
            'Obtengo marketing para filtrar las promociones
            Dim mkt As marketing = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = NombrePromo.Trim.ToUpper)
            If mkt IsNot Nothing Then

                Dim lstPromo As List(Of promocion_linea) = promocion_linea.getLstPromocionLineaMarketing(ClsVariablesSesion.Instancia.getConn, "FACTURA CLIENTE", 1, mkt.id)

                If lstPromo.Any Then
                    Dim Promo As promocion_linea = lstPromo.First

                    Dim LineaPromo As New factura_linea
                    With LineaPromo
                        .Factura = Factura
                        .cantidad = 1
                        .bonificacion = ImportePromo

                        ' Existing lines are grouped by rate and type, summing net IVA (line IVA
                        ' minus discount IVA) and subtotal. Groups without a positive subtotal are
                        ' dropped, and the rest are sorted by subtotal, largest first.
                        Dim Agrupados = From li In Factura.lst_FacturaLinea
                                        Group li By iva = li.iva, vTipoIvaAdic = li.vTipoIvaAdic
                                        Into montoIva = Sum(li.v_montoIvaPeso - li.v_iva_bonificacion), montoBruto = Sum(li.v_Subtotal)

                        Dim lst = Agrupados.Select(Function(a) New With {a.iva, a.montoIva, a.montoBruto, a.vTipoIvaAdic}).Where(Function(a) a.montoBruto > 0).OrderByDescending(Function(a) a.montoBruto) _
                                    .Select(Function(a) New With {a.iva, a.montoIva, a.montoBruto, a.vTipoIvaAdic}).ToList

                        If lst IsNot Nothing AndAlso lst.Any Then
                            .iva = lst.First.iva
                            .vTipoIvaAdic = lst.First.vTipoIvaAdic
                        End If

                        .descripcion = Promo.descripcion
                        .EstadoFila = estados_fila.Insertado
                        .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                        .promocion_linea_id = Promo.id
                        .Promocion_linea = Promo
                        ' Split rule: the first part is the largest group's subtotal minus 0.1 and
                        ' is added as a clone, and the remainder goes to the second group's rate.
                        ' Example: 500 off with a largest group of 300 gives 299.9 at the first
                        ' rate and 200.1 at the second.
                        If .v_iva_bonificacion > lst.First.montoIva AndAlso lst.Count > 1 Then
                            'En el caso de que la promocion se sobre pase del monto mayor lst.montoBruto
                            Dim amsMontoBruto As Double = lst.First.montoBruto - 0.1
                            .bonificacion = amsMontoBruto
                            Factura.lst_FacturaLinea.Add(.Clone)
                            .bonificacion = CDbl(ImportePromo) - amsMontoBruto
                            .iva = lst(1).iva
                        End If
                        .costo = 0
                    End With
                    ' The single line, or the remainder after a split, is added last.
                    Factura.lst_FacturaLinea.Add(LineaPromo)
                Else
                    Throw New Exception($"No se encontró la promocion para el cupon: {NombrePromo}.")
                End If
            Else
                Throw New Exception($"No se encontró la promocion para el cupon: {NombrePromo}.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the invoice in a ClsFacturaVta and, for each line in turn, makes it the current line
    ''' and applies current-account and card interest.
    ''' </summary>
    Private Shared Sub AgregarInfoLineas(ByVal f As factura)
        Dim ClsFact As New ClsFacturaVta
        ClsFact.Factura = f
        For Each fl In f.lst_FacturaLinea
            ClsFact.FacturaLinea = fl

            ClsFact.AplicarInteresesCtaCte()
            ClsFact.AplicarInteresesTarjeta()
        Next
    End Sub

#End Region

#Region "PROCESOS"
    ''' <summary>
    ''' Collects the orders to invoice into Cls.lstOrder. The status "20" results are copied aside
    ''' before the second search and then appended to what lstOrder holds after the status "30"
    ''' search, so both sets are invoiced in one run.
    ''' </summary>
    Private Shared Sub BuscarOrdenesAFacturar(ByRef Cls As ClsZalritix)
        'Se agrega la facturacion de las ordenes en estado PAGO PENDIENTE (20)
        Dim StrEstado = "20"
        Dim lOrdPagoRecibido As New List(Of order)

        EscribirLinea(vbCrLf)
        EscribirLinea("Buscando ordenes en estado PAGO PENDIENTE (20)..." & vbCrLf)
        ' Both searches use the same open-ended range, from Date.MinValue to a far-future limit.
        Cls.BuscarOrders(StrEstado, Date.MinValue, #12/31/2100#)
        lOrdPagoRecibido.AddRange(Cls.lstOrder)

        EscribirLinea("Se encontraron " & Cls.lstOrder.Count & " ordenes de PAGO PENDIENTE para facturar." & vbCrLf)

        StrEstado = "30"
        EscribirLinea("Buscando ordenes en estado PAGO RECIBIDO (30)..." & vbCrLf)
        Cls.BuscarOrders(StrEstado, Date.MinValue, #12/31/2100#)

        EscribirLinea("Se encontraron " & Cls.lstOrder.Count & " ordenes de PAGO RECIBIDO para facturar." & vbCrLf)
        Cls.lstOrder.AddRange(lOrdPagoRecibido)

        EscribirLinea(vbCrLf)
        EscribirLinea("En total hay " & Cls.lstOrder.Count & " ordenes para facturar." & vbCrLf)
        EscribirLinea(vbCrLf)
    End Sub

    ''' <summary>
    ''' Batch entry point: clears the log buffer, gathers the orders, invoices them district by
    ''' district, and writes the collected log to a file. Each order is first requested as a test
    ''' invoice (conciliado False), which FacturaFromOrder may still promote. Errors accumulate in
    ''' strErrores instead of stopping the batch.
    ''' </summary>
    Public Shared Sub FacturarCarritosPendientes(ByRef strErrores As String)
        strMensajes = ""
        Dim FechaI As DateTime = ClsVariablesSesion.Instancia.FechaHora
        EscribirLinea($"Inicio: {FechaI}")
        EscribirLinea("")

        Dim Cls As New ClsZalritix
        BuscarOrdenesAFacturar(Cls)

        'FACTURO LOS CARRITOS AGRUPADOS POR LOCALIDAD
        Dim GruposDistritosIds = (From o In Cls.lstOrder
                                  Where o.shippingAddress IsNot Nothing
                                  Group By o.shippingAddress.districtId Into Group).ToList
        ' Orders are grouped by shipping districtId; orders without a shipping address fall into
        ' no group and are not invoiced.
        For Each gd In GruposDistritosIds
            'Muestro el mensaje
            EscribirLinea("******** Facturando " & gd.Group.Count & " ordenes de la localidad " & gd.Group.First.shippingAddress.districtName.ToUpper & " ********" & vbCrLf)

            ' The session singleton is reset before each district, so each group starts from a
            ' newly built session.
            ClsVariablesSesion.Instancia = Nothing

            For Each Ord In gd.Group.ToList
                If Not FacturarCarrito(Ord, False, strErrores, False) Then
                    ' When the first attempt fails and this parameter is "1", the order is retried
                    ' with verificarConciliacionFactura False, which skips the conciliation checks
                    ' and keeps it a test invoice. If the first attempt had already saved the
                    ' invoice, the retry finds and reuses it.
                    If "1" = parametro.GetValor("FACTURACION MASIVA PRUEBA ANTE FALLOS", "0", "Para la facturación masiva de venta web. 1=Si falla la facturación oficial, se intenta facturar en Prueba. 0=Sólo se factura en oficial.", , "WEB") Then
                        'Si la facturación oficial falla, intento facturar en modo prueba.
                        FacturarCarrito(Ord, False, strErrores, False, False)
                    End If
                End If
            Next
        Next

        'Muestro la duracion del proceso
        Dim FechaF As DateTime = ClsVariablesSesion.Instancia.FechaHora
        ' The duration is measured between two readings of the session's FechaHora.
        Dim timespan As TimeSpan = CalcularDuracion(FechaI, FechaF)
        EscribirLinea($"********************* PROCESO TERMINADO {FechaF} - Duración: {timespan.ToString} *********************")
        EscribirLinea("")

        'Guardo los mensajes
        GuardarLogFacturacion()
    End Sub

    ''' <summary>
    ''' The path is base + "\LOG Facturas Zalritix\YYYYMM\YYYYMMDD" and the file is "YYYYMMDD HH
    ''' logFacturaZalritix.txt". All runs within the same hour share one file name.
    ''' </summary>
    Private Shared Sub GuardarLogFacturacion()
        Dim ahora = ClsMain.FechaHora
        ' StrRuta is a separator plus the year and two-digit month, and StrRuta2 adds the
        ' two-digit day. The file name starts with StrRuta2, so it carries a leading separator.
        Dim StrRuta As String = $"{IO.Path.DirectorySeparatorChar}{ahora.Year}{CerosAIzq(ahora.Month, 2, "0", True)}"
        Dim StrRuta2 As String = $"{StrRuta}{CerosAIzq(ahora.Day, 2, "0", True)}"
        Dim Nombre As String = StrRuta2 & " " & CerosAIzq(ahora.Hour, 2, "0", True)
        Nombre += " logFacturaZalritix.txt"
        Dim RutaOrigen As String = "ESCRITORIO"
        RutaOrigen = parametro.GetValor("RUTA LOG FACTURAS ZALRITIX", RutaOrigen, "Ruta para almacenar los archivos con el log de errores del proceso de Facturación Masiva para ZALRITIX. Colocando 'ESCRITORIO' se utiliza el Escritorio local.", , "IMPORTACION")
        ' Under Option Compare Text the check for "ESCRITORIO" ignores case, and that value
        ' selects the local desktop; any other value is used as the base folder.
        If RutaOrigen = "ESCRITORIO" Then RutaOrigen = My.Computer.FileSystem.SpecialDirectories.Desktop
        RutaOrigen += "\LOG Facturas Zalritix"
        RutaOrigen += StrRuta & StrRuta2
        ' strMensajes is written as the file content. A non-empty error string from
        ' CrearArchivoTxt is only logged, so a failed write does not stop the batch.
        Dim StrError = CrearArchivoTxt(False, "", RutaOrigen, strMensajes, Nombre, ".txt", Nothing, False, True, "")
        If Not String.IsNullOrWhiteSpace(StrError) Then
            EscribirLinea(StrError)
        End If

    End Sub


#End Region

End Class
