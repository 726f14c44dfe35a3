' Turns web store orders into sales invoices. FacturarCarritosPendientes fetches orders in states
' 20 and 30 through BuscarOrdenesAFacturar, groups them by shipping district and passes each one
' to FacturarCarrito. FacturarCarrito reuses an invoice already linked to the order or builds one
' with FacturaFromOrder. FacturaFromOrder fills in the branch, customer, point of sale, lines,
' discounts (through AplicarPromocion) and payment, inserting card plan, card and batch records
' through getPlanTarjetaCobro, getTarjetaBanco and getLote when they are missing. FacturarCarrito
' then persists and commits the invoice in the session transaction and marks the order as
' invoiced. ClsVariablesSesion.Instancia supplies the connection, transaction, branch, user and
' clock to every step, and with Option Compare Text every string compared with = or <> here,
' including inside lambdas, ignores case.
Option Compare Text

Imports System.IO
Imports modEntities.ClsEnumerados
Imports modWebServices
Imports modWebServices.ent_zalritix
Imports modEntities.ClsPermisos
Imports modEntities
Imports modFunciones
Imports modStock

''' <summary>
''' Every method here is Shared; an instance is created only in FacturarCarritosPendientes, to run
''' the order search and hold the resulting lstOrder.
''' </summary>
Public Class ClsZalritix
    Inherits modWebServices.ClsZalritix

    ''' <summary>
    ''' Bills one order and returns True only when the invoice was committed and the order's state
    ''' change also succeeded. conciliado is taken ByVal here but passed ByRef to FacturaFromOrder,
    ''' so the local value can turn True there and later decides the wording of the failure mail. On
    ''' failure the error goes to a message box in GUI mode, or to the log and the administrator's
    ''' mail otherwise.
    ''' </summary>
    Public Shared Function FacturarCarrito(Ord As ent_zalritix.order, usarInterfazGrafica As Boolean, ByRef strErrores As String,
                                           conciliado As Boolean, Optional verificarConciliacionFactura As Boolean = True) As Boolean
        ' strMjeLocal is a shared buffer handed to ImportarCliente and appended to the failure
        ' mail; it is cleared here and again at the end so each mail carries only this order's
        ' messages.
        strMjeLocal = ""
        Dim FacturaEnOracle As Boolean = False
        Dim ObjFactura As New ClsFacturaVta
        ' Records that this call set the session branch itself, so the whole session is discarded
        ' before returning.
        Dim SucursalCambiada As Boolean = False
        Dim guardo As Boolean = False
        ' Lets the Catch know whether the transaction can still be rolled back.
        Dim commiteado As Boolean = False

        ' FacturaFromOrder fills this list with products that had no IVA rate; it is mailed after
        ' the Try whether or not billing succeeded.
        Dim lstProdSinIVA As New List(Of producto)

        EscribirLinea($"* Venta de: {Ord.CustomerName}{IIf(Not conciliado, " (Prueba)", "")}")

        ' Opens the session transaction that getTarjetaBanco, getPlanTarjetaCobro and getLote use
        ' for their inserts; it is committed once below.
        ClsVariablesSesion.Instancia.IniciarTrn()

        Try
            Dim Id As Integer?
            Dim Facturas As List(Of factura)

            Id = Ord.Id
            ' Looks for invoices already stored under this order's web id, so rerunning an order
            ' only updates its web state instead of creating a second invoice.
            Facturas = factura.FillListbyIdWeb(Id,
                                               ClsVariablesSesion.Instancia.getConn)

            ' With one match or with several, the first one is reused and nothing new is saved;
            ' the two branches differ only in their log text.
            If Facturas.Count = 1 Then
                ObjFactura.Factura = Facturas.First
                If usarInterfazGrafica = False Then EscribirLinea($"Ya existe la factura para la Orden Id {Ord.Id}. Se cambiara su estado a FACTURADA.")
            ElseIf Facturas.Count > 1 Then
                ObjFactura.Factura = Facturas.First
                If usarInterfazGrafica = False Then EscribirLinea($"Se encontraron {Facturas.Count} facturas asociadas a la Orden Id {Ord.Id}. Se cambiara su estado a FACTURADA.")
            Else
                If usarInterfazGrafica = False Then EscribirLinea("---------> Creando factura para la Orden Id: " & Id)

                ' May throw at the first missing piece of data, which sends control straight to
                ' the Catch with nothing committed.
                ObjFactura.Factura = FacturaFromOrder(Ord, conciliado, verificarConciliacionFactura, lstProdSinIVA)

                AgregarInfoLineas(ObjFactura.Factura)

                If usarInterfazGrafica = False Then EscribirLinea("Guardando factura Nro: " + ObjFactura.Factura.v_PrefijoTipoNro)
                ObjFactura.PersistirFacturaVentaCantidad(True, FacturaEnOracle)
                If usarInterfazGrafica = False Then EscribirLinea("Se genero correctamente la FE Nro: " + ObjFactura.Factura.v_PrefijoTipoNro)
            End If

            ' The commit comes before the branch switch and the web state change, so a failure in
            ' those later steps leaves the invoice saved but returns False; a retry then takes the
            ' existing-invoice path above.
            ClsVariablesSesion.Instancia.getTrn.Commit()
            commiteado = True

            ' Only when the session had no branch and the invoice has one: the session is moved to
            ' the invoice's branch and flagged for disposal at the end.
            If ClsVariablesSesion.Instancia.Sucursal.id = 0 AndAlso ObjFactura.Factura.sucursal_id > 0 Then
                SucursalCambiada = True
                SetearVariablesSesion(ObjFactura.Factura.Sucursal)
            End If

            ' Receives either the reused invoice or the new one.
            CambiarEstadoOrderFacturada(Ord, ObjFactura.Factura)

            If usarInterfazGrafica = False Then EscribirLinea("Se cambio a estado FACTURADA la Orden Id: " & Id)

            guardo = True
        Catch ex As Exception
            ' After a commit there is nothing to undo; the IsNot Nothing check keeps the rollback
            ' from failing when no transaction exists.
            If Not commiteado AndAlso ClsVariablesSesion.Instancia.getTrn IsNot Nothing Then
                ClsVariablesSesion.Instancia.getTrn.Rollback()
            End If
            Dim strError As String = My.Resources.ERROR_GUARDAR & vbCrLf & ex.Message
            If usarInterfazGrafica Then
                MessageBox.Show(strError, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                EscribirLinea("(X)(X)(X) ---------> No se pudo generar la factura. DETALLE: " & strError)

                ' conciliado here is the value after FacturaFromOrder may have switched it to
                ' True, so the note about a test retry is added only when official billing was
                ' attempted and the parameter is "1"; the retry itself is run by
                ' FacturarCarritosPendientes.
                If conciliado Then
                    If parametro.GetValor("FACTURACION MASIVA PRUEBA ANTE FALLOS", "0",
                                          "Para la facturación masiva de venta web. 1=Si falla la facturación oficial, se intenta facturar en Prueba. 0=Sólo se factura en oficial.",
                                          ClsEnumerados.Acceso.Usuario, "WEB") = "1" Then
                        strError &= $"{vbCrLf}El parámetro FACTURACION MASIVA PRUEBA ANTE FALLOS está en 1: Se intentará facturar en PRUEBA.{vbCrLf}"
                    End If
                End If

                ' The mail combines the order id, the customer, the error and everything collected
                ' in strMjeLocal for this order.
                strError = $"Orden Nro {Ord.Id} del cliente {Ord.CustomerName}. {vbCrLf}{vbCrLf} MENSAJE DE ERROR ERROR:{vbCrLf}{strError}{vbCrLf}{vbCrLf}TODOS LOS MENSAJES:{vbCrLf}{strMjeLocal}"
                EnviarMailAdministrador(strError, "ERRORES FACTURACION MASIVA")
            End If
        End Try

        ' For example, two flagged products give a header line followed by two "Producto: code -
        ' description." lines in one mail.
        If lstProdSinIVA.Any Then
            Dim msSinIva As String = "Los siguientes productos no poseen IVA:" & vbCrLf
            For Each p In lstProdSinIVA
                msSinIva += $"Producto: {p.cod_bar} - {p.descripcion}." & vbCrLf
            Next
            EnviarMailAdministrador(msSinIva, "ERRORES FACTURACION MASIVA")
        End If

        ' Mail sending, the success message and the final EXITO log line all happen only when the
        ' point of sale has vEnviaMailAdic set.
        If guardo Then
            If ObjFactura.Factura.Pto_vta.vEnviaMailAdic Then
                Dim mail As String = ObjFactura.Factura.Entidad.v_FirstMail
                If Not String.IsNullOrWhiteSpace(mail) Then
                    If usarInterfazGrafica = False Then EscribirLinea("Enviando comprobante al mail: " & ObjFactura.Factura.Entidad.v_FirstMail)
                    Dim rta As String = ""
                    ' A non-empty rta after the call is treated as a failed send; it is reported
                    ' but does not change the result.
                    ObjFactura.ImprimirReporteComprobanteVenta(True, False, False, False, True, False, rta, usarInterfazGrafica, "")
                    If Not String.IsNullOrWhiteSpace(rta) Then
                        If usarInterfazGrafica Then
                            MessageBox.Show($"No se pudo enviar el comprobante al mail {mail}.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            EscribirLinea($"(x) No se pudo enviar el comprobante al mail {mail}.")
                        End If
                    End If
                Else
                    If usarInterfazGrafica Then
                        MessageBox.Show($"El cliente no posee mail para enviar el comprobante.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        EscribirLinea($"(x) El cliente no posee mail para enviar el comprobante.")
                    End If
                End If

                ' nro_factura already has the point-of-sale number and the padded counter joined
                ' by a dash, as built in FacturaFromOrder.
                Dim comprobante As String = $" Factura {ObjFactura.Factura.tipo} {ObjFactura.Factura.nro_factura}."
                If usarInterfazGrafica Then
                    MessageBox.Show(My.Resources.EXITO_GUARDAR & comprobante, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    EscribirLinea("--- EXITO ---")
                End If
            End If

            ' Runs for every saved invoice, whether or not the mail branch ran.
            ObtenerDatosMobbex(ObjFactura.Factura)

        End If

        If usarInterfazGrafica = False Then EscribirLinea("-----------------------------------------")

        ' Al terminar limpiamos las variables de mensaje donde se acumula toda la info.
        strMjeLocal = ""

        If SucursalCambiada Then
            ' Clearing the singleton means the branch this call chose is not carried into the next
            ' use of ClsVariablesSesion.Instancia.
            ClsVariablesSesion.Instancia = Nothing
        End If

        Return guardo
    End Function


    ''' <summary>
    ''' Builds an invoice object for the web order without saving the invoice itself, and throws an
    ''' Exception with a readable message when the branch, customer, an address, the point of sale,
    ''' the invoice type, a deposit, a product, the shipping concept, a promotion or the payment
    ''' method cannot be found, or when the totals differ. Card plan, card and batch records it
    ''' needs are inserted with the session transaction, so it must run inside the transaction
    ''' opened by FacturarCarrito. conciliado comes back True when a rule below switches the invoice
    ''' to official; lstProdSinIVA may be Nothing.
    ''' </summary>
    Public Shared Function FacturaFromOrder(Ord As ent_zalritix.order, ByRef conciliado As Boolean, Optional verificarConciliacionFactura As Boolean = True, Optional ByRef lstProdSinIVA As List(Of producto) = Nothing) As factura

        Dim ObjFactura As New factura
        With Ord

            ' Picks the first active branch flagged vVentasAdic whose locality has vIdWebAdic = 1;
            ' it decides the session branch and the sale deposits, while sucursal_id is later
            ' replaced by the point of sale's branch.
            Dim SucursalEntrega As sucursal = ClsEnumerados _
                                              .Instancia _
                                              .lst_SucursalActivas _
                                              .Find(Function(x) x.vVentasAdic AndAlso x.Localidad.vIdWebAdic = 1)

            If SucursalEntrega Is Nothing OrElse SucursalEntrega.id = 0 Then
                Throw New Exception($"No se encontró una sucursal en la localidad de entrega del pedido: {.shippingAddress.districtId} - {.shippingAddress.districtName}.")
            End If

            ' Si ya esta seteada la sucursal en la variable de sesion... Continuamos con esa.. y no cambiamos, para evitar errores de ComprobantesNro posiblemente pisados
            If ClsVariablesSesion.Instancia.Sucursal.id = 0 Then
                SetearVariablesSesion(SucursalEntrega)
            End If

            ObjFactura.Sucursal = SucursalEntrega
            ObjFactura.sucursal_id = SucursalEntrega.id

            ' This is the order id, the same value FacturarCarrito passes to
            ' factura.FillListbyIdWeb.
            ObjFactura.vIdWebAdic = .Id
            ObjFactura.conciliado = conciliado
            ObjFactura.ticket_proforma = .datosAdicionales.cartId

            ' An order paid on delivery is created as unpaid, and pagado gates the last
            ' conciliation rule below.
            ObjFactura.pagado = Not .datosAdicionales.pagoEnLaEntrega
            ObjFactura.vIdPagoWebAdic = .paymentMethod
            ObjFactura.vMedioPagoWeb = .datosAdicionales.medioDePagoEnLaEntrega

            Dim usr As User = api_zalritix.getUser(.CustomerId)
            ' The null-conditional check turns a missing user and an id of 0 into the same
            ' failure.
            If usr?.Id Is Nothing OrElse usr.Id = 0 Then
                Throw New Exception("No se pudo obtener los datos del cliente.")
            Else
                EscribirLinea("Importar todos los datos del cliente.")
                Dim ClienteImportado As cliente = ImportarCliente(usr, strMjeLocal, Date.MinValue, Date.MinValue)
                If ClienteImportado Is Nothing OrElse ClienteImportado.id = 0 Then
                    Throw New Exception("No se pudo importar el cliente.")
                Else
                    ObjFactura.Cliente = ClienteImportado
                End If
            End If

            'tratamiento diferencial de la Factura Conciliada -> por ahora
            If verificarConciliacionFactura Then
                ' The rules are tried in order and only the first match sets conciliado. All of
                ' them except the parameter rule also need a positive order total and an invoice
                ' that is not already official. Example: a test order of 500 paid with "Tarjetas",
                ' from a customer without the FACTURAR SIEMPRE feature, becomes official through
                ' the third rule.
                Dim ConfigFacturarSiempreEnOrdenCarrito As String = parametro.GetValor("FACTURA SIEMPRE CARRITO", "0",
                                                              $"0 = Tiene en cuenta los demas parametros {vbCrLf}1 = Factura Siempre",
                                                              ClsEnumerados.Acceso.Administrador, "ZALRITIX")

                If ConfigFacturarSiempreEnOrdenCarrito = "1" Then
                    ObjFactura.conciliado = True
                    conciliado = True

                ElseIf Not ObjFactura.conciliado AndAlso .orderTotal > 0 AndAlso ObjFactura.Cliente.CaractFacturarSiempre("SI") Then
                    EscribirLinea("Cambiando a FACTURA CONCILIADA: El cliente tiene configurada la característica CLIENTE.FACTURAR SIEMPRE = 'SI'.")
                    ObjFactura.conciliado = True
                    conciliado = True

                ElseIf Not ObjFactura.conciliado AndAlso .orderTotal > 0 AndAlso
                    {"BilleteraVirtual", "Tarjetas"}.Contains(ObjFactura.vMedioPagoWeb) Then
                    EscribirLinea("Cambiando a FACTURA CONCILIADA: La Forma de Pago utilizada tiene configurado el adicional conciliar_en_hr = 1.")
                    ObjFactura.conciliado = True
                    conciliado = True

                ElseIf Not ObjFactura.conciliado AndAlso ObjFactura.pagado AndAlso ObjFactura.vIdPagoWebAdic <> "" AndAlso .orderTotal > 0 AndAlso
               ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.vIdWebAdic = ObjFactura.vIdPagoWebAdic) AndAlso
               ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = ObjFactura.vIdPagoWebAdic).vConciliarEnHR Then
                    ' Reached only for a paid order with a web payment id whose forma_pago has
                    ' vConciliarEnHR; Exists runs before Find, so vConciliarEnHR is never read
                    ' from Nothing.
                    EscribirLinea("Cambiando a FACTURA CONCILIADA: La Forma de Pago utilizada tiene configurado el adicional conciliar_en_hr = 1.")
                    ObjFactura.conciliado = True
                    conciliado = True

                End If

            End If

            ' A customer without a positive id skips everything below and ends in the exception at
            ' the bottom.
            If ObjFactura.Cliente.id > 0 Then

                ObjFactura.entidad_id = ObjFactura.Cliente.entidad_id

                ' Matches the order's billing address to a customer address through the web
                ' address id; otherwise ObtenerCrearClienteSucursal gets or creates one from the
                ' order's billing data.
                Dim CliSucFact As cliente_sucursal = ObjFactura.Cliente.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = .billingAddress.userAddressId)
                ' Elegir igual que Zalritix la direccion de facturacion por ID Adic
                ' Si no funciona porque no se importo el domicilio, seteo el domicilio de admin como PPAL
                If CliSucFact Is Nothing Then
                    CliSucFact = ObtenerCrearClienteSucursal(ObjFactura.Cliente, .billingAddress)
                End If

                If CliSucFact Is Nothing Then
                    Throw New Exception($"No se pudo identificar la dirección de facturación. Lat: {.shippingAddress.latitud} Long: {.shippingAddress.longitud} Id Web: {.billingAddressId}")
                End If

                ObjFactura.vIdClienteSucAdic = CliSucFact.id
                ObjFactura.EstadoFila = "N"
                ObjFactura.fecha = ClsMain.FechaHoy
                ObjFactura.observacion = .orderNote
                ' These extra values keep the web order id and the chosen delivery date, time slot
                ' and delivery-hour id on the invoice.
                ObjFactura.setAdicional("id_web_order", .Id.ToString)
                ObjFactura.setAdicional("fecha_envio_seleccionada", .fechaEnvioSeleccionada)
                ObjFactura.setAdicional("franja_horaria", .franjaHoraria)
                ObjFactura.setAdicional("hora_entrega_id", .horaDeEntregaId)

                ' Same lookup-or-create pattern for the shipping address, stored separately in
                ' vIdClienteSucEntregaAdic.
                Dim CliSucEntrega As cliente_sucursal = ObjFactura.Cliente.lst_Cliente_sucursal.Find(Function(x) x.vIdWebAdic = .shippingAddress.userAddressId)
                If CliSucEntrega Is Nothing Then
                    CliSucEntrega = ObtenerCrearClienteSucursal(ObjFactura.Cliente, .shippingAddress)
                End If

                If CliSucEntrega Is Nothing Then
                    Throw New Exception($"No se pudo identificar la dirección de entrega. Lat: {.shippingAddress.latitud} Long: {.shippingAddress.longitud} Id Web: {.shippingAddressId}")
                End If

                ObjFactura.vIdClienteSucEntregaAdic = CliSucEntrega.id

                ' The point of sale must share the billing locality's province, not be deleted, be
                ' in the invoice's mode and, for an official invoice, be fiscal with web-service
                ' e-invoicing; the first match wins. For example, an official invoice never picks
                ' a test point of sale or a non-fiscal one.
                Dim PV As pto_vta = ClsEnumerados.Instancia.lstPtoVta.Find(Function(pt) CliSucFact.Localidad.provincia_id = pt.Sucursal.Localidad.provincia_id And
                                                                            pt.v_Baja = False AndAlso
                                                                            pt.conciliado = ObjFactura.conciliado AndAlso
                                                                            (Not ObjFactura.conciliado OrElse (pt.vEsFiscal AndAlso pt.v_FEWebService)))

                If PV IsNot Nothing Then
                    ObjFactura.pto_vta_id = PV.id
                Else
                    Dim strConciliado As String = IIf(ObjFactura.conciliado, "electrónico", "prueba")
                    Dim Error1 As String = $"No se pudo encontrar un punto de venta {strConciliado} para facturar."
                    Error1 &= $"{vbCrLf}Motivo: el domicilio de facturación del cliente {ObjFactura.Cliente.Entidad.ApeyNom} está en la localidad "
                    Error1 &= $"'{CliSucFact.Localidad.nombre}' (id {CliSucFact.localidad_id}), y no hay ninguna sucursal con un punto de venta {strConciliado} en esa localidad."
                    Error1 &= $"{vbCrLf}Domicilio de facturación: {CliSucFact.direccion}."
                    Error1 &= $"{vbCrLf}Se debe corregir la localidad del domicilio del cliente, o dar de alta el punto de venta en una sucursal de esa localidad."
                    Throw New Exception(Error1)
                End If

                ' The invoice's branch now follows the point of sale and can differ from the
                ' delivery branch used for deposits.
                ObjFactura.sucursal_id = PV.sucursal_id
                ' The type depends on the company's IVA condition, the customer's IVA and the
                ' mode; the first type returned is used.
                Dim TipoFactura = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, ObjFactura.Entidad.iva, False, False, True, ObjFactura.conciliado)
                If TipoFactura.Any Then
                    ObjFactura.tipo = TipoFactura.First
                Else
                    Throw New Exception("No se pudo detectar el tipo de factura.")
                End If

                ObjFactura.tipo_factura = "VENTA"
                ' Example: if Pto_vta.vNro is 5 and ReturnLastNro returns 125 for this branch,
                ' type, mode and point of sale, nro_factura becomes "5-00000125", with the counter
                ' padded to eight digits.
                ObjFactura.nro_factura = $"{ObjFactura.Pto_vta.vNro}-{FuncUtiles.CerosAIzq(ObjFactura.ReturnLastNro(PV.sucursal_id,
                                                                                                                     ObjFactura.tipo,
                                                                                                                     ObjFactura.conciliado,
                                                                                                                     ObjFactura.pto_vta_id),
                                                                                              8, "0", True)}"
                ObjFactura.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                ObjFactura.vencimiento = ObjFactura.fecha
                ObjFactura.entrega_local = False


                ' Each item gives one line, or one line per lot when the product uses lots; a
                ' missing deposit or product stops the whole invoice.
                For Each OItem As ent_zalritix.orderItem In .orderItems

                    Dim FactLin As New factura_linea
                    FactLin.Factura = ObjFactura

                    FactLin.cantidad = OItem.quantity

                    ' Si se eligio una sucursal.. buscamos el deposito de Venta 
                    Dim DepTemp As New List(Of deposito)
                    ' For a branch in a group, the web deposits of every VENTA sector of the
                    ' group's branch are gathered; otherwise they come from lst_DepositoSucursal.
                    ' The first one is used, so every item gets the same deposit.
                    If SucursalEntrega.sucursal_grupo_id > 0 Then
                        For Each SucGrupo In SucursalEntrega.Sucursal_Grupo.Sucursal.lst_Sector
                            If SucGrupo.tipo = "VENTA" Then
                                DepTemp.AddRange(SucGrupo.lst_Deposito.Where(Function(d) d.vEsWebAdic).ToList)
                            End If
                        Next
                    Else
                        DepTemp = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA" AndAlso d.vEsWebAdic).ToList
                    End If

                    If DepTemp.Any Then
                        FactLin.deposito_id = DepTemp.First.id
                    Else
                        Throw New Exception("No se encontró un depósito de VENTA en la sucursal.")
                    End If
                    FactLin.v_deposito_id = FactLin.deposito_id
                    FactLin.descripcion = OItem.productName
                    FactLin.EstadoFila = "N"
                    FactLin.moneda_id = 1
                    FactLin.precio = OItem.productPrice

                    ' The first product stored with the item's web id is used.
                    Dim ProductoTemp As List(Of producto) = producto.FillListbyIdWeb(OItem.productId, ClsVariablesSesion.Instancia.getConn)
                    If ProductoTemp.Any Then
                        FactLin.Producto = ProductoTemp.First
                        FactLin.producto_id = FactLin.Producto.id
                        FactLin.cod_bar = FactLin.Producto.cod_bar
                        FactLin.iva = FactLin.vProducto.vIva
                        FactLin.vTipoIvaAdic = FactLin.vProducto.vTipoIvaAdic

                        Dim SinIVA As Boolean = False
                        ' Si el producto no tiene IVA, se le aplica el IVA de venta por defecto.
                        If FactLin.iva = 0 AndAlso (String.IsNullOrWhiteSpace(FactLin.vTipoIvaAdic) OrElse FactLin.vTipoIvaAdic = "G") Then
                            ' A zero rate with a blank type or type G counts as missing IVA; the
                            ' product is listed for the admin mail unless the caller passed no
                            ' list.
                            SinIVA = True
                            lstProdSinIVA?.Add(FactLin.Producto)
                        End If

                        ' A line tied to a work price also gets the default rate.
                        If FactLin.trabajo_precio_id > 0 Then SinIVA = True

                        If SinIVA Then
                            ' A numeric default such as "21" becomes the rate with type G; a
                            ' non-numeric default is stored as the type and leaves the rate
                            ' unchanged.
                            Dim IvaPorDefecto As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If IsNumeric(IvaPorDefecto) Then
                                FactLin.iva = CDec(IvaPorDefecto)
                                FactLin.vTipoIvaAdic = "G"
                            Else
                                FactLin.vTipoIvaAdic = IvaPorDefecto
                            End If
                        End If

                        ' Only a line with a bonus gets a promotion line, namely the first one
                        ' returned for "FACTURA LINEA CLIENTE".
                        If FactLin.bonificacion <> 0 Then
                            Dim PromLinea As List(Of promocion_linea) = promocion_linea.getLstPromocionLineaProducto(ClsVariablesSesion.Instancia.getConn, "FACTURA LINEA CLIENTE", FactLin.Producto, 1)
                            If PromLinea.Any Then
                                FactLin.Promocion_linea = PromLinea.First
                                FactLin.promocion_linea_id = FactLin.Promocion_linea.id
                            End If
                        End If

                        ' Para obtener el Costo
                        If FactLin.producto_stk_id > 0 Then
                            ' Cost comes from the stock record first, then the product, then the
                            ' work price (its cost or its sale price, depending on
                            ' Param_USA_COSTOS_TRABAJOS), and is 0 otherwise.
                            FactLin.costo = FactLin.Producto_stk.vCostoBruto
                        ElseIf FactLin.producto_id > 0 Then
                            FactLin.costo = FactLin.Producto.vCostoBruto
                        ElseIf FactLin.trabajo_precio_id > 0 Then
                            ' CBool accepts True/False or numeric text; any other parameter value
                            ' throws InvalidCastException, which FacturarCarrito catches.
                            If CBool(cfg_Configuracion.Param_USA_COSTOS_TRABAJOS) Then
                                FactLin.costo = FactLin.TrabajoPrecio.costo
                            Else
                                FactLin.costo = FactLin.TrabajoPrecio.precio_vta
                            End If
                        Else
                            FactLin.costo = 0
                        End If

                        ' Logica para buscar el lote.
                        If FactLin.vProducto.control_lote Then
                            ' Example: 10 units, the first lot holds 6, so a line of 6 is added
                            ' and that lot is excluded; the next lot holds 8, which covers the
                            ' remaining 4, so a line of 4 is added and the loop ends.
                            Dim cantRestante As Decimal = FactLin.cantidad
                            Dim ProdLote As New producto_lote
                            Dim lstIdLoteUSado As New List(Of Integer)
                            Do While cantRestante > 0
                                ' lstIdLoteUSado keeps lots that have already been drained from
                                ' being offered again.
                                ProdLote = ClsProductoLote.ObtenerUltimoLote(FactLin.vProducto, FactLin.Deposito, lstIdLoteUSado, True)

                                ' Each lot gets a full copy of the base line so quantity, lot
                                ' number and expiry can differ; FactLin itself is never added when
                                ' lots are used.
                                Dim facLinAux As factura_linea = FactLin.CloneAll

                                ' A default lot takes the whole remainder, whatever its own
                                ' quantity.
                                If ProdLote.cantidad >= cantRestante OrElse ProdLote.vEsLoteDefecto Then
                                    facLinAux.cantidad = cantRestante
                                Else
                                    facLinAux.cantidad = ProdLote.cantidad
                                    lstIdLoteUSado.Add(ProdLote.id)
                                End If

                                facLinAux.vAdicNroLote = ProdLote.nro_lote
                                facLinAux.vAdicVencimientoLote = ProdLote.vencimiento

                                ObjFactura.lst_FacturaLinea.Add(facLinAux)

                                ' Si está en ultimo lote (Con cantidad 0, que se usa para todos los demas = defecto, salir de buscar lote).
                                If ProdLote.vEsLoteDefecto Then
                                    cantRestante = 0
                                Else
                                    cantRestante -= facLinAux.cantidad
                                End If
                            Loop
                        Else
                            ObjFactura.lst_FacturaLinea.Add(FactLin)
                        End If

                    Else
                        Throw New Exception($"No se encontró el producto: {OItem.productName} - Id Web = {OItem.productId}.")
                    End If

                Next

                ' Shipping becomes one line of quantity 1 at shippingAmount, with the service's
                ' IVA and zero cost; a missing shipping service throws.
                If .shippingAmount <> 0 Then
                    Dim servTemp As servicio =
                        ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.vEsTipo("COSTO DE ENVIO") AndAlso
                                                                 x.vEsTipo("FACTURA") AndAlso
                             x.vAplicableA("CLIENTE"))

                    If servTemp IsNot Nothing Then
                        ' Inside the With { } initializer a leading dot refers to the new line, so
                        ' the order's amount must be read as Ord.shippingAmount.
                        Dim fact_lin As New factura_linea With {.Factura = ObjFactura, .cantidad = 1,
                                .precio = Ord.shippingAmount, .descripcion = servTemp.descripcion,
                                .EstadoFila = "N", .iva = servTemp.iva,
                                .moneda_id = 1, .servicio_id = servTemp.id,
                                .Servicio = servTemp,
                                .costo = 0}


                        ObjFactura.lst_FacturaLinea.Add(fact_lin)
                    Else
                        Throw New Exception($"No se encontró el concepto para : COSTO DE ENVIO.")
                    End If

                End If

                ' Discounts are added after every item and shipping line, in this order;
                ' AplicarPromocion groups the lines already present, so each later discount sees
                ' the ones added before it.
                AplicarPromocion("DESCUENTO", .discountAmount, ObjFactura)
                AplicarPromocion("Delicoins", .delicoinsUsados, ObjFactura)
                AplicarPromocion("Productos Promocionados", .discountProduct, ObjFactura)

                ' An order in state 30 uses the forma_pago whose web id equals paymentMethod; an
                ' order in any other state goes to the current account.
                Dim FormaPago As forma_pago
                If .orderStatus = "30" Then 'Si esta Pagada por la web... 
                    FormaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.vIdWebAdic = .paymentMethod)
                Else
                    FormaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CTA CTE")
                End If


                If FormaPago IsNot Nothing Then

                    ' A single payment covers the full order total.
                    Dim ObjPago As New pago
                    ObjPago.forma_pago_id = FormaPago.id
                    ObjPago.Factura = ObjFactura
                    ObjPago.importe = .orderTotal

                    ObjFactura.lst_Pago.Add(ObjPago)

                    If FormaPago.tipo.ToUpper = "CTA CTE" Then
                        ' Plans with one installment or fewer are sorted by cuota and the first
                        ' one for this method is taken; with plans at cuota 0 and 1, the 0 plan
                        ' wins.
                        Dim cuota As planes_financiacion = ClsEnumerados _
                                                                .Instancia _
                                                                .lst_PlanesFinanciacion _
                                                                .OrderBy(Function(x) x.cuota) _
                                                                .ToList _
                                                                .Find(Function(x) x.cuota <= 1 And x.forma_pago_id = FormaPago.id)

                        If cuota Is Nothing Then 'Si no hay forma de pago Cta Cte. Buscamos la tradicional: forma_pago_id = 0
                            cuota = ClsEnumerados _
                                                .Instancia _
                                                .lst_PlanesFinanciacion _
                                                .OrderBy(Function(x) x.cuota) _
                                                .ToList _
                                                .Find(Function(x) x.cuota <= 1 And x.forma_pago_id = 0)
                        End If

                        If cuota IsNot Nothing Then
                            ' The plan's interest becomes the surcharge and its
                            ' CalcularVencimiento sets the due date; without a plan, the due date
                            ' is the invoice date.
                            ObjPago.recargo = cuota.interes

                            With ObjPago.PagoCtaCte
                                .Pago = ObjPago
                                .cuotas = 1
                                .vencimiento = cuota.CalcularVencimiento(ObjFactura.fecha)
                            End With
                        Else
                            With ObjPago.PagoCtaCte
                                .Pago = ObjPago
                                .cuotas = 1
                                .vencimiento = ObjFactura.fecha
                            End With
                        End If

                    ElseIf FormaPago.tipo.ToUpper = "TARJETA" Then

                        ' Reads the card's first six characters, sourceName and ticketNo from the
                        ' order's key/value payment data; the prefix is converted to Integer when
                        ' passed to the card helpers. A missing key makes .value fail on Nothing,
                        ' and a shorter card number makes Substring throw.
                        Dim CardNum As String = Ord.datosAdicionales.jsonMobbex.data.
                            Find(Function(x) x.key = "cardNumber").value.
                            Substring(0, 6)

                        Dim sourceName As String = Ord.datosAdicionales.jsonMobbex.data.
                             Find(Function(x) x.key = "sourceName").value

                        Dim ticketNo As String = Ord.datosAdicionales.jsonMobbex.data.
                            Find(Function(x) x.key = "ticketNo").value

                        With ObjPago

                            .PagoTarjeta = Nothing
                            With .PagoTarjeta

                                .Pago = ObjPago
                                .fecha = ClsMain.FechaHoy

                                ' getPlanTarjetaCobro calls getTarjetaBanco itself, so the card
                                ' lookup runs twice for the same number here.
                                .Tarjeta_Cobro = getPlanTarjetaCobro(CardNum, sourceName)
                                .tarjeta_cobro_id = .Tarjeta_Cobro.id
                                .Tarjeta_Banco = getTarjetaBanco(CardNum, sourceName)
                                .tarjeta_banco_id = .Tarjeta_Banco.id

                                ' The plan's best promotion fills both promotion fields, and its
                                ' bank, merchant and card percentages and client cap are copied
                                ' onto the payment.
                                .v_Promocion = .Tarjeta_Cobro.v_mejor_promocion
                                .Tarjeta_Promocion = .Tarjeta_Cobro.v_mejor_promocion
                                .tarjeta_promocion_id = .Tarjeta_Promocion.id
                                .porcentaje_banco = .Tarjeta_Promocion.porcentaje_banco
                                .porcentaje_comercio = .Tarjeta_Promocion.porcentaje_comercio
                                .porcentaje_tarjeta = .Tarjeta_Promocion.porcentaje_tarjeta
                                .tope_cliente = .Tarjeta_Promocion.tope_cliente

                                .cuotas = 1
                                ' CInt throws on non-numeric ticket text, which ends the billing
                                ' of this order.
                                .cupon = CInt(ticketNo)
                                .Lote_ = getLote(.Tarjeta_Banco.tarjeta_id)
                                .lote_id = .Lote_.id
                                .lote = .Lote_.nro_lote

                            End With
                        End With


                    End If
                Else
                    Throw New Exception($"No se encontró la forma de pago: {.paymentMethod}.")
                End If

                ' Example: an invoice of 1000.25 against payments of 1000.00 differs by 0.25 and
                ' throws, 1000.15 passes, and payments above the invoice never throw.
                Dim TotOrd As Decimal = Math.Round(ObjFactura.v_TotalFactura, 2, MidpointRounding.AwayFromZero)
                Dim TotPagos As Decimal = Math.Round(ObjFactura.vTotalPagos, 2, MidpointRounding.AwayFromZero)

                If (TotOrd - TotPagos) > 0.2 Then
                    Throw New Exception($"No coinciden los totales. Total Factura: {TotOrd} Total Pagos: {TotPagos} Total Orden {.orderTotal}")
                End If
            Else
                Throw New Exception($"No se encontró el cliente: {.CustomerName} - Id = {.CustomerId}.")

            End If
        End With
        Return ObjFactura
    End Function

    ''' <summary>
    ''' Returns the first collection plan for the card found by getTarjetaBanco; when none exists,
    ''' it inserts and returns a one-installment plan, and when no card is found it returns an
    ''' unsaved empty plan.
    ''' </summary>
    Private Shared Function getPlanTarjetaCobro(codTarjeta As Integer, Optional nombTarjeta As String = "") As tarjeta_cobro

        Dim lTemp As New List(Of tarjeta_cobro)
        Dim tC As New tarjeta_cobro

        Dim tB As tarjeta_banco = getTarjetaBanco(codTarjeta, nombTarjeta)
        If tB IsNot Nothing Then
            lTemp = tarjeta_cobro.FillListByTarjeta(tB.tarjeta_id, ClsVariablesSesion.Instancia.getConn)

            If lTemp IsNot Nothing AndAlso lTemp.Any Then
                Return lTemp.First
            Else
                ' The default plan is valid from Date.MinValue to Date.MaxValue and is inserted in
                ' the session transaction, so it is undone if that transaction rolls back.
                With tC
                    .plan = "1 CUOTA"
                    .desde = Date.MinValue
                    .hasta = Date.MaxValue
                    .pago_dias = 0
                    .tipo = "FECHA CIERRE"

                    .cuota = 1
                    .dia_cierre = 30
                    .dia_cobro = 14

                    .activo = True
                    .tarjeta_id = tB.tarjeta_id
                    .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End With
            End If

        End If

        Return tC
    End Function

    ''' <summary>
    ''' Returns the first bank card with this code, or creates one with bank "OTRO", inserts it in
    ''' the session transaction and returns it.
    ''' </summary>
    Private Shared Function getTarjetaBanco(codTarjeta As Integer, Optional nombTarjeta As String = "") As tarjeta_banco
        Dim tB As New tarjeta_banco
        Dim lTemp As List(Of tarjeta_banco) = tarjeta_banco.FillListByCodigo(codTarjeta, ClsVariablesSesion.Instancia.getConn)

        If lTemp IsNot Nothing AndAlso lTemp.Any Then
            Return lTemp.First
        Else
            With tB
                ' Example: "Tarjeta de Débito" uppercases to text containing "DÉBITO", so the
                ' debit "OTRO" card is chosen; a name without either spelling gets the credit one.
                .Banco = ClsEnumerados.Instancia.lst_Banco.Find(Function(x) x.nombre = "OTRO")
                .banco_id = .Banco.id
                ' Obtener si la tarjeta es debito o credito por el nombre..
                .Tarjeta = ClsEnumerados.Instancia.lst_tarjeta.Find(Function(x) x.nombre = "OTRO" AndAlso
                                                                        If(nombTarjeta.ToUpper.Contains("DÉBITO") OrElse nombTarjeta.ToUpper.Contains("DEBITO"),
                                                                           x.tipo = "DEBITO",
                                                                           x.tipo = "CREDITO"))
                .tarjeta_id = .Tarjeta.id
                .codigo = codTarjeta
                ' The uppercased source name is stored with the new card.
                .vLimiteUsoTotalAdic = nombTarjeta.ToUpper
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End With
        End If

        Return tB
    End Function

    ''' <summary>
    ''' Returns a batch for the first active terminal that accepts this card, opening and inserting
    ''' a new one for the current day when the filter finds none.
    ''' </summary>
    Private Shared Function getLote(tarjetaId As Integer) As lote
        Dim lote_ As New lote
        ' The terminal is the first non-deleted one whose card-commerce links include tarjetaId.
        Dim posnetTarjeta As posnet = ClsEnumerados.Instancia.lst_PosnetEmpresa.Find(Function(x)
                                                                                         If Not x.baja Then
                                                                                             Return x.lst_TarjetaComercioPosnet.Exists(
                                                                                             Function(y)
                                                                                                 Return y.Tarjeta_comercio.tarjeta_id = tarjetaId
                                                                                             End Function)
                                                                                         End If
                                                                                         Return False
                                                                                     End Function)
        ' Searches that terminal's batches at the session's current date and time.
        Dim ultimoLote As List(Of lote) = lote.FillListByFilter(ClsVariablesSesion.Instancia.getConn, posnetTarjeta.id, ClsVariablesSesion.Instancia.FechaHora, ClsVariablesSesion.Instancia.FechaHora, 0, 0, "T", 0, False)

        If ultimoLote IsNot Nothing AndAlso ultimoLote.Any Then
            Return ultimoLote.First
        Else
            With lote_
                ' Day and month are left-padded to two digits and joined with the year, so day 5
                ' of month 3 gives "0503" followed by the four-digit year.
                .nro_lote = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.FechaHora.Day, 2, "0", True) &
                                FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.FechaHora.Month, 2, "0", True) &
                                ClsVariablesSesion.Instancia.FechaHora.Year
                .fecha_apertura = ClsVariablesSesion.Instancia.FechaHora
                ' The new batch closes at the end of the same day and belongs to the session user.
                .fecha_cierre = modFunciones.FuncUtiles.FechaHoraHastaFin(ClsVariablesSesion.Instancia.FechaHora)
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .posnet_id = posnetTarjeta.id
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End With
        End If
        Return lote_
    End Function

    ''' <summary>
    ''' Adds one discount line for a non-zero amount, using the first promotion line of the
    ''' marketing entry named NombrePromo; a zero amount adds nothing, and a missing entry or
    ''' promotion throws.
    ''' </summary>
    Private Shared Sub AplicarPromocion(NombrePromo As String, ImportePromo As Decimal, FacturaDestino As factura)
        If ImportePromo <> 0 Then

            ' Names match after trimming and uppercasing, so " descuento" finds "DESCUENTO".
            Dim mk As marketing = ClsEnumerados.Instancia.lst_marketing.Find(Function(x) x.descripcion.Trim.ToUpper = NombrePromo.Trim.ToUpper)
            If mk IsNot Nothing Then
                Dim listCupon As List(Of promocion_linea) = promocion_linea.getLstPromocionLineaMarketing(ClsVariablesSesion.Instancia.getConn, "FACTURA CLIENTE", 1, mk.id)
                If listCupon.Any Then
                    Dim Cupon As promocion_linea = listCupon.First
                    Dim LineaPromo As New factura_linea
                    With LineaPromo
                        .Factura = FacturaDestino
                        .cantidad = 1
                        .bonificacion = ImportePromo

                        ' Para usar el IVA que tenga el producto
                        Dim listIva =
                                FacturaDestino.lst_FacturaLinea.
                                GroupBy(Function(x) New With {Key x.iva, Key x.vTipoIvaAdic},
                                        Function(clave, lineas) New With {clave.iva, clave.vTipoIvaAdic,
                                                                          .montoIva = lineas.Sum(Function(x) x.v_montoIvaPeso - x.v_iva_bonificacion),
                                                                          .montoBruto = lineas.Sum(Function(x) x.v_Subtotal)}).
                                Select(Function(q) New With {q.iva, q.montoIva, q.montoBruto, q.vTipoIvaAdic}).
                                Where(Function(h) h.montoBruto > 0).
                                OrderByDescending(Function(m) m.montoBruto).
                                Select(Function(g) New With {g.iva, g.montoIva, g.montoBruto, g.vTipoIvaAdic}).ToList

                        ' listIva groups the existing lines by rate and IVA type, sums net IVA and
                        ' subtotal, keeps groups with a positive subtotal and puts the largest
                        ' subtotal first; the discount takes that group's rate and type.
                        If listIva IsNot Nothing AndAlso listIva.Any Then
                            .iva = listIva.First.iva
                            .vTipoIvaAdic = listIva.First.vTipoIvaAdic
                        End If
                        .descripcion = Cupon.descripcion
                        .EstadoFila = "N"
                        .moneda_id = 1
                        .promocion_linea_id = Cupon.id
                        .Promocion_linea = Cupon
                        ' When the discount's IVA exceeds the largest group's IVA and there is
                        ' another group, it is split. Example: a discount of 1000 with a top group
                        ' of 700 gives one line of 699.9 at the first rate and one of 300.1 at the
                        ' second group's rate.
                        If .v_iva_bonificacion > listIva.First.montoIva AndAlso listIva.Count > 1 Then
                            Dim montoBrutoIvaAux As Double = CDbl(listIva.First.montoBruto) - 0.1
                            .bonificacion = montoBrutoIvaAux
                            FacturaDestino.lst_FacturaLinea.Add(.Clone)
                            .bonificacion = CDbl(ImportePromo) - montoBrutoIvaAux
                            .iva = listIva(1).iva
                        End If
                        .costo = 0
                        FacturaDestino.lst_FacturaLinea.Add(LineaPromo)
                    End With
                Else
                    Throw New Exception($"No se encontró la promocion para el cupon: {NombrePromo}.")
                End If
            Else
                Throw New Exception($"No se encontró la promocion para el cupon: {NombrePromo}.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the invoice in a ClsFacturaVta and runs its two interest routines on each line in
    ''' turn; FacturarCarrito calls it before persisting.
    ''' </summary>
    Private Shared Sub AgregarInfoLineas(f As factura)
        Dim ObjFactura As New ClsFacturaVta
        ObjFactura.Factura = f

        For Each FacLin As factura_linea In f.lst_FacturaLinea
            ObjFactura.FacturaLinea = FacLin
            ObjFactura.AplicarInteresesCtaCte()
            ObjFactura.AplicarInteresesTarjeta()
        Next

    End Sub

    ''' <summary>
    ''' Gathers the orders in state 20 and in state 30 into Cls.lstOrder; the state-20 results are
    ''' copied into OrdenesRecibidas before the second search and appended after it.
    ''' </summary>
    Private Shared Sub BuscarOrdenesAFacturar(ByRef Cls As ClsZalritix)
        Dim Estado = "20"
        Dim OrdenesRecibidas As New List(Of ent_zalritix.order)
        EscribirLinea(vbCrLf)
        EscribirLinea("Buscando ordenes en estado PAGO PENDIENTE (20)..." & vbCrLf)
        Cls.BuscarOrders(Estado, Date.MinValue, Date.Parse("2100-12-31"))
        OrdenesRecibidas.AddRange(Cls.lstOrder)

        EscribirLinea("Se encontraron " & Cls.lstOrder.Count & " ordenes de PAGO PENDIENTE para facturar." & vbCrLf)

        Estado = "30"
        EscribirLinea("Buscando ordenes en estado PAGO RECIBIDO (30)..." & vbCrLf)
        Cls.BuscarOrders(Estado, Date.MinValue, Date.Parse("2100-12-31"))
        EscribirLinea("Se encontraron " & Cls.lstOrder.Count & " ordenes de PAGO RECIBIDO para facturar." & vbCrLf)
        Cls.lstOrder.AddRange(OrdenesRecibidas)

        EscribirLinea(vbCrLf)
        EscribirLinea("En total hay " & Cls.lstOrder.Count & " ordenes para facturar." & vbCrLf)
        EscribirLinea(vbCrLf)

    End Sub

    ''' <summary>
    ''' Runs the batch: it clears the message buffer, collects the orders, bills them grouped by
    ''' shipping district, logs the duration and saves the log file.
    ''' </summary>
    Public Shared Sub FacturarCarritosPendientes(ByRef strErrores As String)

        strMensajes = "" 'Limpio la variable

        Dim FechaHoraInicio As Date = ClsVariablesSesion.Instancia.FechaHora

        EscribirLinea($"Inicio: {FechaHoraInicio}")
        EscribirLinea("")

        Dim oZalritix As New ClsZalritix

        BuscarOrdenesAFacturar(oZalritix)

        ' Orders without a shipping address are skipped; the rest are grouped by district id.
        For Each gOrdersPorLocalidad In oZalritix.lstOrder.Where(Function(o) o.shippingAddress IsNot Nothing).
                                                            GroupBy(Function(o) o.shippingAddress.districtId, Function(a) a).ToList()

            EscribirLinea($"******** Facturando {gOrdersPorLocalidad.Count} ordenes de la localidad {gOrdersPorLocalidad.First.shippingAddress.districtName.ToUpper} ********" & vbCrLf)

            ' Destruir variable de sesion
            ClsVariablesSesion.Instancia = Nothing

            For Each Ord As ent_zalritix.order In gOrdersPorLocalidad.ToList
                ' A failed run with verificarConciliacionFactura True, which may have tried
                ' official billing, is retried once with conciliation checks off, so the retry
                ' stays in test mode; this happens only when the parameter is "1".
                If Not FacturarCarrito(Ord, False, strErrores, False, True) AndAlso parametro.GetValor("FACTURACION MASIVA PRUEBA ANTE FALLOS", "0",
                    "Para la facturación masiva de venta web. 1=Si falla la facturación oficial, se intenta facturar en Prueba. 0=Sólo se factura en oficial.",
                    ClsEnumerados.Acceso.Usuario, "WEB") = "1" Then
                    FacturarCarrito(Ord, False, strErrores, False, False)
                End If
            Next
        Next

        ' The end time is read from the session left by the last order.
        Dim FechaHoraFin As Date = ClsVariablesSesion.Instancia.FechaHora

        Dim Duracion As TimeSpan = CalcularDuracion(FechaHoraInicio, FechaHoraFin)

        EscribirLinea($"********************* PROCESO TERMINADO {FechaHoraFin} - Duración: {Duracion.ToString()} *********************")
        EscribirLinea("")


        ' Guardamos el archivo con el log de la facturacion
        GuardarLogFacturacion()

    End Sub

    ''' <summary>
    ''' Writes strMensajes to a text file under a base folder taken from a parameter.
    ''' </summary>
    Private Shared Sub GuardarLogFacturacion()
        Dim FechaHoy As Date = ClsMain.FechaHora
        Dim Separador As String = Path.DirectorySeparatorChar

        ' Ruta is "\YYYYMM" and subRuta "\YYYYMMDD", giving the folder base\LOG Facturas
        ' Zalritix\YYYYMM\YYYYMMDD. The file name starts with the day and hour, so there is one log
        ' file per hour.
        Dim Ruta = $"{Separador}{FechaHoy.Year}{FuncUtiles.CerosAIzq(FechaHoy.Month, 2, "0", True)}"
        Dim subRuta As String = $"{Ruta}{FuncUtiles.CerosAIzq(FechaHoy.Day, 2, "0", True)}"

        Dim NombreArchivo As String = subRuta & " " & FuncUtiles.CerosAIzq(FechaHoy.Hour, 2, "0", True)
        NombreArchivo = $"{NombreArchivo} logFacturaZalritix.txt"

        Dim RutaBase As String = $"ESCRITORIO"
        ' Puede definirse con un parámetro general las carpetas donde se guarda el LOG de Facturacion de Zalritix.
        '   * Si el valor es ESCRITORIO -> Se guarda el los Archivos de Usuario de VentasV5 en el Escritorio.
        '   * Si se define la ruta. (Un alternativa es utilizar la ruta de impresión de reportes. ImpresionFilePath)
        RutaBase = parametro.GetValor("RUTA LOG FACTURAS ZALRITIX", RutaBase,
                       "Ruta para almacenar los archivos con el log de errores del proceso de Facturación Masiva para ZALRITIX. Colocando 'ESCRITORIO' se utiliza el Escritorio local.",
                       ClsEnumerados.Acceso.Usuario, "IMPORTACION")

        ' The "ESCRITORIO" value is replaced by the current user's desktop path.
        If RutaBase = "ESCRITORIO" Then
            RutaBase = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If

        RutaBase = $"{RutaBase}\LOG Facturas Zalritix"
        RutaBase = $"{RutaBase}{Ruta}{subRuta}"

        Dim CrearCarpetaSubNivelOProyecto, sinCorchetes As String

        CrearCarpetaSubNivelOProyecto = False
        sinCorchetes = ""

        ' A non-empty result from CrearArchivoTxt is echoed through EscribirLinea.
        Dim Rta As String = FuncUtiles.CrearArchivoTxt(CrearCarpetaSubNivelOProyecto, sinCorchetes, RutaBase,
                                                       strMensajes, NombreArchivo, ".txt", Nothing, False, True, "")

        If Not String.IsNullOrWhiteSpace(Rta) Then
            EscribirLinea(Rta)
        End If

    End Sub

End Class
