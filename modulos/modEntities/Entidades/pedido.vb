Imports MySql.Data.MySqlClient

Partial Public Class pedido
    Inherits TablaDB.ClsEntidadAbstract

    Public Property ClienteSucursal As cliente_sucursal
        Get
            Return Ref(Of cliente_sucursal)(NameOf(cliente_sucursal_id))
        End Get
        Set(value As cliente_sucursal)
            SetRef(NameOf(cliente_sucursal_id), value)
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
    Public Property cliente_sucursal_id As Integer
    Public Property fechahora As Date
    Public Property nro_comprobante As Integer
    Public Property observaciones As String
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
    Public Property vendedor_id As Integer
    Public Property lst_Pedido_linea As List(Of pedido_linea)
        Get
            Return RefList(Of pedido_linea)("pedido_id")
        End Get
        Set(value As List(Of pedido_linea))
            SetCache(value)
        End Set
    End Property

End Class
