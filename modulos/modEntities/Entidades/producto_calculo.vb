Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A per-product calculated amount, such as IVA, cost or sale price. Each amount is typed by
    ''' tipo_producto_calculo and scoped by empresa_id and proveedor_id. Obtener picks one amount
    ''' from a list. producto.ObtenerIVA and producto.ObtenerPrecioVtaCliente call it, and those
    ''' callers filter by company first.
    ''' </summary>
    Public Property importe As Decimal
    Public Property moneda_id As Integer
    Public Property producto_id As Integer
    Public Property tipo_producto_calculo_id As Integer
    Public Property Tipo_Producto_Calculo As tipo_producto_calculo
        Get
            Return Ref(Of tipo_producto_calculo)(NameOf(tipo_producto_calculo_id))
        End Get
        Set(value As tipo_producto_calculo)
            SetRef(NameOf(tipo_producto_calculo_id), value)
        End Set
    End Property
    ''' <summary>
    ''' producto.vCostoBruto and producto.ObtenerPrecioVtaCliente filter on this field before
    ''' calling Obtener.
    ''' </summary>
    Public Property empresa_id As Integer
    Public Property proveedor_id As Integer
    ''' <summary>El importe vigente del cálculo del tipo dado (IVA, SUNTUARIO...) en la lista, del proveedor dado (0: el propio); 0 si no hay.</summary>
    Public Shared Function Obtener(lst As List(Of producto_calculo), tipo As String, proveedor_id As Integer) As Decimal
        ' Keeps rows with the exact proveedor_id and a type name that matches without regard to
        ' case, then takes the one with the highest id. For example, IVA rows id 5 = 21 and id 9 =
        ' 10.5 give 10.5. A Nothing list is treated as empty. Each candidate row reads its
        ' Tipo_Producto_Calculo to compare the name.
        Dim c = If(lst, New List(Of producto_calculo)).Where(Function(x) x.proveedor_id = proveedor_id AndAlso String.Equals(x.Tipo_Producto_Calculo.tipo, tipo, StringComparison.OrdinalIgnoreCase)).OrderBy(Function(x) x.id).LastOrDefault
        Return If(c Is Nothing, 0D, c.importe)
    End Function

End Class
