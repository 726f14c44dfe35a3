Imports modEntities

''' <summary>Los devengamientos y sus comprobantes.</summary>
Public Class ClsDevengamientos
    Inherits ClsMain

    Public Property lstFacturas As New List(Of factura)
    Public Property lstRecibos As New List(Of recibo)

    ''' <summary>Los devengamientos del tipo dado entre las fechas.</summary>
    Public Function BuscarDevengamientos(desde As Date, hasta As Date, tipo As String) As List(Of devengamiento)
        Return devengamiento.FillListByParameters(getConn, desde, hasta, tipo)
    End Function

    ''' <summary>Lee las facturas y los recibos de los procesos del devengamiento.</summary>
    Public Sub CargarComprobantes(dev As devengamiento)
        Dim ids = devengamiento_proceso.FillListByDevengamientoIds(New List(Of Integer) From {dev.id}, getConn).Select(Function(x) x.proceso_id).Distinct.ToList
        lstFacturas = factura.FillListByProcesoIds(ids, getConn)
        lstRecibos = recibo.FillListByProcesoIds(ids, getConn)
    End Sub
End Class
