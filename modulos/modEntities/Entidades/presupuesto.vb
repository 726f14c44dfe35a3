Imports MySql.Data.MySqlClient

Partial Public Class presupuesto
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A quote for a client, with many links. Its navigation properties resolve the client,
    ''' equipment, payment method, branch, user, vehicle, vehicle state and the prefactura it led
    ''' to, each from its own id field. The child lists (quote lines, characteristics and delivery
    ''' orders) are all found by presupuesto_id. The total is computed from the lines rather than
    ''' stored. The sale condition is kept through getAdicional and setAdicional, not in a column.
    ''' </summary>
    Public Property vehiculo_estado_presupuesto_id As Integer
    Public Property cliente_id As Integer
    Public Property Cliente As cliente
        Get
            ' The client is resolved from entidad_id, not from cliente_id. Setting Cliente
            ' therefore writes entidad_id and leaves cliente_id unchanged.
            Return Ref(Of cliente)(NameOf(entidad_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property Equipo As equipo
        Get
            Return Ref(Of equipo)(NameOf(equipo_id))
        End Get
        Set(value As equipo)
            SetRef(NameOf(equipo_id), value)
        End Set
    End Property
    Public Property Forma_pago As forma_pago
        Get
            Return Ref(Of forma_pago)(NameOf(forma_pago_id))
        End Get
        Set(value As forma_pago)
            SetRef(NameOf(forma_pago_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Reads the prefactura through prefactura_id. That id is 0 until the quote is linked to one.
    ''' </summary>
    Public Property Prefactura As prefactura
        Get
            Return Ref(Of prefactura)(NameOf(prefactura_id))
        End Get
        Set(value As prefactura)
            SetRef(NameOf(prefactura_id), value)
        End Set
    End Property
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    Public Property Vehiculo As vehiculo
        Get
            Return Ref(Of vehiculo)(NameOf(vehiculo_id))
        End Get
        Set(value As vehiculo)
            SetRef(NameOf(vehiculo_id), value)
        End Set
    End Property
    Public Property VehiculoEstadoPresupuesto As vehiculo_estado_presupuesto
        Get
            Return Ref(Of vehiculo_estado_presupuesto)(NameOf(vehiculo_estado_presupuesto_id))
        End Get
        Set(value As vehiculo_estado_presupuesto)
            SetRef(NameOf(vehiculo_estado_presupuesto_id), value)
        End Set
    End Property
    Public Property cliente_sucursal_id As Integer
    Public Property entidad_id As Integer
    Public Property equipo_id As Integer
    Public Property fechahora As Date
    Public Property forma_pago_id As Integer
    Public Property lstOrdenEntrega As List(Of orden_entrega)
        Get
            ' Returns the delivery orders whose presupuesto_id matches this quote.
            Return RefList(Of orden_entrega)("presupuesto_id")
        End Get
        Set(value As List(Of orden_entrega))
            SetCache(value)
        End Set
    End Property
    Public Property lstPresupuestoLinea As List(Of presupuesto_linea)
        Get
            Return RefList(Of presupuesto_linea)("presupuesto_id")
        End Get
        Set(value As List(Of presupuesto_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lst_PresupuestoCaracteristica As List(Of presupuesto_caracteristica)
        Get
            Return RefList(Of presupuesto_caracteristica)("presupuesto_id")
        End Get
        Set(value As List(Of presupuesto_caracteristica))
            SetCache(value)
        End Set
    End Property
    Public Property nro_presupuesto As String
    Public Property observaciones As String
    Public Property prefactura_id As Integer
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
    ''' <summary>
    ''' NoColumna keeps this property out of the table columns. Its value is stored and read under
    ''' the "condicion_venta" key of the adicional values.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vCondicionVentaAdic As String
        Get
            Return getAdicional("condicion_venta")
        End Get
        Set(value As String)
            setAdicional("condicion_venta", value)
        End Set
    End Property
    Public Property vehiculo_id As Integer
    Public Function FillBypresupuesto(id As Integer, conn As MySqlConnection) As Boolean
        ' Loads this instance from the row with the given id through the base Fill. It returns
        ' Fill's Boolean result.
        Return Fill(id, conn)
    End Function

    ''' <summary>El total: cantidad por precio de cada línea, menos su descuento.</summary>
    Public ReadOnly Property vPrecioTotal As Decimal
        Get
            ' Lines whose EstadoFila is "D" are left out. Each remaining line adds cantidad *
            ' precio - descuento, so descuento is an amount, not a percentage. For example, lines
            ' of 2×100−10 and 1×50−0 give 240, and a third line marked "D" changes nothing. With
            ' no lines the total is 0.
            Return lstPresupuestoLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.cantidad * l.precio - l.descuento)
        End Get
    End Property

    ''' <summary>
    ''' This is a date field kept apart from fechahora. Neither is filled in from the other here.
    ''' </summary>
    Public Property fecha As Date
End Class
