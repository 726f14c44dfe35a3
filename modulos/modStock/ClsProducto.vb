Imports modEntities

''' <summary>Productos de stock: la baja de los productos clon que quedan sin su promoción.</summary>
Public Class ClsProducto
    Inherits ClsMain

    ''' <summary>Da de baja, en una transacción, el producto de cada línea quitada cuando es un clon.</summary>
    Public Sub ProcesarBajaPromoProductosClones(lstLineas As List(Of promocion_linea))
        Call IniciarTrn()
        Try
            For Each lin In lstLineas
                Dim prod = lin.Producto
                If prod IsNot Nothing AndAlso prod.id > 0 AndAlso prod.vEsProductoClon AndAlso Not prod.vDadoDeBajo Then
                    prod.fecha_baja = ClsVariablesSesion.Instancia.FechaHora
                    prod.Update(getConn, gettrn)
                End If
            Next
            Call gettrn.Commit()
        Catch
            Call gettrn.Rollback()
            Throw
        End Try
    End Sub
End Class
