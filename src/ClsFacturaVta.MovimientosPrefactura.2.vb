' Returns stock that a prefactura had reserved but its factura did not bill, moving it from the
' branch's reserved deposit back to each prefactura line's own deposit. Factura and Prefactura
' must both be set before tratarMovimientosPrefactura runs, since it compares their line lists by
' product. Plain products are gathered into a list and moved together through
' ClsProductoCantidad.ActualizarStock. Serialized items instead get one EGRESO and one INGRESO
' movimiento each, written with getConn and gettrn.
Imports modEntities
Imports modStock

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    Public Property Factura As modEntities.factura

    ''' <summary>
    ''' Holds the reserved quantities and deposits per line; its id is stamped on every movimiento
    ''' created below.
    ''' </summary>
    Public Property Prefactura As modEntities.prefactura

    Public Property Producto As modEntities.producto

    ''' <summary>
    ''' Each prefactura line is handled once. A plain product returns only the unbilled part of its
    ''' quantity, and a serialized item returns whole when it is not fully billed. Lines matching
    ''' neither branch are skipped.
    ''' </summary>
    Private Sub tratarMovimientosPrefactura()

        Dim _lstProdsCant As New List(Of producto_cantidad)

        ' The value is read per sucursal of the current session.
        Dim _Dep_reservados = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Sucursal, "VENTA")

        ' A value of 0 means the parameter is unset, and the method stops before any movement is
        ' written.
        If _Dep_reservados = 0 Then
            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
        End If

        For Each prelinea In Prefactura.lst_PrefacturaLinea
            If prelinea.producto_id > 0 AndAlso Not prelinea.Producto.es_producto_stk Then

                ' When no invoice line has this product with a nonzero quantity, the Else branch
                ' returns the full reserved quantity.
                If (Factura.lst_FacturaLinea.Exists(Function(l) l.producto_id = prelinea.producto_id AndAlso l.cantidad <> 0)) Then
                    '1. Calcula la cantidad de producto en factura
                    '2. Si la cantidad facturada es menor que la de prefactura, agregar a la lista de stock
                    If Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id = prelinea.producto_id).Sum(Function(l) l.cantidad) < prelinea.cantidad Then
                        Dim _cantFacturada = prelinea.cantidad
                        ' _cantFacturada actually holds the prefactura quantity, so the result is
                        ' reserved minus billed. For example, a prefactura of 10 with invoice
                        ' lines of 4 and 3 gives 10 - 7 = 3 returned. If billed equals or exceeds
                        ' the reservation, nothing is added.
                        Dim _cantEnStockReservados = _cantFacturada - (Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id = prelinea.producto_id).Sum(Function(l) l.cantidad))

                        Dim _ProdCant_stock As producto_cantidad = prelinea.ProductoCantidad.Clone
                        _ProdCant_stock.deposito_id = prelinea.deposito_id
                        _ProdCant_stock.cantidad = _cantEnStockReservados
                        ' Lines without a positive deposito_id are not returned to stock.
                        If prelinea.deposito_id > 0 Then _lstProdsCant.Add(_ProdCant_stock)

                    End If
                Else
                    Dim _ProdCant_stock As producto_cantidad = prelinea.ProductoCantidad.Clone
                    _ProdCant_stock.deposito_id = prelinea.deposito_id
                    If prelinea.deposito_id > 0 Then _lstProdsCant.Add(_ProdCant_stock)
                End If
            ElseIf prelinea.producto_stk_id > 0 AndAlso prelinea.Producto_stk.es_producto_stk Then
                ' Set when the item was not billed, or was billed for less than the prefactura
                ' quantity.
                Dim _regMovimientos As Boolean = False
                Dim _cantFacturadas As Decimal = 0

                ' Serialized items are matched to invoice lines by producto_stk_id.
                If (Factura.lst_FacturaLinea.Exists(Function(l) l.producto_stk_id = prelinea.producto_stk_id AndAlso l.cantidad <> 0)) Then
                    ' Partial billing still returns the whole item, because the movimientos below
                    ' record the item itself and carry no quantity.
                    If Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_stk_id = prelinea.producto_stk_id).Sum(Function(l) l.cantidad) < prelinea.cantidad Then
                        _regMovimientos = True
                    End If
                Else
                    _regMovimientos = True
                End If

                If _regMovimientos Then
                    ' Marks the item as unsold again before its movements are recorded.
                    prelinea.Producto_stk.vendido = False
                    prelinea.Producto_stk.Update(getConn, gettrn)

                    ' The first movement takes the item out of the reserved deposit. The second
                    ' puts it into the prefactura line's deposit, and both use the same FechaHora.
                    Dim _nvomov As New movimiento
                    _nvomov.fechahora = FechaHora
                    _nvomov.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("EGRESO", "EGRESO")
                    _nvomov.producto_stk_id = prelinea.Producto_stk.id
                    _nvomov.deposito_id = _Dep_reservados
                    _nvomov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    _nvomov.prefactura_id = Prefactura.id
                    _nvomov.propio = True
                    _nvomov.Insert(getConn, gettrn)

                    _nvomov = New movimiento
                    _nvomov.fechahora = FechaHora
                    _nvomov.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    _nvomov.producto_stk_id = prelinea.Producto_stk.id
                    _nvomov.deposito_id = prelinea.deposito_id
                    _nvomov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    _nvomov.prefactura_id = Prefactura.id
                    _nvomov.propio = True
                    _nvomov.Insert(getConn, gettrn)

                    ' Called on the second movimiento, after both inserts.
                    _nvomov.IncrementarSegundos(getConn, gettrn)

                End If
            End If
        Next

        ' Skipped when no plain product needs returning, so ActualizarStock is never called with
        ' an empty list.
        If _lstProdsCant.Any Then


            ' Mirrors each entry with the same product and quantity but the reserved deposit,
            ' feeding the egreso side. The ingreso side then uses the original entries with the
            ' line deposits.
            Dim _lstProdsCantReservados As New List(Of producto_cantidad)

            For Each _pc In _lstProdsCant
                _lstProdsCantReservados.Add(New producto_cantidad With {
                                     .producto_id = _pc.producto_id,
                                     .cantidad = _pc.cantidad,
                                     .deposito_id = _Dep_reservados
                                     })
            Next

            'Egreso de reservados
            ClsProductoCantidad.ActualizarStock(
                                "EGRESO",
                                "EGRESO",
                                False,
                                _lstProdsCantReservados,
                                Prefactura,
                                True,
                                0)

            'Ingreso a stock
            ClsProductoCantidad.ActualizarStock(
                                "INGRESO",
                                "INGRESO",
                                False,
                                _lstProdsCant,
                                Prefactura,
                                True,
                                0)
        End If

    End Sub

End Class
