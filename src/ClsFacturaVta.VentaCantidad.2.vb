' Persists a sales invoice for quantities together with everything it triggers: an optional new
' client, credit notes for advances, the process record, the final invoice number, lines, stock
' movements and reservations, payments, a fiscal batch line, accounting per currency, a delivery
' order and finally the fiscal or electronic submission. PersistirFacturaVentaCantidad drives that
' sequence over the shared Factura property. It hands each advance credit note to
' PersistirNotaCreditoCantidad on a separate ClsFacturaVta, and it builds the delivery order
' through GenerarOrdenEntrega. Writes pass getConn and getTrn. Option Compare Text makes the =
' comparisons on strings below case-insensitive.
Option Compare Text

Imports System.Linq
Imports System.Runtime.Remoting.Messaging
Imports MySql.Data.MySqlClient
Imports modEntidad.ClsEntidad
Imports modELectronicaNegocios
Imports modEntities
Imports modFiscal
Imports modFiscal.ClsFiscalEposNetcomm
Imports modFunciones
Imports modImagenes.ClsImagenes
Imports modProduccion.ClsProduccion
Imports modProduccion.ClsProduccionComp
Imports modStock
Imports ModuloTesoreria.ClsCheque
Imports ModuloTesoreria.ClsCC
Imports ModuloTesoreria.clsCajaPase
Imports modCuentas

