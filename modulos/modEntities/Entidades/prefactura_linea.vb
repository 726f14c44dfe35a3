Imports MySql.Data.MySqlClient

Partial Public Class prefactura_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property producto_cantidad_id As Integer
    ''' <summary>La cantidad, para la columna de la grilla de líneas.</summary>
    Public ReadOnly Property cant As Decimal
        Get
            Return cantidad
        End Get
    End Property

    ''' <summary>La descripción, para la columna de la grilla de líneas.</summary>
    Public ReadOnly Property descrip As String
        Get
            Return descripcion
        End Get
    End Property

    ''' <summary>La bonificación de cada unidad (bonificacion es el importe de la línea).</summary>
    Public ReadOnly Property vBonificacionUnitaria As Decimal
        Get
            Return If(cantidad = 0, 0D, bonificacion / cantidad)
        End Get
    End Property

    ''' <summary>El subtotal de la línea: cantidad por precio menos la bonificación.</summary>
    Public ReadOnly Property v_Subtotal As Decimal
        Get
            Return cantidad * precio - bonificacion
        End Get
    End Property

    ''' <summary>La línea misma: la columna PrefacturaLinea de las grillas de líneas la guarda para leerla de la fila.</summary>
    Public ReadOnly Property PrefacturaLinea As prefactura_linea
        Get
            Return Me
        End Get
    End Property
    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property
    Public Property Prefactura As prefactura
        Get
            Return Ref(Of prefactura)(NameOf(prefactura_id))
        End Get
        Set(value As prefactura)
            SetRef(NameOf(prefactura_id), value)
        End Set
    End Property
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    ''' <summary>
    ''' La cantidad de producto que mueve la línea: la existencia elegida al cargarla o, sin ella, el producto, el depósito
    ''' y la cantidad de la línea (leídos una vez).
    ''' </summary>
    Public Property ProductoCantidad As producto_cantidad
        Get
            Return Cache(Function() New producto_cantidad With {.producto_id = producto_id, .deposito_id = deposito_id, .cantidad = cantidad})
        End Get
        Set(value As producto_cantidad)
            SetRef(NameOf(producto_cantidad_id), value)
        End Set
    End Property
    Public Property Producto_stk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property
    Public Property bonificacion As Decimal
    Public Property cantidad As Decimal
    Public Property cod_bar As String
    Public Property contrato_id As Integer
    Public Property deposito_id As Integer
    Public Property descripcion As String
    Public Property gasto_tipo_id As Integer
    Public Property interes As Decimal
    Public Property iva As Decimal
    Public Property lst_PreOrdenEntregaLinea As List(Of preorden_entrega_linea)
        Get
            Return RefList(Of preorden_entrega_linea)("prefactura_linea_id")
        End Get
        Set(value As List(Of preorden_entrega_linea))
            SetCache(value)
        End Set
    End Property
    Public Property orden_entrega_linea_id As Integer
    Public Property orden_id As Integer
    Public Property pendiente As Boolean
    Public Property precio As Decimal
    Public Property prefactura_id As Integer
    Public Property producto_id As Integer
    Public Property producto_stk_id As Integer
    Public Property promocion_linea_id As Integer
    Public Property servicio_id As Integer
    Public Property suntuario As Decimal
    Public Property trabajo_precio_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicGarantiaProductoID As Integer
        Get
            Return CInt(Val(getAdicional("garantia_producto_id")))
        End Get
        Set(value As Integer)
            setAdicional("garantia_producto_id", value)
        End Set
    End Property
    Public Property Orden As orden
        Get
            Return Ref(Of orden)(NameOf(orden_id))
        End Get
        Set(value As orden)
            SetRef(NameOf(orden_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    ''' <summary>La factura del anticipo que aplica la línea (adicional factura_anticipo_id); una nueva si no tiene.</summary>
    Public ReadOnly Property vFacturaAnticipoAdic As factura
        Get
            Return Cache(Function()
                             Dim f As New factura
                             If vFacturaAnticipoIdAdic > 0 Then f.Fill(vFacturaAnticipoIdAdic, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
                             Return f
                         End Function)
        End Get
    End Property
    ''' <summary>La línea de factura que la línea de nota acredita o debita (adicional factura_linea_id); una nueva si no tiene.</summary>
    Public ReadOnly Property vFacturaLineaOrigen As factura_linea
        Get
            Return Cache(Function()
                             Dim fl As New factura_linea
                             Dim fid = CInt(Val(getAdicional("factura_linea_id")))
                             If fid > 0 Then fl.Fill(fid, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
                             Return fl
                         End Function)
        End Get
    End Property

    Public ReadOnly Property vFacturaLineaDeNota As factura_linea
        Get
            Return vFacturaLineaOrigen
        End Get
    End Property

    ''' <summary>Si es una línea de producto que viene de una orden.</summary>
    Public ReadOnly Property vProductoTieneOrdenAsociada As Boolean
        Get
            Return (producto_id > 0 OrElse producto_stk_id > 0) AndAlso orden_id > 0
        End Get
    End Property

End Class
