Imports modEntities

''' <summary>Busca y elige un trabajo (con su precio) por número o descripción. Tag: el trabajo_precio.</summary>
Public Class DlgTrabajos
    Inherits modStock.DlgBuscar

    ''' <summary>
    ''' Sets the dialog caption and preloads the search box with texto.
    ''' </summary>
    Public Sub New(texto As String, soloVigentes As Boolean, permiteElegir As Boolean, marca As marca, moneda_id As Integer, rubro As rubro)
        Text = "Trabajos"
        txtBuscar.Text = texto
    End Sub

    ''' <summary>
    ''' Matches an exact work number or any description containing texto (for example "12" finds
    ''' number 12 and "Kit 120"), sorted by description, at most 200 rows; each key is the
    ''' trabajo_precio itself.
    ''' </summary>
    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Return trabajo_precio.FillListWhere(Of trabajo_precio)(ClsVariablesSesion.Instancia.getConn,
            "nro_trabajo = @p0 OR descripcion LIKE @p1 ORDER BY descripcion LIMIT 200", texto, "%" & texto & "%").
            Select(Function(t) New KeyValuePair(Of Object, Object)(t, New With {t.nro_trabajo, t.descripcion, t.precio})).ToList
    End Function
End Class
