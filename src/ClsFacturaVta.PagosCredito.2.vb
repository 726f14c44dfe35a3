Option Compare Text

Imports modEntities

Imports System.Math

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


#Region "Actualizar Pagos Credito"
    ''' <summary>
    ''' En la estructura original se dejaba un pago modelo de CtaCte que se va llenando o vaciando en las prefacturas. 
    ''' Al momento de impactar la factura, el pago se insertaba junto con la factura y de ahí se generaba la cta_cte.
    ''' De esta manera, al momento del pago se insertaba los libros diarios y era más facil identificar donde poner el descuento.
    ''' Pero ahí veo un problema con las impresiones de las facturas y demás: La ctacte no está accesible ya que se borró, solo estaba con el factura.
    ''' Ahora buscan el detalle del importe adeudado y demás en la cta cte directamente.
    ''' Propongo insertar desde que se crea el pago de CTACTE, un pago que sea "modelo" y le coloco relacion con entidad = id=0. Luego se genera una cta cte de MODELO, y si se edita se edita esa. Al momento de impactar, se setea la FACTURA que aun no existe y la ENTIDAD. Y Se inserta.
    ''' Entonces la Factura estara conviviendo con el pago y la cta_cte, aunque los detalles de ctacte de lso productos (de tipo descuento de ctacte por ej) los defiero a cuando se haga el pago:
    ''' Por ahora lo que se generara es los pagos de ctacte por cada uno con un porcentaje calculado de acuerdo al importe adeudado. (asi figura en la vista de cuentas)
    ''' </summary>
    ''' <param name="dejarCtaCte">Si se deja la ctacte se ponen a 0 los pagos y se mantiene la ctacte. Sino se deja anticipo o saldo a favor si lo hay.</param>
    ''' <remarks></remarks>
    Public Sub ActualizarPagosCredito(ByVal dejarCtaCte As Boolean, Optional ByVal LimpiarPagos As Boolean = True)
        Dim lst_Pagos As New List(Of pago)
        With Factura
            ' The old payments are copied before the list is cleared, because everything below
            ' rebuilds from this copy. The list is emptied for every invoice type, but only credit
            ' notes get payments added back.
            lst_Pagos = .lst_Pago.Select(Function(p) p).ToList
            .lst_Pago.Clear()

            If .tipo_factura.ToUpper.Trim = "NOTA DE CREDITO" Then
                If dejarCtaCte Then 'Se devuelve la ctacte SI SOLO SI hay una ctacte con el saldo total de la factura del cliente original.

                    Dim FormaPagoModelo As pago
                    'Ver si hay un pago con CtaCte
                    Dim lst_PagosCtacte As List(Of pago) = lst_Pagos.FindAll(Function(x) x.EstadoFila <> "D" And x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
                    ' The on-account credit is returned only when the invoice has exactly one
                    ' active CTA CTE payment. With none or several, nothing is returned.
                    If lst_PagosCtacte.Count = 1 Then
                        FormaPagoModelo = lst_PagosCtacte.First

                        'Si hay pagos ctacte
                        'verificar si hay pago con ctacte en la nota de credito
                        If FacturaDeNota.lst_Pago.Exists(Function(x) x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE") Then

                            'Obtener los libros diarios con IMPORTE NO INICIAL
                            Dim lst_ld_ctacte As List(Of libro_diario) = libro_diario.FillListByCuotasCliente(getConn, .entidad_id, Nothing, True, .vNroComprobanteContable, Nothing, .conciliado, Nothing, Nothing, 0, False, True)
                            ' The parameter defaults to "1". Any other value drops entries posted
                            ' to the financing plans' interest accounts from the amount to return.
                            If "1" <> parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.SISTEMA, "CONTABLE,VENTA") Then
                                'Quitar los libros diarios de intereses cuando se anula una nc, porque se repiten
                                Dim lst_CuentasInteres As List(Of Integer) = ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.cuenta_interes_id > 0).Select(Function(x) x.cuenta_interes_id).ToList
                                lst_ld_ctacte = lst_ld_ctacte.FindAll(Function(x) Not lst_CuentasInteres.Contains(x.cuenta_id))
                            End If

                            ' The total returned is the sum of the creditor amounts of the
                            ' customer's on-account entries for this voucher.
                            Dim ImporteNC As Decimal = lst_ld_ctacte.Sum(Function(x) x.v_ImporteAcreedor)

                            'Obtener a cuanto asciende el descuento de ctacte el producto original
                            ' Elegir aquí el que coincida la cantidad (original) o el más prximo
                            Dim SubtotalCredito As Decimal = FacturaDeNota.lst_FacturaLinea.FindAll(Function(x) x.cantidad = x.v_CantidadRemanente).Sum(Function(x) (x.vAdicImporteFinanciado / x.cantidad) * x.v_CantidadRemanente)
                            '* -1 Porque en las NC se pone negativo


                            SubtotalCredito = SubtotalCredito * -1D
                            ' Active taxes of the original invoice are added, with the same sign
                            ' flip as the lines.
                            SubtotalCredito += FacturaDeNota.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.vAdicImporteFinanciado) * -1D

                            Dim SubtotalesNC As Decimal = 0
                            Dim lst_Facturas_Pagadas As New List(Of factura)
                            For Each linea As factura_linea In FacturaDeNota.lst_FacturaLinea.Where(Function(x) x.lst_CredDeb.Any).ToList
                                For Each cd As cred_deb In linea.lst_CredDeb
                                    ' Each paid invoice is counted once, compared by reference, so
                                    ' its taxes are not subtracted twice.
                                    If Not lst_Facturas_Pagadas.Exists(Function(y) y Is cd.Cred_Deb_Linea.Factura) Then
                                        lst_Facturas_Pagadas.Add(cd.Cred_Deb_Linea.Factura)
                                    End If
                                Next
                            Next
                            SubtotalesNC = lst_Facturas_Pagadas.Sum(Function(x) x.lst_FacturaImpuesto.Sum(Function(i) i.vAdicImporteFinanciado))
                            SubtotalCredito -= SubtotalesNC

                            'Repartir el importe de NC en las formas de pago del DEBITO (factura original que aun puede tener pago de ctacte)

                            'Distribuir de acuerdo al subtotal de cada producto
                            FormaPagoModelo.importe = 0 'Resetear el valor  'Colocar el porcentaje del aporte sobre el subtotal de credito original
                            For Each Df In .lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
                                ' Guards the divisions below against a zero subtotal. With zero,
                                ' the model payment stays at 0 and is not added.
                                If SubtotalCredito <> 0 Then
                                    Dim Porcentaje As Decimal = 0
                                    ' Only the first original line with the same v_Imp_Tipo_ID is
                                    ' used.
                                    Dim findFacturaLinea As factura_linea = FacturaDeNota.lst_FacturaLinea.Find(Function(x) x.v_Imp_Tipo_ID = Df.v_Imp_Tipo_ID)
                                    If findFacturaLinea IsNot Nothing Then
                                        ' The original line's per-unit financed amount times this
                                        ' line's quantity, divided by the negative subtotal and
                                        ' flipped back to positive. Example: 300 financed over 3
                                        ' units, 1 unit returned, SubtotalCredito -300, ImporteNC
                                        ' 900 gives 0.333 and returns 300.
                                        Porcentaje = ((((findFacturaLinea.vAdicImporteFinanciado / findFacturaLinea.cantidad) * Df.cantidad) / SubtotalCredito) * -1D)
                                    Else
                                        ' With no matching original line, the line's own amount is
                                        ' used and its sign is not flipped.
                                        Porcentaje = Df.vAdicImporteFinanciado / SubtotalCredito
                                    End If
                                    FormaPagoModelo.importe += ImporteNC * Porcentaje
                                End If
                            Next

                            For Each i In .lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                                If SubtotalCredito <> 0 Then
                                    Dim Porcentaje As Decimal = i.vAdicImporteFinanciado / SubtotalCredito
                                    FormaPagoModelo.importe += ImporteNC * Porcentaje
                                End If
                            Next

                        End If

                        ' If the original invoice had no CTA CTE payment, the reset above never
                        ' runs, so the model payment is added back with its previous amount.
                        If FormaPagoModelo.importe <> 0 Then
                            .lst_Pago.Add(FormaPagoModelo)
                        End If

                    End If

                End If

                ' At this point the list holds at most the model CTA CTE payment.
                Dim TotalPagosAnteriores As Decimal = .lst_Pago.Sum(Function(x) x.v_total)

                ' Previous payments that apply to clients are kept, except ANTICIPO and CTA CTE,
                ' which were rebuilt above.
                If Not LimpiarPagos Then 'Agregando los pagos en Efectivo, Cheques y Tarjetas
                    'Actualizar los pagos anteriores con el resto adeudado
                    Dim pagos_anteriores As List(Of pago) = lst_Pagos.FindAll(Function(x) x.Forma_pago.tipo.Trim.ToUpper <> "ANTICIPO" _
                                                                               AndAlso x.Forma_pago.tipo.Trim.ToUpper <> "CTA CTE" _
                                                                               And x.Forma_pago.aplicable.Trim.ToUpper.Contains("CLIENTE"))


                    TotalPagosAnteriores += pagos_anteriores.Sum(Function(x) x.v_total)

                    .lst_Pago.AddRange(pagos_anteriores)
                End If

                Dim totalFactura As Decimal = .v_TotalFactura
                Dim saldoApagar As Decimal = (totalFactura - TotalPagosAnteriores)

                Dim FP_CtaCte As pago = .lst_Pago.Find(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
                If FP_CtaCte IsNot Nothing Then 'Si queda saldo, se analiza si se aplica o no redondeo. Cuanto menor sea el credito cta cte, mayor sera el redondeo:
                    ' The tolerance is one cent per active line and tax, plus one cent. It absorbs
                    ' rounding from the proportional split. Example: 3 lines and 1 tax allow up to
                    ' 0.05 to be moved into the CTA CTE payment.
                    Dim Variacion_Plus As Decimal = (.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Count + .lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D").Count + 1) * 0.01D
                    If Abs(saldoApagar) <= Variacion_Plus Then
                        FP_CtaCte.importe += saldoApagar
                        saldoApagar = 0
                    End If
                End If


                Dim esConsumidorFinal As Boolean = False
                ' An entity id of 0 never counts as the final consumer.
                If Me.Factura.entidad_id <> 0 AndAlso Me.Factura.entidad_id = cfg_Configuracion.Param_ID_CLIENTE_CONSUMIDOR_FINAL Then esConsumidorFinal = True

                Dim fP As New forma_pago

                ' A configured default payment method wins. Otherwise the final consumer gets
                ' EFECTIVO and any other customer gets ANTICIPO.
                If cfg_Configuracion.Param_FORMA_PAGO_DEFECTO_NOTA_CREDITO <> 0 Then
                    fP = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = cfg_Configuracion.Param_FORMA_PAGO_DEFECTO_NOTA_CREDITO)
                Else
                    fP = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper.Trim = If(esConsumidorFinal, "EFECTIVO", "ANTICIPO"))
                End If


                ' Only the comparison is rounded to 2 decimals; the stored amount is the unrounded
                ' remainder. If no payment method is found, the remainder is left without a
                ' payment.
                If Round(saldoApagar, 2, MidpointRounding.AwayFromZero) <> 0 And fP IsNot Nothing Then
                    Dim nPago As New pago
                    nPago.forma_pago_id = fP.id
                    nPago.importe = saldoApagar
                    ' A CTA CTE default is set to a single installment due today.
                    If nPago.Forma_pago.tipo = "CTA CTE" Then
                        nPago.PagoCtaCte.cuotas = 1
                        nPago.PagoCtaCte.vencimiento = ClsVariablesSesion.Instancia.FechaHoy
                    End If
                    nPago.Factura = Me.Factura
                    .lst_Pago.Add(nPago)
                End If
            End If

        End With
    End Sub
