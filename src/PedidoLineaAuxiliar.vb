''' <summary>
''' Holds the figures for one order line as shown to the user: the ordered, exchange and promotional
''' quantities, each with a matching amount to take out, plus weight, packages, weekly sales
''' average, weeks registered, unit text and client data. The three take-out setters check the
''' incoming value against the current value of their paired quantity, so the paired quantity must
''' be assigned first. Changing that quantity later does not recheck an amount already stored. The
''' other properties store their value with no validation.
''' </summary>
Public Class PedidoLineaAuxiliar

    Private _vPedido As Decimal
    Private _vPedido1 As Decimal
    Private _vPedido2 As Decimal
    Private _vKilogramos As Decimal
    Private _vPedidoASacar As Decimal
    Private _vCambio As Decimal
    Private _vBultos As Decimal
    Private _vCambioASacar As Decimal
    Private _vPromocion As Decimal
    Private _vPromocionASacar As Decimal
    Private _vPromedioVentasSemanales As Decimal
    Private _vSemanasDadoDeAlta As Integer
    Private _vMagnitud As String
    Private _cliente_sucursal_id As Integer
    Private _vCliente As String
    Private _vDireccion As String

    Public Property cliente_sucursal_id() As Integer
        Get
            Return _cliente_sucursal_id
        End Get
        Set(ByVal value As Integer)
            _cliente_sucursal_id = value
        End Set
    End Property
    Public Property vPedido() As Decimal
        Get
            Return _vPedido
        End Get
        Set(ByVal value As Decimal)
            _vPedido = value
        End Set
    End Property

    Public Property vKilogramos() As Decimal
        Get
            Return _vKilogramos
        End Get
        Set(ByVal value As Decimal)
            _vKilogramos = value
        End Set
    End Property

    Public Property vPedidoASacar() As Decimal
        Get
            Return _vPedidoASacar
        End Get
        Set(ByVal value As Decimal)
            ' A value above the ordered quantity or below zero is stored as 0 rather than rejected
            ' or capped; otherwise the fraction is dropped. With vPedido 5, setting 3.7 stores 3,
            ' 6 stores 0 and -1 stores 0. The comparison uses the untruncated value, so 5.5 also
            ' stores 0, not 5.
            If vPedido < value OrElse value < 0 Then
                _vPedidoASacar = 0
            Else
                _vPedidoASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vPromocion() As Decimal
        Get
            Return _vPromocion
        End Get
        Set(ByVal value As Decimal)
            _vPromocion = value
        End Set
    End Property

    Public Property vPromocionASacar() As Decimal
        Get
            Return _vPromocionASacar
        End Get
        Set(ByVal value As Decimal)
            ' Same rule as vPedidoASacar, bounded by vPromocion: with vPromocion 2, setting 2
            ' stores 2 and setting 2.1 stores 0.
            If vPromocion < value OrElse value < 0 Then
                _vPromocionASacar = 0
            Else
                _vPromocionASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vCambio() As Decimal
        Get
            Return _vCambio
        End Get
        Set(ByVal value As Decimal)
            _vCambio = value
        End Set
    End Property

    Public Property vCambioASacar() As Decimal
        Get
            Return _vCambioASacar
        End Get
        Set(ByVal value As Decimal)
            ' Same rule again, bounded by vCambio; while vCambio is still 0, any positive value
            ' stores 0.
            If vCambio < value OrElse value < 0 Then
                _vCambioASacar = 0
            Else
                _vCambioASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vBultos() As Decimal
        Get
            Return _vBultos
        End Get
        Set(ByVal value As Decimal)
            _vBultos = value
        End Set
    End Property

    Public Property vPromedioVentasSemanales() As Decimal
        Get
            Return _vPromedioVentasSemanales
        End Get
        Set(ByVal value As Decimal)
            _vPromedioVentasSemanales = value
        End Set
    End Property

    Public Property vSemanasDadoDeAlta() As Integer
        Get
            Return _vSemanasDadoDeAlta
        End Get
        Set(ByVal value As Integer)
            _vSemanasDadoDeAlta = value
        End Set
    End Property

    Public Property vMagnitud() As String
        Get
            Return _vMagnitud
        End Get
        Set(ByVal value As String)
            _vMagnitud = value
        End Set
    End Property

    Public Property vCliente() As String
        Get
            Return _vCliente
        End Get
        Set(ByVal value As String)
            _vCliente = value
        End Set
    End Property

    Public Property vDireccion() As String
        Get
            Return _vDireccion
        End Get
        Set(ByVal value As String)
            _vDireccion = value
        End Set
    End Property

End Class
