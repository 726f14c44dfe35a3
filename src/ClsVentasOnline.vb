Imports modEntities

''' <summary>
''' Carritos de la tienda web: el carrito elegido, su estado y la lista buscada, y cómo se guardan
''' en la transacción de la sesión.
''' </summary>
Public Class ClsVentasOnline
    Inherits ClsMain

    Private _Carrito As carrito
    ''' <summary>El carrito elegido (uno vacío hasta que se elige).</summary>
    Public Property Carrito() As carrito
        Get
            If _Carrito Is Nothing Then _Carrito = New carrito
            Return _Carrito
        End Get
        Set(value As carrito)
            _Carrito = value
        End Set
    End Property

    Private _Carrito_Estado As carrito_estado
    ''' <summary>El estado del carrito que se guarda (uno vacío hasta que se lee).</summary>
    Public Property Carrito_Estado() As carrito_estado
        Get
            If _Carrito_Estado Is Nothing Then _Carrito_Estado = New carrito_estado
            Return _Carrito_Estado
        End Get
        Set(value As carrito_estado)
            _Carrito_Estado = value
        End Set
    End Property

    Private _lst_Carrito As List(Of carrito)
    ''' <summary>Los carritos de la última búsqueda.</summary>
    Public Property lst_Carrito() As List(Of carrito)
        Get
            If _lst_Carrito Is Nothing Then _lst_Carrito = New List(Of carrito)
            Return _lst_Carrito
        End Get
        Set(value As List(Of carrito))
            _lst_Carrito = value
        End Set
    End Property

    ''' <summary>Inserta, actualiza o borra el carrito según su EstadoFila, en la transacción en curso.</summary>
    Public Sub PersistirCarrito(c As carrito)
        c.InsertUpdate(Me.getConn, Me.gettrn)
    End Sub

    ''' <summary>Inserta, actualiza o borra el estado del carrito según su EstadoFila, en la transacción en curso.</summary>
    Public Sub PersistirCarritoEstado(ce As carrito_estado)
        ce.InsertUpdate(Me.getConn, Me.gettrn)
    End Sub
End Class
