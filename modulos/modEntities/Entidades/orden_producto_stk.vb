Imports MySql.Data.MySqlClient

Partial Public Class orden_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    Public Property PresupuestoLinea As presupuesto_linea
        Get
            Return Ref(Of presupuesto_linea)(NameOf(presupuesto_linea_id))
        End Get
        Set(value As presupuesto_linea)
            SetRef(NameOf(presupuesto_linea_id), value)
        End Set
    End Property
    Public Property presupuesto_linea_id As Integer
End Class
