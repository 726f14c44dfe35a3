' Handles automatic promotions and guarantee-invoice updates for a sale, working on the Factura
' held by the instance. AgregarPromocionAutomatica groups matching lines, asks the promotion
' entity for applicable promotions, sizes them with CantidadAgregar, and then creates, updates or
' marks deleted the promotion line. ActPromocionesFact later recomputes the discount of
' zero-priced promotion lines from the percentage or amount stored on them.
' ActualizarFacturaDeGarantia copies Factura's current-account payments onto its linked guarantee
' invoice and saves that invoice through a second instance of this class. Option Compare Text
' makes the = and <> string comparisons here, such as "CTA CTE", "D" or "PORCENTAJE",
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modRecursos
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Imports modFunciones
Imports modEstilos

Partial Public Class ClsVentaAgilProdCant
    Inherits modEntities.ClsMain

#Region "Public Functions"

    ''' <summary>
    ''' Finds the guarantee invoice linked to Factura, rebuilds its payments from Factura's
    ''' current-account payments, and persists it with its journal entries. It makes no changes when
    ''' no linked invoice is found, when that invoice has its own linked guarantee, or when the
    ''' current-account total falls short.
    ''' </summary>
    Private Sub ActualizarFacturaDeGarantia()
        Dim vFacturaGarantia As New modEntities.factura
        ' A nonzero id means the linked invoice is already held on Factura; otherwise it is looked
        ' up by Factura.id and the first match is used.
        If Factura.vIdFacturaGarantiaAdic <> 0 Then
            vFacturaGarantia = Factura.FacturaGarantia
        Else
            Dim lstFacTemp As List(Of modEntities.factura) = modEntities.factura.FillListByFacturaGarantia(Factura.id, ClsVariablesSesion.Instancia.getConn)
            If lstFacTemp IsNot Nothing AndAlso lstFacTemp.Any Then vFacturaGarantia = lstFacTemp.First
        End If
        ' The Nothing check covers Factura.FacturaGarantia, and an id of 0 means the lookup found
        ' nothing, since the variable starts as a new entity.
        If vFacturaGarantia IsNot Nothing AndAlso vFacturaGarantia.id <> 0 Then
            'nuevos
            Dim lstPagoNuevaGarantia As New List(Of modEntities.pago)            'PARA LOS NUEVOS RECARGOS, CATEGORIAS, ETC...
            '###################################################
            '  LOS PAGOS !!!
            '###################################################
            If vFacturaGarantia.vIdFacturaGarantiaAdic <> 0 Then

            Else

                Dim lstPagoCtaCte As List(Of modEntities.pago) = Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                Dim lstPagoCtaCteCant As New List(Of modEntities.pago)
                ' The current-account payments must cover the guarantee invoice's total to date.
                ' FindAll yields an empty list, so with no such payments the sum is 0 and the
                ' method exits unless that total is 0 or less.
                If lstPagoCtaCte IsNot Nothing AndAlso lstPagoCtaCte.Sum(Function(x) x.ImportePesos) >= vFacturaGarantia.vTotalFacturaAFecha Then
                    lstPagoCtaCteCant.AddRange(lstPagoCtaCte)
                Else
                    Exit Sub
                End If
                '###################################################
                '  GENERAR los pagos para la nota de credito
                '###################################################
                For Each pgCtaCte As modEntities.pago In lstPagoCtaCteCant
                    Dim pgNuevo As New modEntities.pago
                    pgNuevo.recargo = pgCtaCte.recargo
                    ' Each new payment carries the whole guarantee total with the source surcharge
                    ' backed out, so a total of 1100 with recargo 10 gives 1100 / 1.10 = 1000 as
                    ' importe.
                    Dim vImporteFinal As Decimal = vFacturaGarantia.vTotalFacturaAFecha
                    If pgNuevo.recargo <> 0D Then
                        vImporteFinal = vFacturaGarantia.vTotalFacturaAFecha / (1D + (pgNuevo.recargo / 100D))
                    End If
                    pgNuevo.importe = vImporteFinal
                    pgNuevo.forma_pago_id = pgCtaCte.forma_pago_id
                    pgNuevo.deposito = pgCtaCte.deposito
                    pgNuevo.anulado = pgCtaCte.anulado
                    pgNuevo.vuelto = pgCtaCte.vuelto
                    pgNuevo.Factura = vFacturaGarantia
                    lstPagoNuevaGarantia.Add(pgNuevo)
                    ' Installments and due date are copied only when the source payment has a
                    ' saved current-account record, and that record is pointed back to the new
                    ' payment.
                    If pgCtaCte.PagoCtaCte.id > 0 Then
                        With pgNuevo.PagoCtaCte
                            .cuotas = pgCtaCte.PagoCtaCte.cuotas
                            .vencimiento = pgCtaCte.PagoCtaCte.vencimiento
                            .Pago = pgNuevo
                        End With
                    End If
                Next

                '###################################################
                '###################################################
                vFacturaGarantia.lst_Pago = lstPagoNuevaGarantia
                ' This due date is provisional; it is replaced below when current-account extras
                ' are recomputed.
                vFacturaGarantia.vencimiento = vFacturaGarantia.vPrimerPagoCtaCte.vencimiento
                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                'GUARDA FACTURA  ...DIFERENTES VALORES POR AHORA...
                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim vGestorVentasAux As New ClsVentaAgilProdCant
                ' A separate instance is used so persisting acts on the guarantee invoice without
                ' replacing Factura on this one.
                vGestorVentasAux.Factura = vFacturaGarantia
                If vFacturaGarantia.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                    ' Recomputes the current-account extras on the auxiliary instance before its
                    ' computed due date overrides the one taken from the first payment.
                    vGestorVentasAux.ActualizarAdicionalesCtaCte()
                    vFacturaGarantia.vencimiento = CDate(vFacturaGarantia.vVencimientoCtaCte)
                End If

                ' Saves with the guarantee invoice's own conciliado flag, type and point of sale.
                ' The journal loop below reuses the auxiliary instance's connection and
                ' transaction, so it must run after this call.
                vGestorVentasAux.PersistirFacturaVenta(vFacturaGarantia.conciliado, vFacturaGarantia.tipo, vFacturaGarantia.Pto_vta, True, "")
                With vFacturaGarantia
                    For Each libroD As modEntities.libro_diario In .v_LstLibroDiarioComprobanteEntidad
                        ' Journal entries take the current invoice's number and its point of
                        ' sale's conciliado flag, not the guarantee invoice's values.
                        libroD.comprobante = Factura.nro_factura
                        libroD.conciliado = Factura.Pto_vta.conciliado
                        libroD.InsertUpdate(vGestorVentasAux.getConn, vGestorVentasAux.gettrn)
                    Next
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the product by id when the id is positive and otherwise passes an empty product, then
    ''' delegates to the overload that takes a product.
    ''' </summary>
    Public Function getLstPromocionLinea(aplicable As String,
                                         producto_id As Integer,
                                         cliente_categoria_id_opcional As Integer,
                                         lista_precio_id As Integer,
                                         cant As Integer) As List(Of modEntities.promocion_linea)
        Dim prod As New modEntities.producto
        If producto_id > 0 Then prod.FillByproducto(producto_id, ClsVariablesSesion.Instancia.getConn)
        Return getLstPromocionLinea(aplicable, prod, cliente_categoria_id_opcional, lista_precio_id, cant)
    End Function

    Public Function getLstPromocionLinea(aplicable As String,
                                         producto As modEntities.producto,
                                         cliente_categoria_id_opcional As Integer,
                                         lista_precio_id As Integer,
                                         cant As Integer) As List(Of modEntities.promocion_linea)
        ' Forwards to the entity lookup with 0 as its trailing argument.
        Return modEntities.promocion_linea.getLstPromocionLinea(aplicable, producto, cliente_categoria_id_opcional, lista_precio_id, cant, 0)
    End Function

    Public Sub AgregarPromocionAutomatica(fl As factura_linea)
        '##################################################################
        '  *Vadir si existe una promocion automática
        '##################################################################
        If fl IsNot Nothing Then
            ' Works from a copy of the passed line, so the matching and the quantity below start
            ' from its current values.
            Dim consLstFL = fl.Clone
            Dim lstFacturaLineaIgualesLP = New List(Of factura_linea)
            'buscar todos los fl. con todos los ivas
            lstFacturaLineaIgualesLP.AddRange(Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id = consLstFL.producto_id AndAlso x.vAdicListaPrecioId = consLstFL.vAdicListaPrecioId AndAlso x.vAdicPrecioSinImpuestos = consLstFL.vAdicPrecioSinImpuestos AndAlso x.vAdicProductoIDPromocion = consLstFL.vAdicProductoIDPromocion AndAlso EsIgualPromocionFacturaLineas(x, consLstFL)))

            ' The summed quantity over all matching lines, whatever their IVA, is the base for the
            ' promotion thresholds.
            Dim cant = lstFacturaLineaIgualesLP.Sum(Function(x) x.cantidad)
            'verificar el cambio
            If lstFacturaLineaIgualesLP IsNot Nothing AndAlso lstFacturaLineaIgualesLP.Any Then consLstFL = lstFacturaLineaIgualesLP.First
            ' When no lines match, the line's own quantity is used unless it is an exchange.
            If cant = 0 And consLstFL.vEsCambio = False Then cant = consLstFL.cantidad


            ' Both applicability kinds are sent as one comma-separated string, together with the
            ' client's first category, the price list and the grouped quantity.
            Dim lstPromocionLinea As List(Of modEntities.promocion_linea) = modEntities.promocion_linea.getLstPromocionLinea(String.Join(",", New List(Of String)({"FACTURA CLIENTE" _
                                                                                                                                      , "FACTURA LINEA CLIENTE" _
                                                                                                                                     }).ToList),
                                                                                                                  consLstFL.vProducto,
                                                                                                                  Factura.Entidad.Cliente.vPrimerCliCategoria.cliente_categoria_id,
                                                                                                                  Convert.ToInt32(consLstFL.vAdicListaPrecioId),
                                                                                                                  Convert.ToInt32(cant),
                                                                                                                  0,
                                                                                                                  "",
                                                                                                                  Factura.entidad_id)
            ' This takes the first non-deleted promotion line of the invoice for this product and
            ' price list.
            Dim fLnAuto As modEntities.factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion AndAlso x.producto_id = consLstFL.producto_id AndAlso x.vAdicListaPrecioId = consLstFL.vAdicListaPrecioId)
            Dim fLnBase As modEntities.factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id = consLstFL.producto_id AndAlso x.vAdicListaPrecioId = consLstFL.vAdicListaPrecioId AndAlso Not x.vEsLineaPromocion AndAlso x.vAdicProductoIDPromocion = consLstFL.vAdicProductoIDPromocion AndAlso EsIgualPromocionFacturaLineas(x, consLstFL))
            Dim hayPromocionEsImporte As Boolean = False
            ' A QUITAR_PROMO additional on the line suppresses automatic promotions, and only the
            ' first returned promotion is applied.
            If lstPromocionLinea.Count > 0 AndAlso consLstFL.getAdicional("QUITAR_PROMO") = "" Then
                Dim prom As promocion_linea = lstPromocionLinea.First
                Dim cantAgregar As Decimal = CantidadAgregar(prom, cant)
                ' Units the promotion does not give stay on the base line, except for
                ' whole-invoice promotions, where the base keeps the full quantity.
                Dim cantActPL As Decimal = cant - cantAgregar
                If prom.vAplicableA("FACTURA CLIENTE") Then cantActPL = cant
                Dim descripcionFLOriginal = consLstFL.vDescripcionOriginal
                'si la CantidadAgregar es 0 no agrega la linea de promocion  (y se uestra el mensaje en LgcFacturaVenta!
                If cantAgregar <> 0 Then
                    ' With no promotion line yet, the base line itself becomes the promotion line
                    ' if no units remain; otherwise it is split. For example, cant 3 with
                    ' cantAgregar 1 leaves 2 on the base and adds a clone with 1.
                    If fLnAuto Is Nothing Then
                        If cantActPL = 0 Then
                            fLnAuto = consLstFL
                        Else
                            fLnAuto = consLstFL.Clone
                            consLstFL.cantidad = cantActPL
                            Factura.lst_FacturaLinea.Add(fLnAuto)
                        End If
                    End If
                    fLnAuto.cantidad = cantAgregar
                    fLnAuto.descripcion = String.Format("{0} {1}", prom.descripcion, consLstFL.vDescripcionResguardo)
                    fLnAuto.Promocion_linea = prom
                    fLnAuto.promocion_linea_id = prom.id
                    fLnAuto.vAdicProductoIDPromocion = prom.producto_id
                    If prom.tipo = "PORCENTAJE" Then
                        ' Applies a percentage discount to the promoted units, e.g. precio 100,
                        ' cantAgregar 2 and descuento 10 give 20.
                        fLnAuto.bonificacion = CDec(((consLstFL.precio * cantAgregar) * prom.descuento) / 100)
                        If prom.vAplicableA("FACTURA CLIENTE") Then fLnAuto.vAdicPorcPromocion = prom.descuento
                    Else
                        ' Fixed-amount promotions give descuento per promoted unit and clear the
                        ' stored percentage.
                        fLnAuto.bonificacion = CDec(prom.descuento * cantAgregar)
                        fLnAuto.setAdicional(modEntities.factura_linea.vNombreAdicPorcPromocion, 0D)
                    End If
                    ' Whole-invoice promotion lines become zero-priced, which is the condition
                    ' ActPromocionesFact selects on.
                    If prom.vAplicableA("FACTURA CLIENTE") Then fLnAuto.precio = 0
                Else
                    'para el caso del mensaje
                    hayPromocionEsImporte = True
                End If


            Else
                ' When no promotion applies or removal is requested, the line goes through the
                ' cleanup below as well.
                hayPromocionEsImporte = True
            End If
            If hayPromocionEsImporte Then
                ' An automatic promotion held directly on the base line is stripped from it;
                ' otherwise any separate promotion line is marked deleted with D.
                If consLstFL.promocion_linea_id > 0 AndAlso consLstFL.Promocion_linea.vAutomaticaAdic Then
                    consLstFL.bonificacion = 0
                    consLstFL.promocion_linea_id = 0
                    consLstFL.Promocion_linea = Nothing
                    consLstFL.vAdicProductoIDPromocion = 0
                    consLstFL.descripcion = consLstFL.vDescripcionResguardo
                Else
                    'está sin promociones
                    If fLnAuto IsNot Nothing Then fLnAuto.EstadoFila = "D"
                    consLstFL.descripcion = consLstFL.vDescripcionResguardo
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the number of promoted units: every vPLCantCadaAdic units give vPLCantPromocionAdic
    ''' units, treated as 1 when 0. For example, cant 7, every 3, promo 1 gives 7/3 = 2.33,
    ''' truncated to 2.
    ''' </summary>
    Public Function CantidadAgregar(promLin As promocion_linea, cant As Decimal) As Decimal
        Dim PLCantPromocionAdic As Integer = promLin.vPLCantPromocionAdic
        If PLCantPromocionAdic = 0 Then PLCantPromocionAdic = 1
        If promLin.vPLCantCadaAdic <> 0 Then
            Dim cantDev As Decimal = CDec(cant / promLin.vPLCantCadaAdic)
            Dim vPLCantCadaDecimalAdic As Boolean = promLin.vCantCadaDecimalAdic
            ' Fractions are kept only when the configuration enables product quantities with
            ' decimals and the promotion allows decimal steps.
            If Not (modEntities.cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD = "1" AndAlso
                    modEntities.cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI") OrElse Not vPLCantCadaDecimalAdic Then
                cantDev = Math.Truncate(cantDev)
            End If
            Return cantDev * PLCantPromocionAdic
        Else
            ' Without a step size every unit counts, so cant 4 with promo quantity 2 gives 8.
            Return cant * PLCantPromocionAdic
        End If

    End Function

#End Region

    ''' <summary>
    ''' Recomputes the discount of non-deleted, zero-priced lines that carry a promotion id, using
    ''' the percentage or amount stored in their additionals. The function assigns no return value.
    ''' </summary>
    Public Function ActPromocionesFact()
        Dim lstFlProm As List(Of modEntities.factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(x) CStr(x.EstadoFila) <> "D" AndAlso
                                                                x.promocion_linea_id > 0 AndAlso
                                                                x.precio = 0)
        If lstFlProm.Count > 0 Then
            Dim continuoCargaPromo As Boolean = False
            For Each fp As modEntities.factura_linea In lstFlProm
                continuoCargaPromo = False
                'ver si tiene parametros
                Dim Prom As modEntities.promocion_linea = modEntities.promocion_linea.FillListByPromocionLinea(fp.promocion_linea_id,
                                                                                                               ClsVariablesSesion.Instancia.getConn).First
                ' Lines whose promotion type lacks its matching stored value are left untouched.
                If (Prom.tipo = "PORCENTAJE" AndAlso fp.getAdicional("porcentaje_promocion") <> "") OrElse
                    (Prom.tipo = "IMPORTE" AndAlso fp.getAdicional("importe_promocion") <> "") Then continuoCargaPromo = True
                If continuoCargaPromo Then
                    With fp
                        'guardar 
                        .cantidad = .cantidad
                        .descripcion = Prom.descripcion
                        .promocion_linea_id = Prom.id
                        ' For conciliado invoices the line takes the IVA and IVA type of the
                        ' non-deleted line with the largest positive subtotal, or the configured
                        ' default IVA when there is none.
                        If Factura.conciliado Then
                            ''''''''''''''''''''
                            'si se le elimina el iva 
                            'le carga el anterior (el mayor)
                            Dim lstIvaIdSelect = (From x In Factura.lst_FacturaLinea
                                                 Let a = New With {.subtotal = x.v_Subtotal, .fl = x}
                                                 Where CStr(a.fl.EstadoFila) <> "D" AndAlso Not a.subtotal <= 0
                                                 Order By a.subtotal Descending
                                                 Select New With {a.fl.iva, a.fl.vTipoIvaAdic}).ToList
                            If lstIvaIdSelect IsNot Nothing AndAlso lstIvaIdSelect.Any Then
                                .iva = lstIvaIdSelect.First.iva
                                .vTipoIvaAdic = lstIvaIdSelect.First.vTipoIvaAdic
                            Else
                                Dim vIvaPorDefecto As Decimal = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                If IsNumeric(vIvaPorDefecto) Then
                                    .iva = vIvaPorDefecto
                                End If
                            End If
                        End If
                        If Prom.tipo = "PORCENTAJE" Then
                            '##########################################
                            'ver si es saturada
                            '##########################################
                            'todos los productos participantes en la promo son los que se calculan para el desc,
                            'solo los que no son promociones de la fact, porq todabia no están buscados!
                            'no sé porq pasó a acumular las promociones que son importe que sumaban mas
                            'si un cliente tiene dos lineas con promos porcentaje y otra linea con importe
                            If Prom.vAplicableA("FACTURA CLIENTE") Then
                                Dim sumProdsParticip As Decimal = 0
                                ' A nonzero vAdicProductoIDPromocion converts to True. In that
                                ' case the base is the bonificación summed over all FACTURA
                                ' CLIENTE promotion lines; otherwise it is the invoice total with
                                ' this line's own bonificación added back.
                                If .vAdicProductoIDPromocion Then
                                    sumProdsParticip = Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion AndAlso x.Promocion_linea.vAplicableA("FACTURA CLIENTE")).Sum(Function(x) x.bonificacion)
                                Else
                                    sumProdsParticip = Factura.v_TotalFactura + fp.bonificacion
                                End If
                                ' The result is rounded to two decimals, e.g. a base of 1000 at 5
                                ' gives 50.
                                .bonificacion = Math.Round((CDbl(sumProdsParticip) * CDbl(fp.getAdicional("porcentaje_promocion"))) / 100, 2)
                            End If


                        ElseIf Prom.tipo = "IMPORTE" Then
                            ' Credit notes get the stored amount negated, so their bonificación
                            ' has the opposite sign.
                            If Factura.tipo_factura = "NOTA DE CREDITO" Then
                                .bonificacion = CDbl(fp.getAdicional("importe_promocion")) * -1
                            Else
                                .bonificacion = CDec(fp.getAdicional("importe_promocion"))
                            End If
                        End If
                    End With
                End If
            Next

        End If
    End Function

End Class
