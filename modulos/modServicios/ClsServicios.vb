Imports modEntities

''' <summary>Órdenes de trabajo: cambios de estado (cada estado es una línea de la orden).</summary>
Public Class ClsServicios
    Inherits ClsMain

    Public Property Orden As orden

    Private _OrdenLinea As orden_linea
    Public Property OrdenLinea As orden_linea
        Get
            If _OrdenLinea Is Nothing Then _OrdenLinea = New orden_linea
            Return _OrdenLinea
        End Get
        Set(value As orden_linea)
            _OrdenLinea = value
        End Set
    End Property

    ''' <summary>Registra el nuevo estado de la Orden con los datos de OrdenLinea, en la transacción en curso.</summary>
    Public Sub PersistirLineaOrden(estado As String)
        With OrdenLinea
            .orden_id = Orden.id
            .estado = estado
            .fechahora = FechaHora
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            If .sucursal_id = 0 Then .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Insert(getConn, gettrn)
        End With
        Orden.lst_OrdenLinea = Nothing
        OrdenLinea = Nothing
    End Sub

    ''' <summary>Devuelve la Orden a un estado anterior (al anular su factura o al hacerle una nota de crédito): deja de estar facturada.</summary>
    Public Sub VolverEstadoAnterior(estado As String)
        Orden.facturada = False
        Orden.Update(getConn, gettrn)
        PersistirLineaOrden(estado)
    End Sub
End Class
