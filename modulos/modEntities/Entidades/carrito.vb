Imports MySql.Data.MySqlClient

Partial Public Class carrito
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Factura As factura
        Get
            ' The factura is resolved from factura_id by property name, and setting it writes
            ' through SetRef on that same key.
            Return Ref(Of factura)(NameOf(factura_id))
        End Get
        Set(value As factura)
            SetRef(NameOf(factura_id), value)
        End Set
    End Property
    Public Property factura_id As Integer
End Class
