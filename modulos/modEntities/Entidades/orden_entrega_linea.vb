Imports MySql.Data.MySqlClient

Partial Public Class orden_entrega_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property
    Public Property Factura_linea As factura_linea
        Get
            Return Ref(Of factura_linea)(NameOf(factura_linea_id))
        End Get
        Set(value As factura_linea)
            SetRef(NameOf(factura_linea_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Points at the same value that the parent orden_entrega uses to list these lines through its
    ''' "orden_entrega_id" column.
    ''' </summary>
    Public Property Orden_entrega As orden_entrega
        Get
            Return Ref(Of orden_entrega)(NameOf(orden_entrega_id))
        End Get
        Set(value As orden_entrega)
            SetRef(NameOf(orden_entrega_id), value)
        End Set
    End Property
    Public Property Orden_entrega_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property Trabajo_Precio As trabajo_precio
        Get
            Return Ref(Of trabajo_precio)(NameOf(trabajo_precio_id))
        End Get
        Set(value As trabajo_precio)
            SetRef(NameOf(trabajo_precio_id), value)
        End Set
    End Property
    ''' <summary>
    ''' A date, not a flag; vEstaAnulada turns it into a Boolean.
    ''' </summary>
    Public Property anulada As Date
    Public Property cantidad As Decimal
    Public Property cod_bar As String
    Public Property deposito_id As Integer
    Public Property descripcion As String
    Public Property factura_linea_id As Integer
    Public Property fecha_entrega As Date
    Public Property producto_id As Integer
    Public Property tipo_entrega As String
    Public Property trabajo_precio_id As Integer
    Public Property remito_linea_id As Integer
    Public Property Remito_linea As remito_linea
        Get
            Return Ref(Of remito_linea)(NameOf(remito_linea_id))
        End Get
        Set(value As remito_linea)
            SetRef(NameOf(remito_linea_id), value)
        End Set
    End Property
    Public Function FillByorden_entrega_linea(id As Integer, conn As MySqlConnection) As Boolean
        ' Returns whatever Fill reports for loading row id over conn.
        Return Fill(id, conn)
    End Function

    ''' <summary>
    ''' Compared with cantidad by v_CantidadPendienteEntrega; nothing here keeps it at or below
    ''' cantidad.
    ''' </summary>
    Public Property cantidad_entregada As Decimal

    Public ReadOnly Property v_CantidadPendienteEntrega As Decimal
        Get
            ' An annulled line owes nothing. Otherwise the result is not clamped: cantidad 10 with
            ' 4 delivered gives 6, while 3 with 5 delivered gives -2.
            Return If(vEstaAnulada, 0D, cantidad - cantidad_entregada)
        End Get
    End Property
    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            ' Same cutoff rule as orden_entrega.vEstaAnulada, but applied to the line's own
            ' anulada. A line can therefore be annulled while its orden_entrega is not, and the
            ' other way round.
            Return anulada > #1/1/1900#
        End Get
    End Property

End Class
