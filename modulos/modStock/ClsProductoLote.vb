Imports modEntities

''' <summary>Lotes de productos (producto_lote): vencimientos y depósito de cada lote.</summary>
Public Class ClsProductoLote
    Inherits ClsMain

    Public Property lstProductoLote As New List(Of producto_lote)

    ''' <summary>
    ''' Lote del producto en el depósito que vence primero, con stock y fuera de los excluidos. Sin ninguno devuelve el lote
    ''' por defecto (sin número), que toma toda la cantidad que falte.
    ''' </summary>
    Public Shared Function ObtenerUltimoLote(producto As producto, deposito As deposito, lstExcluidos As List(Of Integer), soloConStock As Boolean) As producto_lote
        Dim depId = If(deposito Is Nothing, 0, deposito.id)
        Dim lote = producto_lote.FillListWhere(Of producto_lote)(ClsVariablesSesion.Instancia.getConn, "producto_id = @p0 AND deposito_id = @p1" &
                        If(soloConStock, " AND cantidad > 0", "") & " ORDER BY vencimiento, id", producto.id, depId).
                        FirstOrDefault(Function(l) lstExcluidos Is Nothing OrElse Not lstExcluidos.Contains(l.id))
        If lote Is Nothing Then lote = New producto_lote With {.producto_id = producto.id, .deposito_id = depId, .nro_lote = 0}
        Return lote
    End Function

    ''' <summary>
    ''' Cambia el vencimiento de los lotes. Con una cantidad menor a la de un único lote, separa esa cantidad en un lote nuevo
    ''' con el nuevo vencimiento.
    ''' </summary>
    Public Sub ActualizarFechaVencimiento(lst As List(Of producto_lote), fecha As Date, cantidad As Decimal)
        For Each lote In lst
            If lst.Count = 1 AndAlso cantidad > 0 AndAlso cantidad < lote.cantidad Then
                Dim nuevo As producto_lote = lote.Clone
                nuevo.id = 0
                nuevo.cantidad = cantidad
                nuevo.vencimiento = fecha
                nuevo.Insert(getConn, gettrn)
                lote.cantidad -= cantidad
            Else
                lote.vencimiento = fecha
            End If
            lote.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Pasa los lotes (o la cantidad indicada de un único lote) al depósito, con el egreso y el ingreso de stock correspondientes.
    ''' </summary>
    Public Sub MoverProductoLote(lst As List(Of producto_lote), deposito_id As Integer, cantidad As Decimal)
        Dim egresos As New List(Of producto_cantidad)
        Dim ingresos As New List(Of producto_cantidad)
        For Each lote In lst
            Dim mover = If(lst.Count = 1 AndAlso cantidad > 0 AndAlso cantidad < lote.cantidad, cantidad, lote.cantidad)
            egresos.Add(New producto_cantidad With {.producto_id = lote.producto_id, .deposito_id = lote.deposito_id, .cantidad = mover})
            ingresos.Add(New producto_cantidad With {.producto_id = lote.producto_id, .deposito_id = deposito_id, .cantidad = mover})
            If mover < lote.cantidad Then
                Dim nuevo As producto_lote = lote.Clone
                nuevo.id = 0
                nuevo.cantidad = mover
                nuevo.deposito_id = deposito_id
                nuevo.Insert(getConn, gettrn)
                lote.cantidad -= mover
            Else
                lote.deposito_id = deposito_id
            End If
            lote.Update(getConn, gettrn)
        Next
        ClsProductoCantidad.ActualizarStock("EGRESO", "TRANSFERENCIA", True, egresos, Nothing)
        ClsProductoCantidad.ActualizarStock("INGRESO", "TRANSFERENCIA", True, ingresos, Nothing)
    End Sub
End Class