Partial Public Class ClsFacturaVta
    Inherits ClsMain


    ''' <summary>
    ''' Persiste en la BD una Factura de Venta de Cantidades. Si no existe el Cliente en la BD, lo genera. 
    ''' Genera el Asiento Contable y envía la Factura Fiscal o Electrónica.
    ''' </summary>
    ''' <param name="hacerOrdenDeEntrega">Si debe generar la Orden de Entrega y reservar el stock.</param>
    ''' <param name="mensajesPorConsola">Si los errores se muestran también por consola antes de lanzarse.</param>
    Public Sub PersistirFacturaVentaCantidad(ByVal hacerOrdenDeEntrega As Boolean, ByVal mensajesPorConsola As Boolean)
        ' Any failure is rethrown as a plain Exception carrying only the original message, so
        ' callers cannot tell failure kinds apart by exception type.
        Try
            Dim _factura = Factura
            ' The client is inserted only when the invoice has an entity, the client has no id yet
            ' and its row state is "N". And evaluates all three operands, so Factura.Cliente must
            ' be set whenever this line runs.
            If _factura.entidad_id > 0 _
                And Factura.Cliente.id = 0 _
                And Factura.Cliente.EstadoFila_cliente = "N" Then
                Dim ses = ClsVariablesSesion.Instancia
                With ses
                    _factura.Cliente.Insert(.getConn, .getTrn)
                End With
            End If
            'Recalcular la donde tiene que poner los NC por anticipos.
            'Debe armar la lista de NC (lstNCAnticipos)
            PrepararNCPorAnticipos()
            'Segundo debe persistir las NCs
            With New ClsFacturaVta
                ' Each advance credit note goes through a separate ClsFacturaVta, so this
                ' instance's Factura stays on the sales invoice while the helper's Factura is
                ' replaced by each persisted note.
                For Each iFacturaNC In lstNCAnticipos
                    .Factura = iFacturaNC
                    .PersistirNotaCreditoCantidad()
                Next
            End With

            ' The process is inserted before the invoice so that proceso_id can be set on it; the
            ' number passed here may still be replaced just below.
            _factura.Proceso = New Proceso("FACTURA VENTA", _factura.nro_factura, _factura.fecha, "")
            _factura.Proceso.observacion = _factura.observacion
            _factura.Proceso.Insert(getConn, getTrn)
            _factura.proceso_id = _factura.Proceso.id

            ' When the number is already taken, a new one is built as the point-of-sale vNro, a
            ' dash, and a sequence value passed to CerosAIzq with width 8 and fill "0". Both
            ' fiscal branches add one to the last number, so a last number of 41 gives 42. The
            ' non-fiscal branch uses ReturnLastNro's result as it is.
            If _factura.get_nroRepetido(0) Then
                With _factura.Pto_vta
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        ' EPSON_TICKET points of sale ask the device class for the last number;
                        ' every other fiscal brand is asked through iFiscal.
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim _fiscal As New ClsFiscalEPSONTICKET(Factura.Pto_vta)
                            Factura.nro_factura = Factura.Pto_vta.vNro & "-" _
                                & CerosAIzq(_fiscal.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1, 8, "0", True)
                        Else
                            Factura.nro_factura = Factura.Pto_vta.vNro & "-" _
                                & CerosAIzq(iFiscal.getUltimoNroFactura(Factura) + 1, 8, "0", True)
                        End If
                    Else
                        Factura.nro_factura = Factura.Pto_vta.vNro & "-" _
                            & CerosAIzq(Factura.ReturnLastNro(Factura.sucursal_id, Factura.tipo, Factura.conciliado,
                                                              Factura.pto_vta_id), 8, "0", True)
                    End If
                End With
            End If

            _factura.Insert(getConn, getTrn)

            ' Once the invoice exists, each advance credit note's process is attached to the
            ' invoice's process id and saved again.
            For Each iFacturaNC In lstNCAnticipos
                iFacturaNC.Proceso.proceso_id = _factura.proceso_id
                iFacturaNC.Proceso.Update(getConn, getTrn)
            Next

            ' If AjustarFacturaCero returns False, the method ends quietly with the header and
            ' credit notes already written, and it skips lines, stock, payments and accounting.
            If Not AjustarFacturaCero(mensajesPorConsola) Then
                Exit Sub
            End If

            For Each _fl As Factura_Linea In _factura.lst_FacturaLinea
                _fl.factura_id = _factura.id
                ' Lines without a currency default to id 1, the same id the accounting loop below
                ' always includes.
                If _fl.moneda_id = 0 Then
                    _fl.moneda_id = 1
                End If
                _fl.Insert(getConn, getTrn)
            Next

            ' Stock is touched only if at least one line has a product and is not marked as
            ' pending stock.
            Dim getStk As Boolean = _factura.lst_FacturaLinea.Exists(Function(x) x.producto_id > 0 AndAlso Not x.v_PendienteStock)
            If getStk Then
                Dim oPC As New ClsProductoCantidad
                oPC.Factura = Factura
                Dim TipoTransalTxt As String = ""
                ' Any other invoice type leaves the movement text as an empty string.
                Select Case Factura.tipo_factura
                    Case "VENTA"
                        TipoTransalTxt = "VENTA"
                    Case "NOTA DE CREDITO"
                        TipoTransalTxt = "NC"
                    Case "NOTA DE DEBITO"
                        TipoTransalTxt = "ND"
                End Select
                oPC.ActualizarStockYMovimientos(TipoTransalTxt, 0)
            End If

            'Reserva estado
            If hacerOrdenDeEntrega AndAlso getStk Then
                ' The reservation deposit is a per-branch parameter with default "51".
                Dim dmb = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)

                ' In console mode an invalid deposit only prints a warning, and the reservation
                ' below still uses that value; otherwise the whole save fails.
                If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(e) e.id = dmb) Then
                    If mensajesPorConsola Then
                        Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbNewLine)
                    Else
                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                    End If
                End If

                Dim db As String = "INGRESO"
                Dim dc As String = "RESERVADO"
                Dim lstPc As New List(Of Producto_Cantidad)
                For Each _fl As Factura_Linea In _factura.lst_FacturaLinea
                    ' Only product lines without producto_stk_id that carry some deposit are
                    ' reserved. And and Or evaluate both sides here.
                    If _fl.producto_id > 0 And _fl.producto_stk_id = 0 _
                            AndAlso (_fl.deposito_id > 0 Or _fl.v_deposito_id > 0) Then
                        Dim _pc = New Producto_Cantidad
                        _pc.producto_id = _fl.producto_id
                        _pc.deposito_id = dmb
                        _pc.cantidad = _fl.cantidad
                        _pc.v_factura_linea_id = _fl.id

                        ' Lot number and expiry are copied only when the global "USA CONTROL LOTE"
                        ' parameter is "1" and the product controls lots.
                        If parametro.GetValor("USA CONTROL LOTE", "0", "") = "1" Then
                            If _fl.Producto.control_lote Then
                                _pc.npNroLote = _fl.vAdicNroLote
                                _pc.npVencimientoLote = _fl.vAdicVencimientoLote
                            End If
                        End If
                        lstPc.Add(_pc)
                    End If
                Next
                'en db reserva el producto
                ClsProductoCantidad.ActualizarStock(db, dc, False, lstPc, Factura, Nothing, Nothing, True)
            End If

            PersistirPagos()

            _factura = Nothing
            ' And binds tighter than OrElse, so a fiscal batch line is written for reconciled
            ' invoices that are type "T", or that come from a fiscal point of sale without the FE
            ' web service.
            If Factura.conciliado And (Factura.tipo = "T" _
                                       OrElse Factura.Pto_vta.vEsFiscal And Not Factura.Pto_vta.v_FEWebService) Then
                FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                FiscalLoteLinea.factura_id = Factura.id
                FiscalLoteLinea.Insert(getConn, getTrn)
            End If

            ' One accounting entry is made per distinct currency, made up of currency 1 plus each
            ' payment's currency and deduplicated by id with the first kept. For example, payments
            ' in currencies 1, 2 and 2 give entries for 1 and 2.
            Dim lstMon As New List(Of moneda)
            lstMon.Add(New moneda(1))
            lstMon.AddRange(Factura.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList())
            For Each _mone In lstMon.GroupBy(Function(mo) mo.id, Function(id, a) New With {Key .id = id, Key .Group = a}).Select(Function(g) g.Group.First()).ToList()
                Call ClsVentaContable.VentaContable(Factura, _mone, ClsVariablesSesion.Instancia, Nothing)
            Next

            Dim OREntrega As orden_entrega
            If hacerOrdenDeEntrega Then
                OREntrega = GenerarOrdenEntrega()
                ' The delivery order needs the "fecha_envio_seleccionada" and "franja_horaria"
                ' extras. For "09:00-13:00" the dash is at 5, so horaDesde is "09"; cantCars is
                ' 11-5-1=5, so horaHasta is "13:00" cut to "13". A range without a dash makes
                ' IndexOf return -1, and Substring then throws.
                Dim fechaEnvio As Date = Factura.getAdicional("fecha_envio_seleccionada")
                Dim franja = Factura.getAdicional("franja_horaria")


                Dim indiceSeparadorEntraHora As Integer = franja.IndexOf("-")
                Dim horaDesde As String = franja.Substring(0, indiceSeparadorEntraHora)
                horaDesde = horaDesde.Substring(0, 2)


                Dim indiceInicial As Integer = franja.IndexOf("-")
                Dim cantCars As Integer = franja.Length - indiceInicial - 1
                Dim horaHasta = franja.Substring(indiceSeparadorEntraHora + 1, cantCars)
                horaHasta = horaHasta.Substring(0, 2)

                ' The start hour becomes the delivery date and the end hour is kept in
                ' vHoraHastaAdic. Update is used because GenerarOrdenEntrega has already inserted
                ' the order.
                OREntrega.fecha_entrega = New Date(fechaEnvio.Year, fechaEnvio.Month, fechaEnvio.Day, horaDesde, 0, 0)
                Dim aHoraAMostrar As New Date(fechaEnvio.Year, fechaEnvio.Month, fechaEnvio.Day, horaHasta, 0, 0)
                OREntrega.vHoraHastaAdic = aHoraAMostrar
                OREntrega.cliente_sucursal_id = Factura.vIdClienteSucEntregaAdic
                OREntrega.Update(getConn, getTrn)
            End If

            If esUnaFacturaLimitadaPorPapelPreImpreso() Then
                GenerarFacturasExtrasDebidoAlPreImpreso()
            End If

            ' Sending may change the invoice number. When it does, the old number is replaced in
            ' the accounting voucher and, if one was made, in the delivery order.
            If Factura.conciliado Then
                Dim oldNro = Factura.nro_factura
                EnviarFacturaFiscalOElectronica(True, "")
                If oldNro <> Factura.nro_factura Then
                    ModificaComprobanteAsientoFc(oldNro)
                    If hacerOrdenDeEntrega Then
                        ModificarComprobanteOrdenEntrega(oldNro, OREntrega)
                    End If
                End If
            End If
        Catch ex As Exception
            If mensajesPorConsola Then
                Console.WriteLine(ex.Message)
            End If
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a delivery order header copied from Factura, numbered from the branch number (width
    ''' 4) and orden_entrega.ReturnLastNro (width 8). It then inserts one line per qualifying
    ''' invoice line, ordered by vOrdenAdic. Lines already tied to a remito line are left out. The
    ''' string parameter is converted to Boolean, so "1" also admits lines that have only a
    ''' trabajo_precio_id.
    ''' </summary>
    Private Function GenerarOrdenEntrega() As orden_entrega
        Dim usaOrdendeTrabajoParaProd = parametro.GetValor("USA ORDEN ENTREGA TRABAJO", "0", "1=Si el sistema utiliza Ordenes de Entrega de Trabajos. 0=No utiliza")
        Dim _oe As New orden_entrega
        With Factura
            Dim sucu = .Sucursal
            With _oe

                Dim facturaOrigen = Factura
                .EstadoFila = "N"
                .entidad_id = facturaOrigen.entidad_id
                .Entidad = facturaOrigen.Entidad
                .nro_factura = facturaOrigen.nro_factura
                .usuario_id = facturaOrigen.usuario_id
                .Usuario = facturaOrigen.Usuario
                .nro_orden = CerosAIzq(sucu.nro, 4, "0", True) & "-" & CerosAIzq(orden_entrega.ReturnLastNro(sucu.id), 8, "0", True)
                .sucursal_id = sucu.id
                .fechahora = ClsMain.FechaHora
                .fecha_entrega = ClsMain.FechaHora
                .tipo = "ENTREGA"
                .observacion = facturaOrigen.observacion
                .estado = "NUEVA"
                .vPieAdic = facturaOrigen.vPieAdic
                .Insert(getConn, getTrn)
            End With
            Dim lstFL As New List(Of Factura_Linea)

            If usaOrdendeTrabajoParaProd Then
                lstFL = Factura.lst_FacturaLinea.FindAll(Function(x) (x.producto_stk_id > 0 Or x.producto_id > 0 Or x.trabajo_precio_id > 0) AndAlso x.vRemitoLineaIdAdic = 0)
            Else
                lstFL = Factura.lst_FacturaLinea.FindAll(Function(x) (x.producto_stk_id > 0 Or x.producto_id > 0) AndAlso x.vRemitoLineaIdAdic = 0)
            End If

            For Each _fl In lstFL.OrderBy(Function(x) x.vOrdenAdic).ToList

                Dim _ofl As New orden_entrega_linea
                With _ofl
                    .cantidad = _fl.cantidad
                    .cod_bar = _fl.cod_bar
                    ' A product with id 0 is cleared on the invoice line itself, not only on the
                    ' order line.
                    If _fl.Producto.id = 0 Then
                        _fl.Producto = Nothing
                    End If
                    .descripcion = _fl.descripcion
                    .producto_id = _fl.producto_id
                    .Producto = _fl.Producto
                    .deposito_id = 0
                    .trabajo_precio_id = _fl.trabajo_precio_id
                    .Trabajo_Precio = _fl.TrabajoPrecio

                    ' Only stock products, or products with a deposit, point at the reservation
                    ' deposit; other lines keep deposit 0.
                    If _fl.producto_stk_id > 0 Or (_fl.producto_id > 0 AndAlso _fl.deposito_id > 0) Then
                        .deposito_id = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", sucu.id)
                    End If
                    .factura_linea_id = _fl.id
                    .Factura_linea = _fl
                    .EstadoFila = "N"
                    ' String.Contains is ordinal, so only an exact-case "REPARTO" in the footer
                    ' makes it a home delivery.
                    .tipo_entrega = If(_oe.vPieAdic.Contains("REPARTO"), "ENTREGA A DOMICILIO", "RETIRA DE DEPOSITO")
                    .fecha_entrega = ClsMain.FechaHora
                    .orden_entrega_id = _oe.id
                    .Insert(getConn, getTrn)
                End With
            Next
        End With

        Return _oe
    End Function

    ''' <summary>
    ''' For invoice lines that came from a remito line, loads that line and points both it and its
    ''' pickup order line at the invoice line. The load uses the session connection, and the updates
    ''' run inside the session transaction.
    ''' </summary>
    Private Sub GenerarRelacionOrdenEntregaRetiroLinea()
        For Each _fl In Factura.lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic > 0)
            Dim rl As New remito_linea
            rl.FillByremito_linea(_fl.vRemitoLineaIdAdic, ClsVariablesSesion.Instancia.getConn)
            If rl IsNot Nothing AndAlso rl.id > 0 Then
                rl.factura_linea_id = _fl.id
                rl.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                rl.OrdenEntregaRetiroLinea.Orden_entrega_linea.factura_linea_id = _fl.id
                rl.OrdenEntregaRetiroLinea.Orden_entrega_linea.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records one quantity movement for an invoice line, as an EGRESO or an NC-INGRESO state. The
    ''' deposit comes from the product's most recent quantity movement, and First throws if the
    ''' product has none.
    ''' </summary>
    Private Sub PersistirMovimientoCantidad(ByVal fl As Factura_Linea, ByVal movimientoEgreso As Boolean)
        Dim mc As New movimiento_cantidad
        With mc
            .fechahora = FechaHora
            .cantidad = fl.cantidad
            .producto_id = fl.producto_id
            .factura_id = fl.Factura.id
            .deposito_id = (From m In fl.Producto.lst_Movimiento_cantidad Order By m.fechahora Descending).First.deposito_id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id

            'Retoma Stock Anterior 
            If movimientoEgreso Then
                .movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO")
            Else
                .movimiento_estado_id = movimiento_estado.getIdEstado("NC-INGRESO", "INGRESO")
            End If
            .Insert(getConn, getTrn)
        End With
    End Sub

    ''' <summary>
    ''' Saves a clone of Factura as a credit or debit note under its own process, and throws if the
    ''' number is repeated. For each original line with an id, a cred_deb row links it to its cloned
    ''' line. Product lines open a modal dialog asking for a reason. Taxes not marked "D" are then
    ''' saved, payments are persisted and the clone becomes Factura before the accounting entry in
    ''' the first currency.
    ''' </summary>
    Public Sub PersistirNotaCreditoCantidad()
        Try
            Dim _proceso As New Proceso(Factura.tipo_factura & " VENTA", "", Nothing, "")
            _proceso.fecha_operacion = Factura.fecha
            _proceso.Insert(getConn, getTrn)

            Dim _factura As New factura
            _factura = Factura.Clone
            _factura.proceso_id = _proceso.id
            If _factura.get_nroRepetido(0) Then
                Throw New Exception("Número de Nota de Crèdito repetido")
            Else
                _factura.Insert(getConn, getTrn)
                For Each _fl As Factura_Linea In Factura.lst_FacturaLinea
                    Dim cr As New cred_deb
                    Dim _flc As New factura_linea
                    _flc = _fl.Clone
                    _flc.factura_id = _factura.id
                    ' Cloned lines always take the first currency in lst_Moneda, whatever the
                    ' original line had.
                    _flc.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
                    _flc.Insert(getConn, getTrn)

                    If _fl.id > 0 Then
                        cr.factura_linea_id = _fl.id
                        cr.cred_deb_linea_id = _flc.id

                        If _fl.producto_id > 0 Then
                            'Si es NC por anticipo No le pide el Motivo
                            Dim frmNC As New FrmMotivoNC(_fl.descripcion)
                            If frmNC.ShowDialog = Windows.Forms.DialogResult.OK Then
                                cr.observaciones = frmNC.Tag
                            Else
                                cr.observaciones = ""
                            End If
                        End If

                        cr.Insert(getConn, getTrn)
                    End If
                Next

                Dim lstFi = Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                For Each FI In lstFi
                    FI.factura_id = _factura.id
                    FI.Insert(getConn, getTrn)
                Next

                ' The new id and process are copied onto Factura before PersistirPagos, which
                ' works on Factura.
                Factura.id = _factura.id
                Factura.proceso_id = _factura.proceso_id
                ' The clone's payment list is emptied and refilled from Factura after persisting,
                ' so the clone that replaces Factura ends up with the payments as saved.
                _factura.lst_Pago.Clear()
                PersistirPagos()
                _factura.lst_Pago.AddRange(Factura.lst_Pago)
                Factura = _factura
                Dim _mon As New moneda
                _mon = ClsEnumerados.Instancia.lst_Moneda.First

                ClsVentaContable.VentaContable(Factura, _mon, ClsVariablesSesion.Instancia, Nothing)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

End Class
