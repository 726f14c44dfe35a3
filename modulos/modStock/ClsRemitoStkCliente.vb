Imports modEntities

''' <summary>Remitos directos a clientes: mercadería entregada antes de facturarla.</summary>
Public Class ClsRemitoStkCliente
    Inherits ClsMain

    Public Property Remito As remito
    Public Property lstRemito As New List(Of remito)

    ''' <summary>
    ''' Carga en lstRemito los remitos del cliente (entidad) en la sucursal, entre las fechas si se indican
    ''' (Nothing = sin límite). soloVigentes deja afuera los anulados; soloSinFacturar, los que no tienen líneas por facturar.
    ''' </summary>
    Public Sub CargarRemitosCliente(desde As Date, hasta As Date, entidad_id As Integer, sucursal_id As Integer,
                                    soloVigentes As Boolean, soloSinFacturar As Boolean, incluirProveedores As Boolean)
        Dim where = "entidad_id = @p0 AND (@p1 = 0 OR sucursal_id = @p1) AND (@p2 IS NULL OR fecha >= @p2) AND (@p3 IS NULL OR fecha <= @p3)" &
                    If(soloVigentes, " AND anulado = 0", "") & If(incluirProveedores, "", " AND proveedor_id = 0") & " ORDER BY fecha DESC, id DESC"
        Dim lst = remito.FillListWhere(Of remito)(getConn, where, entidad_id, sucursal_id,
                                                  If(desde = Date.MinValue, CObj(DBNull.Value), desde), If(hasta = Date.MinValue, CObj(DBNull.Value), hasta))
        lstRemito = lst.FindAll(Function(r) Not soloSinFacturar OrElse r.vTieneLineasSinFacturar)
    End Sub

    ''' <summary>
    ''' Anula las líneas del remito: con reingresarStock la mercadería vuelve a su depósito; con anularRemitoSinLineas el
    ''' remito queda anulado cuando ya no le quedan líneas vigentes. Trabaja en la transacción de la sesión.
    ''' </summary>
    Public Sub AnularLineasRemitoCliente(lineas As List(Of remito_linea), Optional reingresarStock As Boolean = True, Optional anularRemitoSinLineas As Boolean = True)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim trn = ClsVariablesSesion.Instancia.getTrn
        Dim aAnular = lineas.FindAll(Function(l) Not l.vEstaAnulada)
        For Each rl In aAnular
            rl.anulada = FechaHora
            rl.Update(conn, trn)
        Next
        If reingresarStock Then
            Dim lst = aAnular.Where(Function(l) l.producto_id > 0).Select(Function(l) New producto_cantidad With {
                .producto_id = l.producto_id, .deposito_id = l.deposito_id, .cantidad = l.cantidad}).ToList
            ClsProductoCantidad.ActualizarStock("INGRESO", "ANULACION REMITO", False, lst, Remito)
        End If
        If anularRemitoSinLineas AndAlso Remito IsNot Nothing Then
            Remito.lst_RemitoLinea = Nothing
            If Remito.lst_RemitoLinea.All(Function(l) l.vEstaAnulada) Then
                Remito.anulado = 1
                Remito.Update(conn, trn)
            End If
        End If
    End Sub
End Class
