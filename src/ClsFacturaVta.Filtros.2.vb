' Small filter classes nested in ClsFacturaVta: each keeps the value to match in public fields and
' exposes Boolean methods that fit Predicate or Func delegates for List.Find, FindAll and LINQ, so
' callers must set the fields before passing the method. Two classes do real work and share state
' through their owner field. CargaFacturasCostos.Cargar fills owner.lstFactura and
' owner.lstFacturaLinea, and ActualizacionCostos.Ejecutar then reads both lists, recomputes line
' costs and saves each line separately, so Cargar must run first. Option Compare Text makes every
' = and <> between strings here case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient

Imports modEntities
Imports modFunciones
Imports modEstilos
Imports modStock
Imports modProduccion
Imports modEcom
Imports modCuentas
Imports modLogistica
Imports modTarjeta
Imports modPermisos
Imports modFiscal
Imports modTesoreria
Imports modServicios
Imports modVentas.ClsPromocion.TIPO
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Partial Friend NotInheritable Class lf
        Public duy As Integer

        ''' <summary>
        ''' Matches the deposito whose id equals duy.
        ''' </summary>
        Friend Function Coincide(x As deposito) As Boolean
            Return x.id = duy
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoId
        Public depositoId As String

        ''' <summary>
        ''' depositoId is converted on every call, so a value that is not numeric makes CInt throw
        ''' InvalidCastException while the list is being searched.
        ''' </summary>
        Friend Function Coincide(x As deposito) As Boolean
            Return x.id = CInt(depositoId)
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoReservadoA
        Public depositoId As String

        ''' <summary>
        ''' And evaluates both operands, so x.Sector is read even for depositos whose id differs.
        ''' Under Option Compare Text a tipo of "reservado" also matches.
        ''' </summary>
        Friend Function Coincide(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoReservadoB
        Public depositoId As String

        Friend Function Coincide(x As deposito) As Boolean
            ' Same test as FiltroDepositoReservadoA.Coincide.
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class
    Friend NotInheritable Class FiltroLineaRemito
        Public remitoLinea As modEntities.remito_linea

        ''' <summary>
        ''' Finds the invoice line that remitoLinea points to through factura_linea_id.
        ''' </summary>
        Friend Function Coincide(x As factura_linea) As Boolean
            Return x.id = remitoLinea.factura_linea_id
        End Function
    End Class
    Friend NotInheritable Class FiltroOrdenEntrega
        Public ordenEntregaLinea As modEntities.orden_entrega_linea

        ''' <summary>
        ''' Finds the delivery order that owns ordenEntregaLinea.
        ''' </summary>
        Friend Function Coincide(x As modEntities.orden_entrega) As Boolean
            Return x.id = ordenEntregaLinea.orden_entrega_id
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoReservadoC
        Public depositoId As String

        Friend Function Coincide(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class
    Friend NotInheritable Class FiltroServicioCuenta
        Public cuentaId As String

        Friend Function Coincide(x As servicio) As Boolean
            ' Selects services of one account. The string cuentaId is converted with CInt on each
            ' call.
            Return x.cuenta_id = CInt(cuentaId)
        End Function
    End Class
    Friend NotInheritable Class FiltroMonedaLinea
        Public facturaLinea As modEntities.factura_linea

        Friend Function Coincide(x As modEntities.moneda) As Boolean
            ' Finds the currency used by facturaLinea.
            Return x.id = facturaLinea.moneda_id
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoReservadoD
        Public depositoId As String

        ''' <summary>
        ''' CoincideA and CoincideB apply the same reserved-deposit test.
        ''' </summary>
        Friend Function CoincideA(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
        Friend Function CoincideB(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class
    Friend NotInheritable Class FiltroDepositoLineas
        Public depositoId As String

        ''' <summary>
        ''' CoincideA and CoincideB give identical results.
        ''' </summary>
        Friend Function CoincideA(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function
        Friend Function CoincideB(x As deposito) As Boolean
            Return x.id = CDbl(depositoId) And x.Sector.tipo = "RESERVADO"
        End Function

        ''' <summary>
        ''' A stock-item line is outside when its item's last deposit differs from depositoId. A
        ''' product-only line is never outside, and a line with neither is always outside. Example:
        ''' stk 5 in deposit 3 with depositoId "3" gives False, and stk 0 with product 0 gives True.
        ''' IIf evaluates every argument, so x.Producto_stk.vUltimoDeposito and depositoId are read
        ''' for every line.
        ''' </summary>
        Friend Function LineaFueraDeDeposito(x As factura_linea) As Boolean
            Return IIf(x.producto_stk_id > 0, Not x.Producto_stk.vUltimoDeposito.id = CInt(depositoId), IIf(x.producto_id > 0, False, True))
        End Function
    End Class
    Friend NotInheritable Class FiltroPtoVtaConciliado
        Public vFactura As factura

        ''' <summary>
        ''' Matches points of sale whose conciliado flag equals the invoice's.
        ''' </summary>
        Friend Function Coincide(x As pto_vta) As Boolean
            Return x.conciliado = vFactura.conciliado
        End Function
    End Class
    Friend NotInheritable Class FiltroCantidadMayor
        Public cantidad As Decimal

        ''' <summary>
        ''' Strictly greater, so a line equal to cantidad is excluded. SuperaCantidadB is the same
        ''' test.
        ''' </summary>
        Friend Function SuperaCantidadA(x As orden_entrega_linea) As Boolean
            Return x.cantidad > cantidad
        End Function
        Friend Function SuperaCantidadB(x As orden_entrega_linea) As Boolean
            Return x.cantidad > cantidad
        End Function
    End Class
    Friend NotInheritable Class FiltroOrdenEntregaLinea
        Public ordenEntregaLinea As modEntities.orden_entrega_linea
        Public predicadoOrden As Predicate(Of modEntities.orden_entrega)

        ''' <summary>
        ''' Same id match as FiltroOrdenEntrega.Coincide.
        ''' </summary>
        Friend Function Coincide(x As modEntities.orden_entrega) As Boolean
            Return x.id = ordenEntregaLinea.orden_entrega_id
        End Function
    End Class
    Friend NotInheritable Class FiltroLineaId
        Public facturaLinea As factura_linea

        ''' <summary>
        ''' Matches the line with the same id as facturaLinea.
        ''' </summary>
        Friend Function Coincide(x As factura_linea) As Boolean
            Return x.id = facturaLinea.id
        End Function
    End Class
    Friend NotInheritable Class FiltroPagoMoneda
        Public vMoneda As modEntities.moneda

        ''' <summary>
        ''' Keeps payments whose payment form uses vMoneda. When vMoneda.id is 1, every payment
        ''' passes. Or evaluates both sides, so pag.Forma_pago is read in both cases.
        ''' </summary>
        Friend Function Coincide(pag As pago) As Boolean
            Return pag.Forma_pago.moneda_id = vMoneda.id Or vMoneda.id = 1
        End Function

        Public filtroPago As Func(Of pago, Boolean)
    End Class
    Friend NotInheritable Class FiltroFotoLinea
        Public facturaLinea As modEntities.factura_linea

        ''' <summary>
        ''' Finds photos of the product on facturaLinea.
        ''' </summary>
        Friend Function Coincide(x As foto) As Boolean
            Return x.producto_id = facturaLinea.producto_id
        End Function
    End Class
    Friend NotInheritable Class FiltroFotoPrefactura
        Public prefacturaLinea As modEntities.prefactura_linea

        ''' <summary>
        ''' Same product match for a pre-invoice line.
        ''' </summary>
        Friend Function Coincide(x As foto) As Boolean
            Return x.producto_id = prefacturaLinea.producto_id
        End Function
    End Class
    Friend NotInheritable Class CargaFacturasCostos
        Public fechaDesde As Date

        Public fechaHasta As Date
        Public soloSinCosto As Boolean

        ''' <summary>
        ''' Replaces owner.lstFactura with the invoices returned for the date range and soloSinCosto
        ''' flag. It then loads the lines of all of those invoices in one query keyed by their ids.
        ''' owner must be assigned first.
        ''' </summary>
        Friend Sub Cargar()
            owner.lstFactura = factura.FillListFacturasActualizarCostos(ClsVariablesSesion.Instancia.getConn, fechaDesde, fechaHasta, soloSinCosto)
            owner.lstFacturaLinea = factura_linea.FillListByFacturaIDS(owner.lstFactura.Select(Function(x) x.id).ToList, ClsVariablesSesion.Instancia.getConn)
        End Sub

        Public owner As ClsFacturaVta
    End Class
    Friend NotInheritable Class FiltroFactura
        Public vFactura As factura

        ''' <summary>
        ''' Matches the process that vFactura belongs to.
        ''' </summary>
        Friend Function CoincideProceso(x As proceso) As Boolean
            Return x.id = vFactura.proceso_id
        End Function

        ''' <summary>
        ''' Keeps the lines of vFactura.
        ''' </summary>
        Friend Function CoincideLinea(x As factura_linea) As Boolean
            Return x.factura_id = vFactura.id
        End Function
    End Class
    Friend NotInheritable Class ActualizacionCostos
        Public soloSinCosto As Boolean
        Public cantidadActualizadas As Integer
        Public lineasConError As List(Of factura_linea)
        Public facturasConError As List(Of factura)

        Public owner As ClsFacturaVta

        ''' <summary>
        ''' Bulk-loads processes, stock items, products and cost calculations once, then resolves
        ''' each line with in-memory Find calls. lineasConError and facturasConError are only added
        ''' to, so the caller must create them beforehand.
        ''' </summary>
        Friend Sub Ejecutar()
            Dim lstProcesoIds = owner.lstFactura.Select(Function(x) x.proceso_id).Distinct.ToList
            Dim lstProc = modEntities.proceso.FillListByProcesoIds(lstProcesoIds, owner.getConn)
            ' Only lines with a nonzero producto_stk_id contribute stock-item ids.
            Dim lstStk = producto_stk.FillListByIds(owner.lstFacturaLinea.FindAll(Function(x) Not x.producto_stk_id = 0).Select(Function(x) x.producto_stk_id).Distinct.ToList, owner.getConn)
            Dim lstProductoIds = lstStk.Select(Function(x) x.producto_id).Distinct.ToList
            ' Product ids come from both the stock items and the direct product lines. Example:
            ' stock item to product 10 plus direct lines for 10 and 12 gives [10, 12] after
            ' Distinct.
            lstProductoIds.AddRange(owner.lstFacturaLinea.FindAll(Function(x) Not x.producto_id = 0).Select(Function(x) x.producto_id).Distinct.ToList)
            lstProductoIds = lstProductoIds.Distinct.ToList
            Dim lstProd = producto.FillListByIds(lstProductoIds, owner.getConn, Nothing)
            Dim lstPc = producto_calculo.FillListByProductoIds(lstProductoIds, owner.getConn, 0, 0, Nothing, Date.MinValue, Nothing)
            For Each fact In owner.lstFactura
                fact.Proceso = lstProc.Find(Function(x) x.id = fact.proceso_id)

                ' Reattaches lines to their invoice by factura_id. anyError is reset per invoice.
                fact.lst_FacturaLinea = owner.lstFacturaLinea.FindAll(Function(x) x.factura_id = fact.id)
                Dim anyError = False
                For Each fline In fact.lst_FacturaLinea
                    ' With soloSinCosto set, only lines whose costo is 0 are recalculated;
                    ' otherwise every line is.
                    If (Not soloSinCosto OrElse fline.costo = 0) Then
                        Dim hasCosto = False
                        ' A stock item takes precedence over producto_id when both are set.
                        If fline.producto_stk_id > 0 Or fline.producto_id > 0 Then
                            Dim vProducto As producto
                            If fline.producto_stk_id > 0 Then
                                fline.Producto_stk = lstStk.Find(Function(x) x.id = fline.producto_stk_id)
                                fline.Producto_stk.Producto = lstProd.Find(Function(x) x.id = fline.Producto_stk.producto_id)
                                vProducto = fline.Producto_stk.Producto
                            ElseIf fline.producto_id > 0 Then
                                fline.Producto = lstProd.Find(Function(x) x.id = fline.producto_id)
                                vProducto = fline.Producto
                            End If
                            Dim vlistaprecio_id = fact.vListaPrecio.id
                            ' An invoice with no price list (id 0) falls back to the configured
                            ' default list, but only while at least one active price list exists.
                            If vlistaprecio_id = 0 AndAlso ClsEnumerados.Instancia.lstListaPrecioActivas.Any Then
                                vlistaprecio_id = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
                            End If
                            ' Candidate calculations must match the invoice branch's company, the
                            ' product and the chosen price list.
                            Dim lstPcProd = lstPc.FindAll(Function(x) x.empresa_id = fline.Factura.Sucursal.empresa_id AndAlso x.producto_id = vProducto.id AndAlso x.lista_precio_id = vlistaprecio_id)
                            ' Current calculations are used only when the earliest of them is no
                            ' later than the process time. Otherwise costs come from history, and
                            ' the price list of the first historic row replaces the chosen one.
                            If lstPcProd.Any AndAlso lstPcProd.Min(Function(x) x.fechahora) <= fact.Proceso.fechahora Then
                                vProducto.lstProductoCalculo = lstPcProd
                            Else
                                vProducto.lstProductoCalculo = owner.getCostosHistoricos(vProducto, fact, vlistaprecio_id)
                                If vProducto.lstProductoCalculo.Any Then
                                    vlistaprecio_id = vProducto.lstProductoCalculo.First.lista_precio_id
                                End If
                            End If

                            vProducto.listaPrecioId = vlistaprecio_id
                            ' Gross cost is evaluated at the process timestamp, after
                            ' listaPrecioId is set, because vCostoBruto is called on the same
                            ' product.
                            Dim vCosto = vProducto.vCostoBruto(fact.Proceso.fechahora)
                            fline.costo = vCosto
                            hasCosto = True
                        ElseIf fline.orden_id > 0 Then
                            Dim vCosto = fline.Orden.v_costoTotal
                            If Not vCosto = 0 Then
                                fline.costo = vCosto
                            End If
                            hasCosto = True
                        End If

                        If hasCosto Then
                            ' Each line is committed in its own transaction, so a failure rolls
                            ' back only that line and the loop continues.
                            Call owner.IniciarTrn()
                            Try
                                fline.Update(owner.getConn, owner.gettrn)
                                owner.gettrn.Commit()
                                cantidadActualizadas += 1
                            Catch ex As Exception
                                owner.gettrn.Rollback()
                                lineasConError.Add(fline)
                                ' The invoice is recorded once, on its first failing line.
                                ' cantidadActualizadas counts only successful commits.
                                If Not anyError Then
                                    facturasConError.Add(fact)
                                End If

                                anyError = True
                            End Try
                        End If
                    End If
                Next
            Next
        End Sub
    End Class
    Friend NotInheritable Class FiltroLineaProducto
        Public facturaLinea As modEntities.factura_linea

        Friend Function CoincideStock(x As producto_stk) As Boolean
            Return x.id = facturaLinea.producto_stk_id
        End Function

        Friend Function CoincideProductoStock(x As producto) As Boolean
            ' Needs facturaLinea.Producto_stk to be loaded beforehand.
            Return x.id = facturaLinea.Producto_stk.producto_id
        End Function
        Friend Function CoincideProducto(x As producto) As Boolean
            Return x.id = facturaLinea.producto_id
        End Function
    End Class
    Friend NotInheritable Class FiltroProductoCalculo
        Public vProducto As modEntities.producto

        Public listaPrecioId As Integer
        Public filtroLinea As FiltroLineaProducto
        Friend Function Coincide(x As producto_calculo) As Boolean
            ' Same criteria as the inline filter in ActualizacionCostos.Ejecutar. filtroLinea must
            ' be set, and its line's Factura.Sucursal must be loaded.
            Return x.empresa_id = filtroLinea.facturaLinea.Factura.Sucursal.empresa_id AndAlso x.producto_id = vProducto.id AndAlso x.lista_precio_id = listaPrecioId
        End Function
    End Class


    Friend NotInheritable Class FiltroCalculoHistorico
        Public vFactura As modEntities.factura

        Public listaPrecioId As Integer
        Friend Function VigenteEnFecha(x As producto_calculo_historico) As Boolean
            ' A row applies when its start is unset (the type's default value) or earlier than the
            ' process time, and its fechahora is at or after the process time. Example: start
            ' unset and fechahora equal to the process time passes.
            Return (x.fecha_desde = dbCOLUMNS.getDefaultValue(x.fecha_desde.GetType) OrElse x.fecha_desde < vFactura.Proceso.fechahora) AndAlso x.fechahora >= vFactura.Proceso.fechahora
        End Function
        Friend Function EsCostoBrutoDeLista(x As producto_calculo_historico) As Boolean
            ' Under Option Compare Text the "COSTO BRUTO" type test ignores case.
            Return x.lista_precio_id = listaPrecioId AndAlso x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO"
        End Function
        Friend Function EsDeListaA(x As producto_calculo_historico) As Boolean
            Return x.lista_precio_id = listaPrecioId
        End Function
        Friend Function AnteriorAFecha(x As producto_calculo_historico) As Boolean
            ' Inclusive on both this test and PosteriorAFecha, so a row stamped exactly at the
            ' process time satisfies both.
            Return x.fechahora <= vFactura.Proceso.fechahora
        End Function
        Friend Function EsDeListaB(x As producto_calculo_historico) As Boolean
            Return x.lista_precio_id = listaPrecioId
        End Function
        Friend Function PosteriorAFecha(x As producto_calculo_historico) As Boolean
            Return x.fechahora >= vFactura.Proceso.fechahora
        End Function

        Public predicado1 As Predicate(Of producto_calculo_historico)
        Public predicado2 As Predicate(Of producto_calculo_historico)
        Public selector As Func(Of producto_calculo_historico, Boolean)
    End Class
    Friend NotInheritable Class FiltroInteresTarjeta
        Public grupoIva As bm(Of List(Of factura_linea), Decimal)

        Friend Function Coincide(x As factura_linea) As Boolean
            ' AndAlso short-circuits, so x.Servicio is read only for lines not marked "D" whose
            ' iva equals grupoIva.iva. ToUpper makes the Contains test case-insensitive, because
            ' String.Contains ignores Option Compare.
            Return Not x.EstadoFila = "D" AndAlso x.iva = grupoIva.iva AndAlso x.Servicio.tipo.ToUpper.Contains("INTERES TARJETA")
        End Function
        Public predicado As Predicate(Of factura_linea)
    End Class
    Friend NotInheritable Class FiltroRetencionSucursal
        Public vSucursal As modEntities.sucursal

        Friend Function Coincide(pr As pago_retencion) As Boolean
            ' A withholding belongs to the branch through its invoice or its receipt. Each AndAlso
            ' guards the navigation, but Or evaluates both groups.
            Return (pr.Pago.factura_id > 0 AndAlso pr.Pago.Factura.sucursal_id = vSucursal.id) Or (pr.Pago.recibo_id > 0 AndAlso pr.Pago.Recibo.sucursal_id = vSucursal.id)
        End Function
    End Class
    Friend NotInheritable Class LectorPropiedad
        Public propiedad As System.Reflection.PropertyInfo

        Friend Function LeerDecimal(x As Object) As Decimal
            ' Reads the property by reflection and converts it with CDec. A Nothing value becomes
            ' 0.
            Return CDec(propiedad.GetValue(x, Nothing))
        End Function
    End Class
    Friend NotInheritable Class IndiceLista
        Public lista As IList
        Friend Function Posicion(c As Object) As Integer
            ' One-based position. An item not in the list gives 0, because IndexOf returns -1.
            Return lista.IndexOf(c) + 1
        End Function
    End Class
    Friend NotInheritable Class FiltroProceso
        ''' <summary>
        ''' Typed Object, so each comparison with an id is resolved at run time.
        ''' </summary>
        Public procesoId As Object

        Friend Function FacturaDelProceso(x As factura) As Boolean
            Return x.proceso_id = procesoId
        End Function
        Friend Function EsProceso(x As modEntities.proceso) As Boolean
            Return x.id = procesoId
        End Function
        Friend Function AsientoDelProceso(x As modEntities.libro_diario) As Boolean
            Return x.proceso_id = procesoId
        End Function
    End Class
    Friend NotInheritable Class FiltroContrato
        Public vContrato As modEntities.contrato

        Friend Function FacturaDelContrato(x As factura) As Boolean
            ' IsNumeric is tested before CDbl, and AndAlso skips the conversion for text. Example:
            ' ticket_proforma "42" matches contract 42, while "A42" never matches.
            Return x.entidad_id = vContrato.cliente_id AndAlso IsNumeric(x.ticket_proforma) AndAlso CDbl(x.ticket_proforma) = vContrato.id
        End Function
        Friend Function EsContrato(x As contrato) As Boolean
            Return x.id = vContrato.id
        End Function


    End Class
    Friend NotInheritable Class FiltroPlanFinanciacion
        Public formaPago As forma_pago

        Friend Function Coincide(x As planes_financiacion) As Boolean
            ' Keeps the financing plans of formaPago.
            Return x.forma_pago_id = formaPago.id
        End Function
    End Class
    Partial Friend NotInheritable Class mm
        Public conciliado As Boolean
        Public comprobante As String
        ''' <summary>
        ''' Matches cash-box points of sale whose point of sale is active, has the wanted conciliado
        ''' flag and reports comprobante through hasAdicional("COMPROBANTE", ...).
        ''' </summary>
        Friend Function Coincide(cpv As caja_pto_vta) As Boolean
            Return cpv.Pto_vta.conciliado = conciliado AndAlso Not cpv.Pto_vta.v_Baja AndAlso
                                cpv.Pto_vta.hasAdicional("COMPROBANTE", comprobante)
        End Function
    End Class
End Class
