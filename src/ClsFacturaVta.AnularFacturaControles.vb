' Voids sales invoices in two ways: it creates invoices for a range of numbers and voids each one
' straight away, or it voids one existing invoice after checking permission and the cash register.
' Batch creation runs in one transaction. For each number, crearFacturaAAnular builds the invoice
' in the shared Factura field, persistirFacturaAAnular inserts it, and the AnularFactura overload
' that takes a transaction voids it. AnularFacturaControles sets Factura first, because every
' AnularFactura overload reads that field. Option Compare Text makes string "=" comparisons in
' this file case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modPermisos
Imports modTesoreria

Partial Public Class ClsFacturaVta : Inherits ClsMain

#Region "METODOS PUBLICOS"

    ''' <summary>
    ''' Creates and voids one invoice for each number from nroDesde to nroHasta inclusive, all
    ''' inside the single transaction opened by IniciarTrn. Any exception rolls back the whole
    ''' range, so the batch is either committed as a whole or not at all. Numbers that already exist
    ''' are skipped and reported. If nroDesde is greater than nroHasta, the loop never runs and the
    ''' success message still appears. Example: 100 to 104 with 102 already present gives 4 invoices
    ''' and reports 102.
    ''' </summary>
    Public Sub GenerarYAnularFacturas(tipo As String, ptoVta As pto_vta, nroDesde As Integer, nroHasta As Integer, fechaAnulacion As Date, motivoAnulacion As String)
        ' The list is reset on every call, so the count in the success message only covers this
        ' run.
        lstFactura = New List(Of factura)
        Dim lstNroRepetidos As New List(Of Integer)
        Dim result As Boolean = False
        IniciarTrn()
        Try
            For nro As Integer = nroDesde To nroHasta
                'CREAR LA FACTURA
                If crearFacturaAAnular(tipo, ptoVta, nro, fechaAnulacion) = False Then
                    ' crearFacturaAAnular returns False only for a number that already exists.
                    ' Configuration problems throw instead and abort the whole batch.
                    lstNroRepetidos.Add(nro)
                    Continue For
                End If

                'INSERT EN BASE DE DATOS
                persistirFacturaAAnular(fechaAnulacion)

                'ANULAR FACTURA
                AnularFactura(0, motivoAnulacion, gettrn)
                ' AnularFactura above received gettrn, so it neither commits nor rolls back, and
                ' it rethrows errors into this Catch. A non-empty motivoAnulacion skips its reason
                ' prompt. The void process is then re-dated to fechaAnulacion and saved in the
                ' same transaction.
                Factura.ProcesoAnulacion.fechahora = fechaAnulacion
                Factura.ProcesoAnulacion.UpdateConFecha(getConn, gettrn)

                ' Only invoices that went through creation, insertion and voiding are counted.
                lstFactura.Add(Factura)
            Next
            gettrn.Commit()
            result = True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' result becomes True only after the commit, so the success message never follows a
        ' rollback.
        If result Then
            Dim msgRepetidos As String = ""
            If lstFactura.Count > 0 Then msgRepetidos = "Se generaron y anularon " & lstFactura.Count & " facturas. "
            If lstNroRepetidos.Count > 0 Then msgRepetidos &= vbNewLine & "No se generaron los siguientes números porque ya existían las facturas: " & String.Join(", ", lstNroRepetidos)
            MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR & vbNewLine & msgRepetidos, "Atención", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new VENTA invoice in the shared Factura field. Its number is ptoVta.vNro, a dash
    ''' and nro passed through CerosAIzq with width 8. It returns False only when get_nroRepetido
    ''' finds the number, before any line or payment is added. Otherwise it adds one adjustment line
    ''' and one current-account payment. It throws when the parameter is missing or non-numeric,
    ''' when no service matches, or when no payment method matches.
    ''' </summary>
    Private Function crearFacturaAAnular(tipo As String, ptoVta As pto_vta, nro As Integer, fechaAnulacion As Date) As Boolean
        Factura = New factura
        With Factura
            .entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
            .fecha = fechaAnulacion
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .nro_factura = ptoVta.vNro & "-" & CerosAIzq(nro, 8)
            .observacion = "Factura Anulada por Vencimiento"
            .tipo = tipo
            .tipo_factura = "VENTA"
            .pto_vta_id = ptoVta.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
            'Verificar si la factura a generar ya existe o no 
            If .get_nroRepetido Then
                Return False
            End If

            Dim op_aj As New factura_linea
            ' The parameter must be non-blank and numeric. Any other value reaches the exception
            ' at the end of this If.
            Dim cuenta_aj_fact_cero As String = modEntities.parametro.GetValor("CUENTA AJUSTE FACTURA CERO", "", "Cuenta que permite identificar el concepto para ajuste de facturas de importe cero.")
            If Not String.IsNullOrWhiteSpace(cuenta_aj_fact_cero) AndAlso IsNumeric(cuenta_aj_fact_cero) Then
                ' The service is chosen by matching its accounting account id against the
                ' parameter value.
                op_aj.Servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.CuentaContable.id = cuenta_aj_fact_cero)
                If op_aj.Servicio.id = 0 Then
                    Throw New Exception("No se encontró el servicio para la cuenta " & cuenta_aj_fact_cero)
                End If
                op_aj.servicio_id = op_aj.Servicio.id
                op_aj.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                ' One unit at 0.01 in pesos with VAT 21 gives the otherwise zero-amount invoice a
                ' total for the payment to carry.
                op_aj.precio = 0.01
                op_aj.iva = 21
                op_aj.descripcion = .observacion
                op_aj.cantidad = 1
                .lst_FacturaLinea.Add(op_aj)
                ' The tipo test is case-insensitive under Option Compare Text. The aplicable test
                ' uppercases first and then looks for "CLIENTE" anywhere in the text.
                Dim frpg As forma_pago = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "CTA CTE" And x.aplicable.ToUpper.Contains("CLIENTE"))
                If frpg Is Nothing Then
                    Throw New Exception("No se encontró la forma de pago para Cuenta Corriente de Cliente.")
                Else
                    Dim pagoNuevo As New pago
                    pagoNuevo.forma_pago_id = frpg.id
                    ' The importe is read after the line was added, so this single payment covers
                    ' the whole total in one instalment due on fechaAnulacion.
                    pagoNuevo.importe = .v_TotalFactura
                    Dim pagoCta As New pago_ctacte
                    pagoCta.cuotas = 1
                    pagoCta.comprobante = .nro_factura
                    pagoCta.vencimiento = fechaAnulacion
                    ' The payment and its current-account detail reference each other, so
                    ' persistence can later copy the payment id into the detail.
                    pagoNuevo.PagoCtaCte = pagoCta
                    pagoCta.Pago = pagoNuevo
                    .lst_Pago.Add(pagoNuevo)
                End If
            Else
                Throw New Exception("No está configurado el parámetro 'CUENTA AJUSTE FACTURA CERO'")
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Writes the invoice built by crearFacturaAAnular inside the current transaction. Order
    ''' matters because each insert produces ids that later rows need. The process comes first
    ''' (invoice and payments take proceso_id), then the invoice (lines and payments take its id),
    ''' then lines, payments and current-account details, and finally one accounting entry per
    ''' distinct currency. It always returns True; failures surface as exceptions.
    ''' </summary>
    Private Function persistirFacturaAAnular(fechaAnulacion As Date) As Boolean
        Dim lstMonedaDif As New List(Of moneda)
        With Factura
            .Proceso = New proceso("FACTURA VENTA", .nro_factura, fechaAnulacion)
            ' The process is explicitly dated fechaAnulacion and saved with InsertConFecha, so it
            ' carries the void date.
            .Proceso.fechahora = fechaAnulacion
            .proceso_id = .Proceso.InsertConFecha(getConn, gettrn)
            .Insert(getConn, gettrn)
            For Each lin As factura_linea In .lst_FacturaLinea
                lin.factura_id = .id
                lin.Insert(getConn, gettrn)
                ' Collects each line currency once, keyed by id.
                If Not lstMonedaDif.Exists(Function(mo) mo.id = lin.Moneda.id) Then lstMonedaDif.Add(lin.Moneda)
            Next
            For Each pg As pago In .lst_Pago
                pg.factura_id = .id
                pg.proceso_id = .proceso_id
                pg.Insert(getConn, gettrn)
                ' Only CTA CTE payments get a pago_ctacte row. It is linked through pg.id, which
                ' the preceding Insert made available.
                If pg.Forma_pago.tipo = "CTA CTE" Then
                    pg.PagoCtaCte.pago_id = pg.id
                    pg.PagoCtaCte.Insert(getConn, gettrn)
                End If
            Next
        End With
        'Insertaríamos Asiento Contable
        For Each mon As moneda In (From mo In lstMonedaDif Group By mo.id Into Group Select Group.First).ToList
            ' The grouping keeps one entry per currency id, so VentaContable runs once for each
            ' distinct currency in the invoice lines.
            ClsVentaContable.VentaContable(Factura, mon, ClsVariablesSesion.Instancia, Nothing)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Esta funcion agrega controles de los siguientes tipos para cada tipo de factura de:
    '''       Venta:
    '''           Si es de venta realiza movimiento / actualización de stock -> anular
    '''           Si es de venta y fue generada por entrega de productos, genera la nota de credito correspondiente, poniendo en estado supervisión la orden de trabajo -> ver el modelo documental donde estaban las TRJ de requerimientos
    '''       Nota de Credito y Nota de Credito Interna de Ajustes   
    '''           Verifica que no tenga una factura asociada (utiliza NC para anular factura)
    ''' </summary>
    Public Function AnularFacturaControles(factura As factura) As Boolean
        ' Without the ANULAR_FACTURA_VENTA permission it returns False without showing any
        ' message.
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR_FACTURA_VENTA") Then
            Me.Factura = factura

            ' When cash control is on, the void needs the cash operation for the session branch. A
            ' missing operation, or one with id 0, returns False and voids nothing. Without cash
            ' control, operation 0 is passed.
            If caja.UsaControlDeCaja Then
                Dim cjopFactVta As caja_operacion = ClsCaja.OperacionQueAfectaACaja(ClsVariablesSesion.Instancia.Sucursal)
                If cjopFactVta IsNot Nothing AndAlso cjopFactVta.id <> 0 Then
                    Return AnularFactura(cjopFactVta.id)
                Else
                    Return False
                End If
            Else
                Return AnularFactura()
            End If
        End If
        Return False
    End Function

    Private Function AnularFactura() As Boolean
        ' Passes cash operation 0.
        Return AnularFactura(0)
    End Function

    Private Function AnularFactura(cajaOpId As Integer) As Boolean
        ' An empty reason forces the prompt. With no transaction passed, the main overload opens
        ' and commits its own session transaction.
        Return AnularFactura(cajaOpId, "")
    End Function

    ''' <summary>
    ''' Main void routine. It refuses invoices tied to credit notes and obtains a reason. Then,
    ''' inside either a session transaction or the caller's _tran, it chooses the return deposits,
    ''' calls the detailed AnularFactura and reverts work-order states. With its own transaction, an
    ''' error is rolled back, shown to the user, and the routine returns False. With a caller's
    ''' transaction, the error is rethrown so the caller handles the rollback.
    ''' </summary>
    Private Function AnularFactura(cajaOpId As Integer, ByRef motivoAnulacion As String, Optional ByRef _tran As MySqlTransaction = Nothing) As Boolean
        ' Both the flag and a non-empty credit note list are required before the void is blocked.
        If Factura.v_isHaveNotaCredito AndAlso Factura.vLstNotaCredito.Any Then
            Dim nc As String = Factura.vNroNotaCredito
            Dim msg As String = String.Format("La Factura está asociada a la Nota de Crédito Nro: {0}. Primero debe eliminar/anular la NC para poder continuar.", nc)
            MessageBox.Show(msg)
            Return False
        End If

        Dim motivo As String = motivoAnulacion
        ' An empty or Nothing reason opens the prompt. Cancelling returns False before any
        ' transaction is started.
        If motivo = "" Then
            Dim ing As New FrmIngresar("Indique el motivo de la anulación.", "Motivo", "", "V")
            modEstilos.ClsEstilo.AplicarEstilo(ing, ClsVariablesSesion.Instancia)
            If ing.ShowDialog = Windows.Forms.DialogResult.OK Then
                motivo = CStr(ing.Tag)
            Else
                Return False
            End If
        End If
        Dim fueAnuladaOk As Boolean = False
        Using cmd As New MySqlCommand

            ' A session transaction is opened only when the caller supplied none.
            If _tran Is Nothing Then ClsVariablesSesion.Instancia.IniciarTrn()
            Dim infoTordatiasAAnular = "" 'Info para notificar del descuento por tordatia.
            Try
                Dim depTarget As New modEntities.deposito
                Dim depReservado As New modEntities.deposito
                ' Only the branch deposits whose sector tipo is VENTA are offered in every deposit
                ' prompt below.
                Dim lstDepVta As List(Of deposito) = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA").Select(Function(d) d).ToList
                Dim depOrden As New deposito

                Dim estadoOrdenTrabajo As String = ""
                Dim tieneOTAsociada As Boolean = Factura.v_TieneOrdenDeEntrega

                ' A line counts as having a product if it has a stock product id, or both a
                ' product id and a deposit id.
                Dim tieneAlgunProductoAsignado As Boolean = Factura.lst_FacturaLinea.Exists(Function(x) x.producto_stk_id > 0 OrElse (x.producto_id > 0 AndAlso x.deposito_id > 0))
                'Ver si genera movimiento de stock--------------------------------------------------------
                If Factura.vRealAdic Then
                    ' Stock handling only runs when vRealAdic is set and some line has a product.
                    ' Otherwise the three deposit objects stay as newly created, and their ids go
                    ' to the detailed call unchanged.
                    If tieneAlgunProductoAsignado Then
                        If Factura.lst_FacturaLinea.Exists(Function(x) x.vProductoTieneOrdenAsociada) Then
                            ' Without a prefactura there are two cases. When some product lines
                            ' lack an order, their return deposit goes into depOrden and the order
                            ' handling is asked separately. A pure VENTA invoice only asks the
                            ' order handling. A NOTA DE CREDITO whose first line with an order is
                            ' SUPERVISADA uses DepositoOrden and returns the order to ENTREGADA.
                            If Factura.vUltimaPrefactura Is Nothing OrElse Factura.vUltimaPrefactura.id = 0 Then
                                If Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_stk_id > 0 Or l.producto_id > 0).Exists(Function(x) Not x.vProductoTieneOrdenAsociada) Then
                                    Dim frmIng As New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin orden trabajo asociada.", "Depósito", lstDepVta, "id", "v_NombreDesc")
                                    If frmIng.ShowDialog = DialogResult.OK Then
                                        depOrden = frmIng.Tag
                                    Else
                                        ' Every early Return False inside the Try relies on the
                                        ' Finally block to roll back a session transaction opened
                                        ' here.
                                        Return False
                                    End If
                                    If anularFacOTAsociada(depTarget, estadoOrdenTrabajo, tieneOTAsociada, lstDepVta) = False Then Return False
                                ElseIf Factura.tipo_factura = "VENTA" Then
                                    If anularFacOTAsociada(depTarget, estadoOrdenTrabajo, tieneOTAsociada, lstDepVta) = False Then Return False
                                ElseIf Factura.tipo_factura = "NOTA DE CREDITO" Then
                                    If Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0).Orden.v_Estado = "SUPERVISADA" Then
                                        depTarget = DepositoOrden
                                        estadoOrdenTrabajo = "ENTREGADA"
                                    End If
                                End If
                            Else
                                'Prefactura asociada a la factura a anular
                                Dim msgcomp As String = ""
                                If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then msgcomp = "La OT asociada se colocará en estado Supervisada."
                                ' Informs the user that the prefactura becomes pending to invoice,
                                ' and that any work order goes to SUPERVISADA.
                                If MessageBox.Show(String.Format("La Factura tiene asociada la Prefactura Nro {0}, la misma quedará pendiente a facturar. ", Factura.vUltimaPrefactura.v_PrefijoNro) & msgcomp, "Atención", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) <> DialogResult.OK Then Return False
                                estadoOrdenTrabajo = "SUPERVISADA"

                                Dim lstFl As List(Of factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id > 0 Or l.producto_stk_id > 0)
                                ' Product lines without a prefactura need a return deposit chosen
                                ' by the user. Cancelling aborts.
                                If lstFl.Exists(Function(x) Not x.vProductoTienePrefacturaAsociada) Then
                                    Dim fi As New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin prefactura asociada.", "Depósito", lstDepVta, "id", "v_NombreDesc")
                                    If fi.ShowDialog = DialogResult.OK Then
                                        depOrden = fi.Tag
                                    Else
                                        Return False
                                    End If
                                End If
                                If Factura.vUltimaPrefactura.tipo_factura = "VENTA" Then
                                    ' The reserved deposit comes from the branch parameter
                                    ' DEPOSITO RESERVADOS. It must be one of the branch deposits,
                                    ' or the exception aborts the void.
                                    Dim dep_reservado As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                                    If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = dep_reservado) Then
                                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine &
                                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                                    Else
                                        depReservado = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.id = dep_reservado)
                                    End If
                                End If
                            End If
                        Else
                            ' This is the same prefactura handling as above, used when no product
                            ' line has an order. It applies only when a prefactura exists.
                            If Factura.vUltimaPrefactura IsNot Nothing AndAlso Factura.vUltimaPrefactura.id > 0 Then
                                Dim msgcomp As String = ""
                                If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then msgcomp = "La OT asociada se colocará en estado Supervisada."
                                If MessageBox.Show(String.Format("La Factura tiene asociada la Prefactura Nro {0}, la misma quedará pendiente a facturar. ", Factura.vUltimaPrefactura.v_PrefijoNro) & msgcomp, "Atención", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) <> DialogResult.OK Then Return False
                                estadoOrdenTrabajo = "SUPERVISADA"

                                Dim lstFl As List(Of factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id > 0 Or l.producto_stk_id > 0)
                                If lstFl.Exists(Function(x) Not x.vProductoTienePrefacturaAsociada) Then
                                    Dim fi As New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin prefactura asociada.", "Depósito", lstDepVta, "id", "v_NombreDesc")
                                    If fi.ShowDialog = DialogResult.OK Then
                                        depOrden = fi.Tag
                                    Else
                                        Return False
                                    End If
                                End If

                                If Factura.vUltimaPrefactura.tipo_factura = "VENTA" Then
                                    Dim dep_reservado As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                                    If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = dep_reservado) Then
                                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine &
                                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                                    Else
                                        depReservado = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.id = dep_reservado)
                                    End If
                                End If

                            Else
                                ' Without a prefactura, anularFacSinOTAsociada sets depOrden and
                                ' the order state. A False result aborts the void.
                                If anularFacSinOTAsociada(depOrden, estadoOrdenTrabajo, tieneOTAsociada, lstDepVta) = False Then Return False
                            End If
                        End If
                    End If
                End If

                '--------------------------------------
                AnularFactura(depTarget.id, depOrden.id, tieneOTAsociada, cajaOpId, motivo, depReservado.id, infoTordatiasAAnular)
                '-----------------------------------------------------------------------------
                If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                    ' After the detailed AnularFactura call, each distinct order on product lines
                    ' (orden_id > 0, servicio_id 0) is handled once through Group By. Each is
                    ' reverted with VolverEstadoAnterior using the state chosen above. When no
                    ' state was chosen, the orders are left untouched.
                    Dim clsOrden As New modServicios.ClsServicios
                    For Each orden In (From fl As factura_linea In Factura.lst_FacturaLinea Where fl.orden_id > 0 And fl.servicio_id = 0
                                       Group By fl.orden_id Into Group
                                       Select ordSel = Group.First.Orden).ToList
                        'Cambio Estado de Orden Anterior
                        If estadoOrdenTrabajo <> "" Then
                            clsOrden.Orden = orden
                            clsOrden.VolverEstadoAnterior(estadoOrdenTrabajo)
                        End If
                    Next
                End If

                ' A caller's transaction is left for the caller to commit.
                If _tran Is Nothing Then ClsVariablesSesion.Instancia.getTrn.Commit()
                fueAnuladaOk = True
            Catch ex As Exception
                If _tran Is Nothing Then
                    ClsVariablesSesion.Instancia.getTrn.Rollback()
                    MessageBox.Show(ex.Message)
                Else
                    ' Only the message is carried over into a new Exception, so the caller's Catch
                    ' can roll back its own transaction.
                    Throw New Exception(ex.Message)
                End If
            Finally
                ' Covers early returns. If this call opened the session transaction and
                ' getTrnActiva still reports one, it is rolled back.
                If _tran Is Nothing AndAlso ClsVariablesSesion.Instancia.getTrnActiva() IsNot Nothing Then ClsVariablesSesion.Instancia.getTrn.Rollback()
            End Try
            ' The tordatia notice is shown after the Try, whether the void succeeded or failed.
            If String.IsNullOrWhiteSpace(infoTordatiasAAnular) = False Then
                MessageBox.Show("No se pudo actualizar los tordatias al sistema de Venta Web." & vbNewLine & infoTordatiasAAnular)
            End If
        End Using

        Return fueAnuladaOk
    End Function

    ''' <summary>
    ''' Asks whether to put the work order in SUPERVISADA. Yes sets dep to DepositoOrden with that
    ''' state. No lets the user pick a return deposit from lstDeposito and sets ENTREGADA.
    ''' Cancelling that pick returns False and leaves dep and the state unchanged.
    ''' </summary>
    Private Function anularFacOTAsociada(ByRef dep As deposito, ByRef estadoOrdenTrabajo As String, ordenEntregaAsociada As Boolean, lstDeposito As List(Of deposito)) As Boolean
        If MessageBox.Show(String.Format("¿Colocar orden de trabajo en estado Supervisada?"), "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            dep = DepositoOrden
            estadoOrdenTrabajo = "SUPERVISADA"
        Else
            Dim frmIng As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc")
            If frmIng.ShowDialog = DialogResult.OK Then
                dep = frmIng.Tag
            Else
                Return False
            End If
            estadoOrdenTrabajo = "ENTREGADA"
        End If
        Return True
    End Function

#End Region

End Class
