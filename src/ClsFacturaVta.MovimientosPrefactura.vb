' Returns prefactura stock that the current invoice does not cover from the branch's reserved
' deposit to each line's own deposit. tratarMovimientosPrefactura checks every prefactura line
' against the matching invoice lines. Bulk products are collected into a list and moved together
' at the end through two ActualizarStock calls. Serialized items get an egress and an ingress
' movement row written right away. Row writes for serialized items pass getConn and gettrn.
Imports modEntities


Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Movimientos"

    Private Sub tratarMovimientosPrefactura()

        ' The value is read per branch and defaults to "0". Zero counts as unset, so the method
        ' stops before any stock is moved.
        Dim depositoReservados = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.",
                                  ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Interno, "VENTA")
        If depositoReservados = 0 Then
            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
        End If

        Dim nuevosProductosCantidad As New List(Of producto_cantidad)
        For Each pLin In Prefactura.lst_PrefacturaLinea
            ' For bulk products, an invoice line matches when it has the same product and deposit
            ' and no serialized item.
            If pLin.producto_id > 0 AndAlso pLin.Producto.es_producto_stk = False Then
                If Factura.lst_FacturaLinea.Exists(Function(l) l.producto_id = pLin.producto_id AndAlso l.producto_stk_id = 0 AndAlso l.deposito_id = pLin.deposito_id) Then
                    ' Only the shortfall is returned. A prefactura line of 10 against matching
                    ' invoice lines totalling 6 gives cant = 4. Totals of 10 or more move nothing.
                    If Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id = pLin.producto_id AndAlso l.producto_stk_id = 0 AndAlso l.deposito_id = pLin.deposito_id).Sum(Function(l) l.cantidad) < pLin.cantidad Then
                        Dim cant = pLin.cantidad - Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id = pLin.producto_id AndAlso l.producto_stk_id = 0 AndAlso l.deposito_id = pLin.deposito_id).Sum(Function(l) l.cantidad)
                        Dim pc = pLin.ProductoCantidad.Clone
                        pc.deposito_id = pLin.deposito_id
                        pc.cantidad = cant
                        ' Lines without a deposit are not queued, because there is no destination
                        ' to return the stock to.
                        If pLin.deposito_id > 0 Then
                            nuevosProductosCantidad.Add(pc)
                        End If
                    End If
                Else
                    ' With no matching invoice line, the cloned quantity is queued as it stands,
                    ' only retargeted to the line's deposit.
                    Dim pc = pLin.ProductoCantidad.Clone
                    pc.deposito_id = pLin.deposito_id
                    If pLin.deposito_id > 0 Then
                        nuevosProductosCantidad.Add(pc)
                    End If
                End If
            ElseIf pLin.producto_stk_id > 0 AndAlso pLin.Producto_stk.es_producto_stk Then
                Dim is_new As Boolean = False
                If Factura.lst_FacturaLinea.Exists(Function(l) l.producto_id = pLin.producto_id AndAlso l.producto_stk_id = pLin.producto_stk_id) Then
                    If Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id = pLin.producto_id AndAlso l.producto_stk_id = pLin.producto_stk_id).Sum(Function(l) l.cantidad) < pLin.cantidad Then
                        is_new = True
                    End If
                Else
                    is_new = True
                End If
                If is_new Then
                    ' The item is flagged as not sold and saved before its movement pair is
                    ' written.
                    pLin.Producto_stk.vendido = False
                    pLin.Producto_stk.Update(getConn, gettrn)

                    ' The egress leaves the reserved deposit and the ingress enters the line's
                    ' deposit. Both carry the same FechaHora, the current user and the prefactura
                    ' id.
                    Dim m As New movimiento With {.fechahora = FechaHora,
                                                  .movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO"),
                                                  .producto_stk_id = pLin.Producto_stk.id,
                                                  .deposito_id = depositoReservados,
                                                  .usuario_id = ClsVariablesSesion.Instancia.Usuario.id,
                                                  .prefactura_id = Prefactura.id,
                                                  .propio = True}
                    m.Insert(getConn, gettrn)
                    Dim m_e As New movimiento With {.fechahora = FechaHora,
                                                    .movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO"),
                                                    .producto_stk_id = pLin.Producto_stk.id,
                                                    .deposito_id = pLin.deposito_id,
                                                    .usuario_id = ClsVariablesSesion.Instancia.Usuario.id,
                                                    .prefactura_id = Prefactura.id,
                                                    .propio = True}
                    m_e.Insert(getConn, gettrn)
                    m_e.IncrementarSegundos(getConn, gettrn)
                End If
            End If
        Next
        If nuevosProductosCantidad.Any Then
            ' Each queued entry gets a mirror entry with the same product and quantity, but with
            ' the reserved deposit as its source.
            Dim pcSal As New List(Of producto_cantidad)
            For Each pc In nuevosProductosCantidad
                pcSal.Add(New producto_cantidad With {.producto_id = pc.producto_id,
                                                      .cantidad = pc.cantidad,
                                                      .deposito_id = depositoReservados})
            Next
            ' The egress from the reserved deposit is applied first, then the ingress of the same
            ' quantities into each line's deposit. Both calls pass the prefactura as the linked
            ' document.
            modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "EGRESO", False, pcSal, Prefactura, True, 0)

            modStock.ClsProductoCantidad.ActualizarStock("INGRESO", "INGRESO", False, nuevosProductosCantidad, Prefactura, True, 0)
        End If


    End Sub

#End Region

End Class
