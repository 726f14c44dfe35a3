Imports modEntities

''' <summary>Remitos: entregas de mercadería de una orden de entrega o a un proveedor.</summary>
Public Class ClsRemito
    Inherits ClsMain

    Public Property Remito As remito
    Public Property Proveedor As proveedor

    ''' <summary>
    ''' Anula el remito y sus líneas. Con reingresarStock la mercadería que salió con cada línea vuelve a su depósito.
    ''' Con usaTrnSesion trabaja en la transacción de la sesión; si no, abre y confirma la suya.
    ''' </summary>
    Public Sub AnularRemito(reingresarStock As Boolean, usaTrnSesion As Boolean)
        If Not usaTrnSesion Then IniciarTrn()
        Try
            Dim conn = ClsVariablesSesion.Instancia.getConn
            Dim trn = ClsVariablesSesion.Instancia.getTrn
            Dim lineas = Remito.lst_RemitoLinea.FindAll(Function(l) Not l.vEstaAnulada)
            For Each rl In lineas
                rl.anulada = FechaHora
                rl.Update(conn, trn)
            Next
            If reingresarStock Then
                Dim lst = lineas.Where(Function(l) l.producto_id > 0).Select(Function(l) New producto_cantidad With {
                    .producto_id = l.producto_id, .deposito_id = l.deposito_id, .cantidad = l.cantidad}).ToList
                ClsProductoCantidad.ActualizarStock("INGRESO", "ANULACION REMITO", False, lst, Remito)
            End If
            Remito.anulado = 1
            Remito.Update(conn, trn)
            If Not usaTrnSesion Then gettrn.Commit()
        Catch
            If Not usaTrnSesion Then gettrn.Rollback()
            Throw
        End Try
    End Sub
End Class
