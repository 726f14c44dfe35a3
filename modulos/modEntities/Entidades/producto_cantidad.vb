Imports MySql.Data.MySqlClient

Partial Public Class producto_cantidad
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Stock of one product in one deposit, with optional batch data. ActualizarStkCantidad adds a
    ''' movement to that row, or creates the row if none exists. FillListByProductoIds reads several
    ''' products' stock at once. The NoColumna properties are not persisted; they carry selected
    ''' quantities and source line ids while stock is being picked.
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
    Public Property deposito_id As Integer
    Public Property npNroLote As String
    Public Property npProductoLoteId As Integer
    Public Property npVencimientoLote As String
    Public Property producto_id As Integer
    ''' <summary>
    ''' This property and the other NoColumna ones are kept out of the table. They only carry
    ''' working values in memory.
    ''' </summary>
    <TablaDB.NoColumna> Public Property v_factura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_prefactura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_CantidadSeleccionada As Decimal

    ''' <summary>Suma la cantidad (negativa resta) a la existencia del producto en el depósito, creándola si no existe.</summary>
    Public Shared Sub ActualizarStkCantidad(conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction,
                                            producto_id As Integer, cantidad As Decimal, deposito_id As Integer)
        ' Finds the single row for this product and deposit. If there are duplicates, only the
        ' first one is updated.
        Dim pc = FillListBy(Of producto_cantidad)(conn, "producto_id", producto_id, "deposito_id", deposito_id).FirstOrDefault
        If pc Is Nothing Then
            ' A new row starts at the movement itself. A first movement of −3 therefore creates a
            ' row with cantidad −3.
            pc = New producto_cantidad With {.producto_id = producto_id, .deposito_id = deposito_id, .cantidad = cantidad}
            pc.Insert(conn, trn)
        Else
            ' Adds the signed movement. Stock of 10 with a cantidad of −4 becomes 6, and the
            ' result is not checked against zero.
            pc.cantidad += cantidad
            pc.Update(conn, trn)
        End If
    End Sub
    <TablaDB.NoColumna> Public Property v_factura_linea_nueva As Boolean
    <TablaDB.NoColumna> Public Property v_prefactura_linea_nueva As Boolean
    <TablaDB.NoColumna> Public Property v_orden_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_orden_linea_nueva As Boolean

    ''' <summary>Las cantidades en depósito de los productos dados con al menos la cantidad pedida (0: todas).</summary>
    Public Shared Function FillListByProductoIds(ids As List(Of Integer), conn As MySqlConnection, Optional cantidadMinima As Decimal = 0) As List(Of producto_cantidad)
        ' An empty or Nothing list returns an empty result without querying, because "IN ()" would
        ' not be valid SQL.
        If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of producto_cantidad)
        ' With the default minimum of 0, zero-stock rows are kept and negative ones dropped.
        ' Results are ordered by product, then by deposit.
        Return FillListWhere(Of producto_cantidad)(conn, "producto_id IN (@p0) AND cantidad >= @p1 ORDER BY producto_id, deposito_id", ids, cantidadMinima)
    End Function

End Class
