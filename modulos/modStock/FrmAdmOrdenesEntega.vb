Imports modEntities

''' <summary>Órdenes de entrega de un cliente: listado con lo pendiente de entregar.</summary>
Public Class FrmAdmOrdenesEntega
    Inherits FrmAdmPestania

    ''' <summary>
    ''' Raised when the tab changes, after the list has been reloaded, so the host screen can update
    ''' too.
    ''' </summary>
    Public Event RefreshNeeded()
    Private ReadOnly _cliente As cliente

    Public Sub New(sesion As ClsVariablesSesion, cliente As cliente)
        MyBase.New("Órdenes de Entrega")
        _cliente = cliente
    End Sub

    Protected Overrides Function Cargar() As List(Of KeyValuePair(Of Object, Object))
        ' With no client, or a client with id 0, the base list is empty.
        If _cliente Is Nothing OrElse _cliente.id = 0 Then Return MyBase.Cargar()
        ' Orders are matched by the client's entidad_id and listed newest first; Pendiente sums
        ' the quantity still to be delivered on every line of the order.
        Return orden_entrega.FillListWhere(Of orden_entrega)(ClsVariablesSesion.Instancia.getConn, "entidad_id = @p0 ORDER BY fechahora DESC", _cliente.entidad_id).
            Select(Function(o) New KeyValuePair(Of Object, Object)(o, New With {o.id, o.fechahora, .Anulada = o.vEstaAnulada, o.cerrada,
                .Pendiente = o.lstOrdenEntregaLinea.Sum(Function(l) l.v_CantidadPendienteEntrega)})).ToList
    End Function

    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs)
        Refrescar()
        RaiseEvent RefreshNeeded()
    End Sub
End Class
