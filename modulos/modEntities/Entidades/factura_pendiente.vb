Imports MySql.Data.MySqlClient

Partial Public Class factura_pendiente
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_linea_id As Integer
    ''' <summary>
    ''' Gets and sets through the base class's Ref/SetRef, keyed by the name of factura_linea_id;
    ''' NameOf keeps that key in step if the property is renamed.
    ''' </summary>
    Public Property Factura_linea As factura_linea
        Get
            Return Ref(Of factura_linea)(NameOf(factura_linea_id))
        End Get
        Set(value As factura_linea)
            SetRef(NameOf(factura_linea_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Same pattern, keyed by producto_id; NameOf resolves it even though that property is declared
    ''' further down.
    ''' </summary>
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property pendiente As Boolean
    Public Property producto_id As Integer
End Class
