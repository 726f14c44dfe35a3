Imports MySql.Data.MySqlClient

Partial Public Class orden_produccion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nro_orden As Integer
    Public Property fecha As Date
    Public Property sucursal_id As Integer

    Public Property lstOrdenProduccionLinea As List(Of orden_produccion_linea)
        Get
            ' Lines are found by the literal column "orden_produccion_id", the same key that
            ' orden_produccion_linea.Orden_produccion reads.
            Return RefList(Of orden_produccion_linea)("orden_produccion_id")
        End Get
        Set(value As List(Of orden_produccion_linea))
            SetCache(value)
        End Set
    End Property

    ''' <summary>Las órdenes de producción fechadas entre desde y hasta (días enteros).</summary>
    Public Shared Function FillListByFilters(desde As Date, hasta As Date, conn As MySqlConnection) As List(Of orden_produccion)
        ' Half-open range on whole days. A desde at 09:30 and a hasta on the same day become that
        ' day's midnight up to the next midnight, so the full hasta day is included. If hasta
        ' precedes desde, nothing matches.
        Return FillListWhere(Of orden_produccion)(conn, "fecha >= @p0 AND fecha < @p1 ORDER BY fecha, id", desde.Date, hasta.Date.AddDays(1))
    End Function

End Class