#End Region


    ''' <summary>
    ''' Takes replacement units in list order, one per line with a stock unit. The counts must match
    ''' exactly, or an exception is thrown. Earlier lines are already written through the session
    ''' transaction by then.
    ''' </summary>
    Public Shared Sub PersistirCambioProductoStkFactura(ByVal lstFL As List(Of factura_linea), ByVal lstPSnuevos As List(Of producto_stk))
        'Con la factura anulada
        For Each fl As factura_linea In lstFL
            If fl.producto_stk_id > 0 Then
                If lstPSnuevos.Count = 0 Then Throw New Exception("Los productos para reemplazo no fueron suficientes.")
                'Reemplazar producto_stk viejo por el nuevo.
                'El lstPSnuevos tendra la misma cantidad que el lstFL

                Dim PS As producto_stk = lstPSnuevos.First
                ' The log is built before the swap so it records both the old and the new id.
                Dim log_1 As New log("CAMBIO DE ID PRODUCTO EN FACTURA",
                                  "factura_linea",
                                  fl.Factura.v_PrefijoTipoNro & ". Se cambió la unidad de stock ID=" & fl.producto_stk_id & " por el ID=" & PS.id & ". Producto: " & PS.Producto.vCodDesc & ".")
                log_1.setAdicional("id", CStr(fl.id))

                'Borrar el movimiento vendido del producto_stk anterior (el que se va a reemplazar) - Activar el stock y la venta
                For Each m As movimiento In fl.Factura.lst_movimiento.FindAll(Function(x) x.producto_stk_id = fl.producto_stk_id)
                    m.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Next
                ' The old unit's movements are removed from both the invoice and its last
                ' pre-invoice.
                For Each m As movimiento In fl.Factura.vUltimaPrefactura.lstMovimiento.FindAll(Function(x) x.producto_stk_id = fl.producto_stk_id)
                    m.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Next
                ' The old unit is released before the line is pointed at the new one. After that,
                ' fl.Producto_stk is the new unit.
                fl.Producto_stk.vendido = False
                fl.Producto_stk.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                fl.Producto_stk = PS
                fl.producto_stk_id = PS.id
                fl.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                PS.vendido = True
                PS.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                '*****************************************************************************************************************
                Dim mEgreso As New movimiento
                mEgreso.fechahora = FechaHora
                mEgreso.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("VENTA", "EGRESO")
                mEgreso.producto_stk_id = PS.id
                mEgreso.deposito_id = PS.v_deposito_id
                mEgreso.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                mEgreso.factura_id = fl.factura_id
                mEgreso.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                '*****************************************************************************************************************

                lstPSnuevos.Remove(PS)
            End If
        Next
        If lstPSnuevos.Count > 0 Then Throw New Exception("Se indicaron más productos de reemplazo que los que se debían reemplazar.")
    End Sub


End Class
