Imports modEntities

''' <summary>Respuesta de Mercado Pago sobre una orden de pago QR.</summary>
Public Class mercadopago_responseJson
    Public Property Id As String
    Public Property Status As String
    Public Property external_reference As String
    Public Property total_amount As Decimal
End Class

''' <summary>Cobro con QR de Mercado Pago (dirección en el parámetro "URL MERCADOPAGO").</summary>
Public Class mp_pago

    Private Shared Function Url() As String
        Return ClsRest.Url("URL MERCADOPAGO", "Dirección de la API de órdenes QR de Mercado Pago.")
    End Function

    ''' <summary>
    ''' Crea la orden QR por el importe y espera a que el cliente la pague, hasta los segundos del parámetro
    ''' "MERCADOPAGO SEGUNDOS ESPERA". Devuelve el último estado; un error queda en msjError.
    ''' </summary>
    Public Shared Function GenerarOrdenPago(fac As factura, importe As Decimal, ByRef msjError As String) As mercadopago_responseJson
        Try
            Dim url = mp_pago.Url()
            Dim r = ClsRest.Pedir(Of mercadopago_responseJson)("POST", url & "/orders",
                        New With {.external_reference = fac.v_PrefijoTipoNro, .total_amount = importe, .title = $"{fac.tipo_factura} {fac.v_PrefijoTipoNro}"})
            Dim espera = CInt(Val(parametro.GetValor("MERCADOPAGO SEGUNDOS ESPERA", "60", "Segundos que se espera el pago de una orden QR de Mercado Pago.", ClsEnumerados.Acceso.Administrador, "WEB")))
            Dim limite = Date.Now.AddSeconds(espera)
            While r.Status = "pending" AndAlso Date.Now < limite
                Threading.Thread.Sleep(500)
                Application.DoEvents()
                r = ClsRest.Pedir(Of mercadopago_responseJson)("GET", $"{url}/orders/{r.Id}")
            End While
            Return r
        Catch ex As Exception
            msjError &= ex.Message
            Return New mercadopago_responseJson
        End Try
    End Function

    ''' <summary>Devuelve al cliente el pago aprobado de la orden.</summary>
    Public Shared Sub DevolverPago(pago As mercadopago_responseJson, Optional motivo As String = "")
        Dim r = ClsRest.Pedir(Of mercadopago_responseJson)("POST", $"{Url()}/orders/{pago.Id}/refund", New With {.reason = motivo})
        pago.Status = r.Status
    End Sub
End Class
