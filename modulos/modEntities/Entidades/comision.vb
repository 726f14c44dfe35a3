Imports MySql.Data.MySqlClient

Partial Public Class comision
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fecha_vigencia As Date
    Public Property fijo As Decimal
    ''' <summary>
    ''' Each of the lists in this class is loaded by RefList from rows whose comision_id points to
    ''' this commission, and each setter goes through SetCache. Together they hold the link rows
    ''' that join the commission to client categories, payment forms, price lists, brands, products,
    ''' rubros, services, sucursales and users.
    ''' </summary>
    Public Property lstComisionClienteCategoria As List(Of comision_cliente_categoria)
        Get
            Return RefList(Of comision_cliente_categoria)("comision_id")
        End Get
        Set(value As List(Of comision_cliente_categoria))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionFormaPago As List(Of comision_forma_pago)
        Get
            Return RefList(Of comision_forma_pago)("comision_id")
        End Get
        Set(value As List(Of comision_forma_pago))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionListaPrecio As List(Of comision_lista_precio)
        Get
            Return RefList(Of comision_lista_precio)("comision_id")
        End Get
        Set(value As List(Of comision_lista_precio))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionMarca As List(Of comision_marca)
        Get
            Return RefList(Of comision_marca)("comision_id")
        End Get
        Set(value As List(Of comision_marca))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' Each comision_producto in this list resolves its own producto through its producto_id.
    ''' </summary>
    Public Property lstComisionProducto As List(Of comision_producto)
        Get
            Return RefList(Of comision_producto)("comision_id")
        End Get
        Set(value As List(Of comision_producto))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionRubro As List(Of comision_rubro)
        Get
            Return RefList(Of comision_rubro)("comision_id")
        End Get
        Set(value As List(Of comision_rubro))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionServicio As List(Of comision_servicio)
        Get
            Return RefList(Of comision_servicio)("comision_id")
        End Get
        Set(value As List(Of comision_servicio))
            SetCache(value)
        End Set
    End Property
    Public Property lstComisionSucursal As List(Of comision_sucursal)
        Get
            Return RefList(Of comision_sucursal)("comision_id")
        End Get
        Set(value As List(Of comision_sucursal))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' Same keying as the other lists, so a commission with no usuario_comision rows gets an empty
    ''' list from RefList.
    ''' </summary>
    Public Property lstUsuarioComision As List(Of usuario_comision)
        Get
            Return RefList(Of usuario_comision)("comision_id")
        End Get
        Set(value As List(Of usuario_comision))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property periodo As String
    Public Property porcentaje As Decimal
    Public Property tipo As String
    ''' <summary>
    ''' The account is looked up by cuenta_id through Ref. Assigning a cuenta updates that key
    ''' through SetRef.
    ''' </summary>
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    ''' <summary>
    ''' comision_devengada, comision_lista_precio, comision_rubro and comision_servicio resolve
    ''' their Comision back through their own comision_id.
    ''' </summary>
    Public Property cuenta_id As Integer
End Class
