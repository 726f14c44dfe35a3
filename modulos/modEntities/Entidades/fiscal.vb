Imports MySql.Data.MySqlClient

Partial Public Class fiscal
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Navigation keyed by the name of pto_vta_id through Ref/SetRef, as in the other entities.
    ''' </summary>
    Public Property Pto_vta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property marca As String
    Public Property pto_vta_id As Integer
    Public Property nombre As String
    Public Property baja As Boolean

    ''' <summary>Los lotes (cierres Z) del controlador que siguen abiertos, por número.</summary>
    Public Property LotesAbiertos As List(Of fiscal_lote)
        Get
            ' The query runs through Cache; it binds this controller's id to @p0, keeps only rows
            ' whose fecha_cierre IS NULL, and orders by nro_lote and then id, so rows that share a
            ' lot number still come out in a fixed order.
            Return Cache(Function() FillListWhere(Of fiscal_lote)(Nothing, "fiscal_id = @p0 AND fecha_cierre IS NULL ORDER BY nro_lote, id", id))
        End Get
        Set(value As List(Of fiscal_lote))
            ' The setter hands the list to SetCache instead of writing anything to the database.
            SetCache(value)
        End Set
    End Property

End Class
