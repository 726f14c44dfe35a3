Option Compare Text
Imports modEntities
Imports modFunciones
Imports modFiscal
Imports modStock
Imports MySql.Data.MySqlClient
Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

#Region "Persist"
    ''' <summary>
    ''' Persists the invoice inside the current connection and transaction. The fiscal check comes
    ''' before any row is written, so a disconnected printer aborts the sale before payment is
    ''' taken. When an existing invoice is modified, the fiscal check, numbering, stock movements,
    ''' fiscal lot and fiscal sending are skipped, and the journal entries are rebuilt.
    ''' </summary>
    Private Sub PersistirFacturaVenta(ByVal conciliado As Boolean, tipo As String, ptoVta As pto_vta, modificaFacturaExistente As Boolean, Optional ByRef msgResponse As String = "")
        With Factura

            If Not modificaFacturaExistente Then
                If conciliado Then
                    If ptoVta.vEsFiscal Then

                        'CONTROL QUE REVISA QUE SE CONECTE CON EL FISCAL ANTES DE RECIBIR LA PLATA DEL CLIENTE, ENTONCES EL CLIENTE SE ADVIERTE ANTES
                        If ptoVta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            'EPSON TICKET tiran comandos por consola y obtienen informacion por txt. para controlar si esta o no conectado
                            'la mejor forma es crear una venta ficticia, y ver la respuesta del txt de impresión.
                            '2 comandos espera cada uno 5 seg y ejecuta, ella trata de abrir el archivo y espera hasta 5 seg. y responde en 6 u 8 seg. depende
                            '8 * 2 = 16 segundos de proceso.
                            Dim v As New ClsFiscalEPSONTICKET(ptoVta)
                            If Not v.ControlarSiTieneFiscal Then

                                Throw New Exception("No se pudo conectar con la impresora fiscal. " & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                            End If

                        Else
                            If Not iFiscal.ControlarSiTieneFiscal(ptoVta.PtoVtaFiscal) Then
                                Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                            End If
                        End If
                    End If
                End If
            End If
            .conciliado = conciliado
            .tipo = tipo
            .Pto_vta = ptoVta
            .pto_vta_id = ptoVta.id
            If Not modificaFacturaExistente Then
                .nro_factura = GetPrefijoNroFactura(tipo, ptoVta)
            End If
            ' The duplicate-number check runs for both new and modified invoices.
            If .nroRepetido(0) Then
                Throw New Exception("El número de factura " & .nro_factura & " ya se encuentra guardado en la base de datos. Debe indicar otro número.")
            End If


            If Not modificaFacturaExistente Then
                If .tipo_factura = "VENTA" Then
                    .Proceso = New proceso("FACTURA VENTA", .nro_factura, .fecha, .observacion)
                Else
                    .Proceso = New proceso(.tipo_factura, .nro_factura, .fecha, .observacion)
                End If
            Else
                .Proceso.comprobante = .nro_factura
                .Proceso.fecha_operacion = .fecha
                .Proceso.observacion = .observacion
            End If
            ' The process must be saved first, so that proceso_id is set before the invoice row is
            ' written.
            .proceso_id = .Proceso.InsertUpdate(getConn, getTrn)

            If Not modificaFacturaExistente Then
                If Not String.IsNullOrWhiteSpace(.vTipoComandaAdic) Then
                    Dim prx = .vTipoComandaAdic.Substring(0, 1)
                    ' Prefix is the first character of the order type and a space, followed by the
                    ' number padded to 8 digits. For example, 42 becomes "x 00000042".
                    .ticket_proforma = prx & " " & CerosAIzq(factura.ReturnLastTicketProformaPrefijo(ClsVariablesSesion.Instancia.Sucursal.id, prx, True), 8, "0", True)
                End If
            End If


            .entrega_local = True

            ' USA_VENTA_WEB_SIMPLECOMMERCE
            If modEntities.cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                ' Requires at least one payment, because First throws on an empty list.
                .setAdicional("id_pago_web", .lst_Pago.First.Forma_pago.vIdWebAdic)
            End If


            ' The invoice is saved before its lines and links, because they need the generated id.
            .InsertUpdate(getConn, getTrn)


            If .Prefactura.id > 0 Then
                .Prefactura.factura_id = .id
                .Prefactura.Update(getConn, getTrn)
            End If

            'setear la factura a venta clas, ya que va a forsbarlo tambien a como lo hace con las lineas
            ClsV.Factura = Factura
            ' ClsV must share this invoice before promotions are spread over its lines.
            ClsV.DistribuirPromocionEnLineas(.lst_FacturaLinea)


            If .tipo_factura = "NOTA DE CREDITO" Then
                .setAdicional(factura.vNombreAdicTipoNota, "DEVOLUCION")
                ' Deposits are assigned before the loop below saves the lines and their
                ' credit/debit records.
                AsignarDepositoALineasNC()
            End If


            If Not IsNothing(FacturaDeNC) AndAlso FacturaDeNC.vTieneHRC AndAlso FacturaDeNC.lstHojaRutaComprobante.Count > 0 Then


                'tengo un elem que es el que fue modificado
                If FacturaDeNC.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then 'Esta comparacion en realidad no serviria porque lst pasadas solo deberian tener una linea.

                    ' The pending entry is tagged with this note's id, then found again by that id
                    ' to save it.
                    FacturaDeNC.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = Factura.id

                    FacturaDeNC.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = Factura.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                Else

                    'SI ES NUEVO solo va a existir de prefactura
                    Dim nhrc = New hoja_ruta_comprobante() With {.hoja_ruta_id = FacturaDeNC.lstHojaRutaComprobante.First.hoja_ruta_id _
                                                          , .remito_id = 0 _
                                                          , .factura_id = FacturaDeNC.id _
                                                          , .nota_credito_id = Factura.id _
                                                          , .EstadoFila = "N" _
                                                          , .estado = FacturaDeNC.lstHojaRutaComprobante.First.estado}

                    With nhrc
                        ' The new entry's order is the highest existing order plus one. Values
                        ' that are not numeric count as 0, so orders 1, 2 and 4 give 5.
                        .setAdicional("nro_orden", CInt(FacturaDeNC.lstHojaRutaComprobante.Max(Function(x) CInt(Val(x.vOrdenAdic)))) + 1)

                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End With

                End If

            End If

            For Each lin In .lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
                lin.factura_id = .id
                lin.Factura = Factura
                ' An invoice that is not conciliado stores its lines with IVA and suntuario at
                ' zero.
                If Not conciliado Then
                    lin.iva = 0
                    lin.suntuario = 0
                End If
                ' Cost precedence: stock product, then product, then work price, and otherwise 0.
                If lin.producto_stk_id > 0 Then
                    lin.costo = lin.Producto_stk.vCostoBruto
                ElseIf lin.producto_id > 0 Then
                    lin.costo = lin.Producto.vCostoBruto
                ElseIf lin.trabajo_precio_id > 0 Then

                    If cfg_Configuracion.Param_USA_COSTOS_TRABAJOS Then
                        lin.costo = lin.TrabajoPrecio.costo
                    Else
                        lin.costo = lin.TrabajoPrecio.precio_vta
                    End If

                Else
                    lin.costo = 0
                End If
                If Not modificaFacturaExistente Then
                    lin.Insert(getConn, getTrn)

                Else
                    lin.InsertUpdate(getConn, getTrn)
                End If


                'LOGIC GUARDANDO EN DEPOSITO EN LA NC, CREO UN CRED_DEB , ASI PREVENGO INTRODUCIR INFO NUEVA A LA FACTURA PARA EVITAR DESCALCES CON TOTALES. 
                'CHEQUEO ESTAR EN NC Y HACER EL CREDDEB 
                If lin.producto_id > 0 And lin.v_deposito_id > 0 Then

                    If .tipo_factura = "NOTA DE CREDITO" Then
                        'NC X DEVOL MERCADERIA VUELVE A DEPO
                        'SI CREE TRABAJO PRECIO UPD STOCK

                        'SI ES NOTA DE CREDITO, ENTONCES GENERAR STOCK

                        If .tipo_factura = "NOTA DE CREDITO" Then

                            ' Runs after the line is saved, because it needs the line id.
                            lin.CredDeb.cred_deb_linea_id = lin.id
                            lin.CredDeb.InsertUpdate(getConn, getTrn)
                        End If
                    End If
                End If
            Next

            Dim cpc As ClsProductoCantidad

            ' Stock is moved only for new invoices, so editing an invoice never moves stock again.
            If Not modificaFacturaExistente Then
                cpc = New ClsProductoCantidad()
                cpc.Factura = Factura


                ' Any other invoice type passes an empty string.
                Dim cg as String = ""
                Select Case Factura.tipo_factura
                    Case "VENTA"
                        cg = "VENTA"
                    Case "NOTA DE CREDITO"
                        cg = "NC"
                    Case "NOTA DE DEBITO"
                        cg = "ND"
                End Select

                cpc.ActualizarStockYMovimientos(cg, 0)
            End If

            ' USA_VENTA_WEB_SIMPLECOMMERCE
            If modEntities.cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then

                Dim vComentElvafen = ""

                Dim oFVenta = New ClsFacturaVta()

                oFVenta.actualizarElvafenSimpleCommerce(FacturaDeNC, factura, vComentElvafen, False)

                ' The invoice is only marked as updated when the call returned no comment.
                If String.IsNullOrWhiteSpace(vComentElvafen) Then
                    factura.vElvafenActualizadosAdic = 1
                    factura.Update(getConn, getTrn)
                End If

            End If


            Dim msgLog As String = ""

            If modificaFacturaExistente Then


                ' Existing payments are removed and logged before PersistirPagos saves the current
                ' ones.
                Dim lpv = pago.FillListByFactura(.id, getConn)

                Dim oFV = New ClsFacturaVta()

                oFV.EliminarPagos(lpv, msgLog)


                msgLog &= " Pagos Agregados: "


            End If

            ' Change is not calculated for credit notes.
            If .tipo_factura <> "NOTA DE CREDITO" Then
                CargarVuelto()
            End If

            Call ClsV.PersistirLotesTarjetas()


            Call ClsV.PersistirPagos()

            If modificaFacturaExistente Then


                'BLOQUE DE LOG
                For Each p In Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D")
                    msgLog &= p.vFormaPago & " " & p.Forma_pago.Moneda.simbolo & Math.Round(p.importe, 2) & " | "

                Next

                Dim lg = New log("MODIFICACION FACTURA " & .tipo_factura, "factura", msgLog)

                lg.setAdicional("id", CStr(Factura.id))

                lg.Insert(getConn, getTrn)

            End If


            If Not modificaFacturaExistente Then
                'LOTE FISCAL   
                ClsV.AsociarLoteFiscal()

            End If


            .lst_FacturaLinea = Nothing
            .lst_Pago = Nothing


            'HACER EL PROCESO SOLO REFERENCIA PARA VER LA CACHETADA TOTAL Y EL NRO DE FACTURA.
            'LUEGO REALMENTE CREAR LO QUE SE DEBA CREAR, EN ESE PROCESO NO DEBERIA ESTAR NADA.

            If modificaFacturaExistente Then
                ' On modification, the old journal entries are deleted first. Without this, the
                ' VentaContable calls below would post them twice.
                For Each ld In .Proceso.lst_libro_diario
                    ld.Delete(getConn, getTrn)
                Next
            End If

            ' Base currency id 1 is always posted, even with no payments. If it cannot be loaded,
            ' the save fails instead of posting without it.
            Dim monedaBase As New moneda(1)
            If monedaBase.id <= 0 Then monedaBase.FillBymoneda(1, getConn)
            If monedaBase.id <= 0 Then Throw New Exception("No se pudo resolver la moneda base (id=1) para asentar la venta. Reintente el guardado.")
            Dim lstMExiste As New List(Of moneda) From {monedaBase}
            lstMExiste.AddRange(Factura.lst_Pago.Where(Function(p) p.EstadoFila <> "D").[Select](Function(p) p.Forma_pago.Moneda).ToList)

            ' Removes duplicate currencies by id and drops ids of zero or less, so each currency
            ' is posted once. For example, base 1 plus payments in currencies 1, 1 and 3 gives 1
            ' and 3.
            Dim lstM = lstMExiste.Where(Function(mo) mo.id > 0).GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).Select(Function(a) a.Group.First).ToList

            'sacar los tipos resumidos

            For Each mx In lstM

                'no esta bien en moneda extranjera
                ClsVentaContable.VentaContable(Factura, mx, ClsVariablesSesion.Instancia, Nothing)

            Next


            'FACTURA EN CAI
            If Not modificaFacturaExistente Then

                ' Fiscal or electronic sending happens last, and only for new conciliado invoices.
                If conciliado Then

                    ClsV.EnviarFacturaFiscalOElectronica(True, msgResponse)

                End If

            End If


        End With
    End Sub

    ''' <summary>
    ''' Uses the linked warranty invoice, or else the first invoice found for this one. It is
    ''' updated only when that invoice is not itself linked to another warranty invoice.
    ''' </summary>
    Private Sub ActualizarFacturaDeGarantia()
        Dim fgarantia As New factura
        If Factura.vIdFacturaGarantiaAdic <> 0 Then
            fgarantia = Factura.FacturaGarantia
        Else
            Dim lstf = factura.FillListByFacturaGarantia(Factura.id, ClsVariablesSesion.Instancia.getConn)

            If lstf IsNot Nothing AndAlso lstf.Any Then
                fgarantia = lstf.First
            End If
        End If

        'Actualizo cabecera
        If fgarantia IsNot Nothing AndAlso fgarantia.id <> 0 Then

            'ACTULIZAR LA FACTURA ORIGEN DE LA GARANTIA Y QUE ENVIE LA ACTUALIZADA A CTA CTE
            Dim lstPago_fg = New List(Of pago)
            If fgarantia.vIdFacturaGarantiaAdic = 0 Then

                Dim lstp = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")

                Dim ldgpgCtaCte = New List(Of pago)


                If lstp IsNot Nothing Then
                    'SI EL TOTAL FUE CTA CTE Y EL TOTAL DE ESE CTA CTE
                    'ES == AL TOTAL REAL DE LOS PRODUCTOS DE GARANTIA RECHAZADOS HASTA EL DIA DE LA FECHA.
                    '> O < , NO PASO NADA, SOLO ACTUALIZO LA CUOTA 
                    If lstp.Sum(Function(x) x.ImportePesos) >= fgarantia.vTotalFacturaAFecha Then
                        ldgpgCtaCte.AddRange(lstp)
                        Dim totalCtaCte As Decimal = CDec(ldgpgCtaCte.Sum(Function(x) x.ImportePesos))
                        'Actualizar los pagos de la garantia
                        For Each p In ldgpgCtaCte
                            Dim pn = New pago
                            pn.recargo = p.recargo

                            ' Every copied current-account payment receives its share of the
                            ' outstanding total, in proportion to its amount.
                            Dim importeprorrateado As Decimal = fgarantia.vTotalFacturaAFecha
                            If totalCtaCte <> 0 Then
                                importeprorrateado = fgarantia.vTotalFacturaAFecha * CDec(p.ImportePesos) / totalCtaCte
                            End If

                            'SI TUVO RECARGO TENGO QUE HACER EL CALCULO ABAJO.
                            If pn.recargo <> 0 Then
                                ' Removes the surcharge from the share. For example, 1100 with a
                                ' 10 percent surcharge gives 1100 / 1.10 = 1000.
                                importeprorrateado = importeprorrateado / (1 + (pn.recargo / 100))
                            End If


                            pn.importe = importeprorrateado

                            pn.forma_pago_id = p.forma_pago_id
                            pn.deposito = p.deposito
                            pn.anulado = p.anulado
                            pn.vuelto = p.vuelto

                            pn.Factura = fgarantia
                            lstPago_fg.Add(pn)


                            If p.PagoCtaCte.id > 0 Then


                                'AGREGO EL PRIMER PAGO DE CTA CTE, EL UNICO QUE TENDRA VENCIMIENTO 
                                With pn.PagoCtaCte
                                    .cuotas = p.PagoCtaCte.cuotas
                                    .vencimiento = p.PagoCtaCte.vencimiento
                                    .Pago = pn

                                End With

                            End If

                        Next

                        'Agrego pagos
                        fgarantia.lst_Pago = lstPago_fg

                        ' Requires a current-account payment with its account record among the
                        ' copied payments.
                        fgarantia.vencimiento = fgarantia.vPrimerPagoCtaCte.vencimiento

                        Dim v = New ClsVentaAgilProdCant()
                        v.Factura = fgarantia

                        If fgarantia.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                            v.ActualizarAdicionalesCtaCte()
                            fgarantia.vencimiento = CDate(fgarantia.vVencimientoCtaCte)
                        End If

                        ' Saved as a modification, so there is no fiscal check, no new number and
                        ' no stock movement, and its journal entries are regenerated.
                        v.PersistirFacturaVenta(fgarantia.conciliado, fgarantia.tipo, fgarantia.Pto_vta, True)

                        'Relleno datos de Libro diario
                        With fgarantia

                            ' Journal entries of the warranty invoice take this invoice's number
                            ' and the conciliado flag of this point of sale.
                            For Each ld As libro_diario In .v_LstLibroDiarioComprobanteEntidad
                                ld.comprobante = Factura.nro_factura
                                ld.conciliado = Factura.Pto_vta.conciliado
                                ld.InsertUpdate(v.getConn, v.gettrn)
                            Next
                        End With

                    End If
                End If
            End If
        End If
    End Sub

