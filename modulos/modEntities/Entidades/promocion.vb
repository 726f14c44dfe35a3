Imports MySql.Data.MySqlClient

Partial Public Class promocion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
    Public Property empresa_id As Integer
    Public Property fecha_fin As Date
    Public Property fecha_inicio As Date
    ''' <summary>
    ''' The lines whose promocion_id points to this promotion. The setter passes the list to
    ''' SetCache.
    ''' </summary>
    Public Property lstPromocionLinea As List(Of promocion_linea)
        Get
            Return RefList(Of promocion_linea)("promocion_id")
        End Get
        Set(value As List(Of promocion_linea))
            SetCache(value)
        End Set
    End Property
    Public Property marketing_id As Integer
    Public Property orden As Integer
    Public Property tipo As String
    Public Property fecha_baja As Date

    Public ReadOnly Property vDadaDeBaja As Boolean
        Get
            ' Any fecha_baja after 1/1/1900 counts as dropped, even a future one. The default Date
            ' and 1/1/1900 itself do not count.
            Return fecha_baja > #1/1/1900#
        End Get
    End Property
End Class
