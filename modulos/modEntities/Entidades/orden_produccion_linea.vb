Imports MySql.Data.MySqlClient

Partial Public Class orden_produccion_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_produccion_id As Integer
    Public Property producto_id As Integer
    Public Property cantidad_solicitada As Decimal

    ''' <summary>
    ''' Points back to the orden_produccion whose lstOrdenProduccionLinea lists this row by
    ''' orden_produccion_id.
    ''' </summary>
    Public Property Orden_produccion As orden_produccion
        Get
            Return Ref(Of orden_produccion)(NameOf(orden_produccion_id))
        End Get
        Set(value As orden_produccion)
            SetRef(NameOf(orden_produccion_id), value)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes producto_id through Ref and SetRef by name.
    ''' </summary>
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property

    Public Property lstContratoCalendarioProducto As List(Of contrato_calendario_producto)
        Get
            ' contrato_calendario_producto rows are listed by their own orden_produccion_linea_id
            ' column, given as a literal. The setter passes the list to SetCache and sets no id
            ' here.
            Return RefList(Of contrato_calendario_producto)("orden_produccion_linea_id")
        End Get
        Set(value As List(Of contrato_calendario_producto))
            SetCache(value)
        End Set
    End Property

End Class