#End Region
 
    ''' <summary>
    ''' overload del otro que obtiene el producto directamente
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getLstPromocionLinea(ByVal aplicable As String, ByVal producto_id As Integer, cliente_categoria_id_opcional As Integer, lista_precio_id As Integer, cant As Integer) As List(Of promocion_linea)
        ' A producto_id of zero or less passes an empty product.
        Dim p As New producto
        If producto_id > 0 Then
            p.FillByproducto(producto_id, ClsVariablesSesion.Instancia.getConn)
        End If
        Return getLstPromocionLinea(aplicable, p, cliente_categoria_id_opcional, lista_precio_id, cant)
    End Function

    Public Function getLstPromocionLinea(ByVal aplicable As String, producto As producto, cliente_categoria_id_opcional As Integer, lista_precio_id As Integer, cant As Integer) As List(Of promocion_linea)
        Return promocion_linea.getLstPromocionLinea(aplicable, producto, cliente_categoria_id_opcional, lista_precio_id, cant, 0)
    End Function

    Public Sub AgregarPromocionAutomatica(ByVal fl As factura_linea)
        ' Local promotions run when the web does not calculate them, and always for credit notes.
        If Not ClsPromocionesWeb.CalcularEnLaWeb OrElse factura.tipo_factura = "NOTA DE CREDITO" Then
            AgregarPromocionAutomaticaVB(fl)
        End If
    End Sub
End Class
