Imports MySql.Data.MySqlClient

Partial Public Class remito_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_entrega_retiro_linea_id As Integer
    Public Property remito_id As Integer
    Public Property OrdenEntregaRetiroLinea As orden_entrega_retiro_linea
        Get
            Return Ref(Of orden_entrega_retiro_linea)(NameOf(orden_entrega_retiro_linea_id))
        End Get
        Set(value As orden_entrega_retiro_linea)
            SetRef(NameOf(orden_entrega_retiro_linea_id), value)
        End Set
    End Property
    ''' <summary>
    ''' 0 means the line is not yet invoiced. remito.vLineasSinFacturar relies on this.
    ''' </summary>
    Public Property factura_linea_id As Integer
    Public Property producto_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property precio As Decimal
    ''' <summary>
    ''' An instance method that delegates to Fill with the given id and connection, and returns
    ''' Fill's result.
    ''' </summary>
    Public Function FillByremito_linea(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Property deposito_id As Integer
    ''' <summary>
    ''' A date rather than a flag. vEstaAnulada counts only dates after 1/1/1900, so the default
    ''' Date means not annulled.
    ''' </summary>
    Public Property anulada As Date

    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            Return anulada > #1/1/1900#
        End Get
    End Property
End Class
