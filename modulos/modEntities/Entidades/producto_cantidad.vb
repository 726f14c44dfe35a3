Imports MySql.Data.MySqlClient

Partial Public Class producto_cantidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property npNroLote As String
    Public Property npProductoLoteId As Integer
    Public Property npVencimientoLote As String
    Public Property producto_id As Integer
    <TablaDB.NoColumna> Public Property v_factura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_prefactura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_CantidadSeleccionada As Decimal

    ''' <summary>Suma la cantidad (negativa resta) a la existencia del producto en el depósito, creándola si no existe.</summary>
    Public Shared Sub ActualizarStkCantidad(conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction,
                                            producto_id As Integer, cantidad As Decimal, deposito_id As Integer)
        Dim pc = FillListBy(Of producto_cantidad)(conn, "producto_id", producto_id, "deposito_id", deposito_id).FirstOrDefault
        If pc Is Nothing Then
            pc = New producto_cantidad With {.producto_id = producto_id, .deposito_id = deposito_id, .cantidad = cantidad}
            pc.Insert(conn, trn)
        Else
            pc.cantidad += cantidad
            pc.Update(conn, trn)
        End If
    End Sub
End Class
