Imports modEntities

''' <summary>Busca y elige un producto (por código de barra o descripción). Tag: el producto.</summary>
Public Class DlgProducto
    Inherits DlgBuscar

    Private ReadOnly _rubro As rubro
    Private ReadOnly _marca As marca

    Public Sub New(sesion As ClsVariablesSesion, codigo As String, descripcion As String, rubro As rubro, tipo As String, marca As marca)
        Text = "Productos"
        _rubro = rubro
        _marca = marca
        txtBuscar.Text = If(String.IsNullOrEmpty(codigo), descripcion, codigo)
    End Sub

    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Return BuscarProductos(texto, If(_rubro Is Nothing, 0, _rubro.id), If(_marca Is Nothing, 0, _marca.id)).
            Select(Function(p) New KeyValuePair(Of Object, Object)(p, New With {.Codigo = p.cod_bar, .Descripcion = p.descripcion, .Precio = p.vPrecioVta})).ToList
    End Function

    ''' <summary>Productos vigentes cuyo código de barra es el texto o cuya descripción lo contiene (hasta 200).</summary>
    Friend Shared Function BuscarProductos(texto As String, rubro_id As Integer, marca_id As Integer) As List(Of producto)
        Return producto.FillListWhere(Of producto)(ClsVariablesSesion.Instancia.getConn,
            "(cod_bar = @p0 OR descripcion LIKE @p1) AND (@p2 = 0 OR rubro_id = @p2) AND (@p3 = 0 OR marca_id = @p3) ORDER BY descripcion LIMIT 200",
            texto, "%" & texto & "%", rubro_id, marca_id).FindAll(Function(p) Not p.vDadoDeBajo)
    End Function
End Class
