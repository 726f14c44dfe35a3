Imports MySql.Data.MySqlClient

Partial Public Class orden_entrega_retiro_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_entrega_linea_id As Integer
    Public Property Orden_entrega_linea As orden_entrega_linea
        Get
            Return Ref(Of orden_entrega_linea)(NameOf(orden_entrega_linea_id))
        End Get
        Set(value As orden_entrega_linea)
            SetRef(NameOf(orden_entrega_linea_id), value)
        End Set
    End Property
    Public Shared Function FillListByOrden_entrega_linea(orden_entrega_linea_id As Integer, conn As MySqlConnection) As List(Of orden_entrega_retiro_linea)
        ' Returns the retiro lines whose orden_entrega_linea_id column equals the given id. The
        ' column is named by a literal string rather than NameOf.
        Return FillListBy(Of orden_entrega_retiro_linea)(conn, "orden_entrega_linea_id", orden_entrega_linea_id)
    End Function

End Class
