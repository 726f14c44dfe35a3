Imports modEntities
Imports modWebServices.ent_zalritix

''' <summary>Cliente de la API de la tienda web (dirección en el parámetro "URL API ZALRITIX").</summary>
Public Class api_zalritix

    ''' <summary>
    ''' Every request in this class puts this address in front of its path, so changing the
    ''' parameter points all of them at a different server.
    ''' </summary>
    Friend Shared Function Url() As String
        Return ClsRest.Url("URL API ZALRITIX", "Dirección de la API de la tienda web (órdenes, usuarios, delicoins y cupones).")
    End Function

    ''' <summary>
    ''' Unlike the Send methods, the get and set calls here catch nothing, so a failed request
    ''' reaches the caller as an exception.
    ''' </summary>
    Public Shared Function getOrders(estado As String, desde As Date, hasta As Date) As List(Of order)
        ' The start date is sent without a time and the end date gets T23:59:59, so orders placed
        ' at any hour of the last day are included; only the status needs escaping.
        Return ClsRest.Pedir(Of List(Of order))("GET", $"{Url()}/orders?status={Uri.EscapeDataString(estado)}&from={desde:yyyy-MM-dd}&to={hasta:yyyy-MM-dd}T23:59:59")
    End Function

    Public Shared Function getOrder(id As Integer) As order
        Return ClsRest.Pedir(Of order)("GET", $"{Url()}/orders/{id}")
    End Function

    Public Shared Sub setOrderStatus(id As Integer, estado As String, nroComprobante As String)
        ' The anonymous type's property names, status and invoiceNumber, become the field names of
        ' the request body.
        ClsRest.Pedir("PUT", $"{Url()}/orders/{id}/status", New With {.status = estado, .invoiceNumber = nroComprobante})
    End Sub

    Public Shared Function getUser(id As Integer) As User
        Return ClsRest.Pedir(Of User)("GET", $"{Url()}/users/{id}")
    End Function

    Public Shared Function getElvafenOrderId(orderId As Integer) As elvafen
        Return ClsRest.Pedir(Of elvafen)("GET", $"{Url()}/orders/{orderId}/elvafen")
    End Function

    Public Shared Function getDelicoinsOrderId(orderId As Integer) As delicoins
        Return ClsRest.Pedir(Of delicoins)("GET", $"{Url()}/orders/{orderId}/delicoins")
    End Function

    ''' <summary>Suma (o resta, si es negativo) los puntos al usuario. Un error se agrega a strErrores.</summary>
    Public Shared Sub SendDelicoinUser(movimiento As elvafen, ByRef strErrores As String)
        ' The amount goes out under the field name delicoins, so both overloads post the same
        ' shape to the same route.
        Enviar($"/users/{movimiento.userId}/delicoins", New With {movimiento.userId, .delicoins = movimiento.elvafen, movimiento.descripcion, movimiento.habilitado}, strErrores)
    End Sub

    Public Shared Sub SendDelicoinUser(movimiento As delicoins, ByRef strErrores As String)
        Enviar($"/users/{movimiento.userId}/delicoins", New With {movimiento.userId, movimiento.delicoins, movimiento.descripcion, movimiento.habilitado}, strErrores)
    End Sub

    ''' <summary>Publica el cupón de la línea como regla de carrito, para los clientes de la promoción que tienen usuario web.</summary>
    Public Shared Sub SendCartRule(linea As promocion_linea, ByRef strError As String)
        Dim regla As New cartRule With {.code = linea.codigo, .description = linea.Promocion.descripcion, .discount = linea.descuento, .type = linea.tipo,
                                        .fromDate = linea.Promocion.fecha_inicio, .toDate = linea.Promocion.fecha_fin}
        ' Only promotion lines with the same code whose entity has a web id count, and a repeated
        ' id appears once; with no such entity the rule is still sent, with an empty user list.
        regla.users = linea.Promocion.lstPromocionLinea.Where(Function(x) x.codigo = linea.codigo AndAlso x.entidad_id > 0 AndAlso x.Entidad.id_web > 0).Select(Function(x) CInt(x.Entidad.id_web)).Distinct.ToList
        Enviar("/cartrules", regla, strError)
    End Sub

    ''' <summary>
    ''' Failures are added to strErrores as text instead of being thrown, so callers learn of them
    ''' only by checking that string.
    ''' </summary>
    Private Shared Sub Enviar(ruta As String, cuerpo As Object, ByRef strErrores As String)
        Try
            ClsRest.Pedir("POST", Url() & ruta, cuerpo)
        Catch ex As Exception
            ' The line break after each message keeps several failures readable when they pile up
            ' in the same string.
            strErrores &= ex.Message & vbCrLf
        End Try
    End Sub
End Class
