Imports modEntities

''' <summary>Cobranzas a clientes.</summary>
Partial Public Class ClsCobranzas
    Inherits ClsMain

    ''' <summary>Texto que queda en el log de la operación.</summary>
    Public Property descripcionLog As String = ""

    ''' <summary>
    ''' Genera la orden de pago al proveedor dueño de la cuenta a la que el cliente transfirió (transferencia
    ''' cruzada) y la vincula al pago en cuenta. Corre en la transacción en curso.
    ''' </summary>
    Public Sub GenerarOrdenPagoProveedor(ByRef PagoCliente As pago, ByRef Factura As factura, recibo As recibo)
        Dim op As New orden_pago
        With op
            .fecha = FechaHora
            .importe = PagoCliente.importe
            .proveedor_id = PagoCliente.PagoCuenta.Banco_sucursal_cuenta.proveedor_id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .proceso_id = PagoCliente.proceso_id
            .observaciones = "Transferencia cruzada del cliente" & If(Factura IsNot Nothing, " - factura " & Factura.nro_factura, "") &
                             If(recibo IsNot Nothing, " - recibo " & recibo.nro_recibo, "")
            .Insert(getConn, gettrn)
        End With
        PagoCliente.PagoCuenta.OrdenPago = op
        PagoCliente.PagoCuenta.orden_pago_id = op.id
        If PagoCliente.PagoCuenta.id <> 0 Then PagoCliente.PagoCuenta.Update(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Cancela como incobrable toda la deuda del cliente: un recibo conciliado por el saldo, con un pago de la
    ''' forma de pago INCOBRABLE, sin movimiento de caja. Devuelve False con el motivo en mError si no puede.
    ''' </summary>
    Public Function CancelarDeudaPorBaja(cli As cliente, ByRef mError As String) As Boolean
        Dim saldo = Math.Round(cli.Saldo(Date.MaxValue, Nothing, Nothing, Date.MinValue), 2)
        If saldo <= 0 Then Return True
        Dim fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.tipo.ToUpper = "INCOBRABLE")
        If fp Is Nothing Then
            mError = "Falta la forma de pago de tipo INCOBRABLE."
            Return False
        End If
        IniciarTrn()
        Try
            Dim rec As New recibo
            With rec
                .cliente_id = cli.id
                .fecha = FechaHora
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .conciliado = True
                .observaciones = descripcionLog
                .Insert(getConn, gettrn)
            End With
            Dim p As New pago With {.recibo_id = rec.id, .forma_pago_id = fp.id, .importe = saldo}
            p.Insert(getConn, gettrn)
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            mError = ex.Message
            Return False
        End Try
    End Function
End Class
