''' <summary>Los datos que intercambia la tienda web (Zalritix / SimpleCommerce).</summary>
Namespace ent_zalritix

    ''' <summary>
    ''' getOrders and getOrder return objects of this type, and setOrderStatus later sends the
    ''' invoice number back for the same order Id.
    ''' </summary>
    Public Class order
        Public Property Id As Integer
        Public Property CustomerId As Integer
        Public Property CustomerName As String = ""
        Public Property orderDate As Date
        Public Property orderStatus As String = ""
        Public Property orderTotal As Decimal
        Public Property orderNote As String = ""
        Public Property paymentMethod As String = ""
        Public Property billingAddressId As Integer
        Public Property shippingAddressId As Integer
        ''' <summary>
        ''' The two addresses have no initializer, so they stay Nothing unless the response fills
        ''' them, unlike datosAdicionales and orderItems.
        ''' </summary>
        Public Property billingAddress As address
        Public Property shippingAddress As address
        ''' <summary>
        ''' This is created up front, as is the jsonMobbex inside it, so reading cartId or the
        ''' payment data does not meet a Nothing object when the response leaves them out.
        ''' </summary>
        Public Property datosAdicionales As New datosAdicionales
        Public Property orderItems As New List(Of orderItem)
        Public Property shippingAmount As Decimal
        Public Property discountAmount As Decimal
        Public Property delicoinsUsados As Decimal
        Public Property discountProduct As Decimal
        Public Property fechaEnvioSeleccionada As String = ""
        Public Property franjaHoraria As String = ""
        Public Property horaDeEntregaId As String = ""
        Public Property invoiceNumber As String = ""
    End Class

    Public Class orderItem
        Public Property productId As Integer
        Public Property productName As String = ""
        Public Property productPrice As Decimal
        Public Property quantity As Decimal
    End Class

    Public Class address
        Public Property userAddressId As Integer
        Public Property street As String = ""
        Public Property districtId As Integer
        Public Property districtName As String = ""
        Public Property latitud As Decimal
        Public Property longitud As Decimal
    End Class

    Public Class datosAdicionales
        Public Property cartId As Integer
        Public Property pagoEnLaEntrega As Boolean
        Public Property medioDePagoEnLaEntrega As String = ""
        Public Property jsonMobbex As New jsonMobbex
    End Class

    Public Class jsonMobbex
        ''' <summary>
        ''' Payment details arrive as a list of key and value pairs, and a field has to be looked up
        ''' by its key.
        ''' </summary>
        Public Property data As New List(Of dato)
    End Class

    Public Class dato
        Public Property key As String = ""
        Public Property value As String = ""
    End Class

    Public Class User
        ''' <summary>
        ''' The id is nullable, so a user with no id stays Nothing rather than reading as 0.
        ''' </summary>
        Public Property Id As Integer?
        Public Property firstName As String = ""
        Public Property lastName As String = ""
        Public Property email As String = ""
        Public Property documentNumber As String = ""
        Public Property phone As String = ""
    End Class

    ''' <summary>Movimiento o saldo de puntos Elvafen de un usuario.</summary>
    Public Class elvafen
        Public Property orderId As Integer
        Public Property userId As Integer
        ''' <summary>
        ''' SendDelicoinUser posts this amount under the name delicoins, and a negative value takes
        ''' points away.
        ''' </summary>
        Public Property elvafen As Decimal
        Public Property descripcion As String = ""
        Public Property habilitado As Boolean
        Public Property elvafenUser As New elvafenUser
    End Class

    Public Class elvafenUser
        Public Property userId As Integer
        ''' <summary>
        ''' These totals are nullable, so a missing value can be told apart from zero.
        ''' </summary>
        Public Property elvaFenumados As Decimal?
        Public Property delicoinUsados As Decimal?
    End Class

    ''' <summary>Movimiento o saldo de delicoins de un usuario.</summary>
    Public Class delicoins
        Public Property orderId As Integer
        Public Property userId As Integer
        ''' <summary>
        ''' SendDelicoinUser posts this amount as it stands, along with userId, descripcion and
        ''' habilitado.
        ''' </summary>
        Public Property delicoins As Decimal
        Public Property descripcion As String = ""
        Public Property habilitado As Boolean
        Public Property delicoinsUser As New delicoinsUser
    End Class

    Public Class delicoinsUser
        Public Property userId As Integer
        Public Property delicoinSumados As Decimal?
        Public Property delicoinUsados As Decimal?
    End Class

    ''' <summary>Regla de carrito (cupón) de la tienda.</summary>
    Public Class cartRule
        Public Property code As String = ""
        Public Property description As String = ""
        Public Property discount As Decimal
        Public Property type As String = ""
        ''' <summary>
        ''' SendCartRule copies the promotion's fecha_inicio and fecha_fin into fromDate and toDate,
        ''' and takes code, discount and type from the promotion line.
        ''' </summary>
        Public Property fromDate As Date
        Public Property toDate As Date
        ''' <summary>
        ''' SendCartRule fills this with the distinct web user ids; it starts as an empty list,
        ''' never Nothing.
        ''' </summary>
        Public Property users As New List(Of Integer)
    End Class
End Namespace
