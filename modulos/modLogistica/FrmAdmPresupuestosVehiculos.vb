Imports modEntities

''' <summary>Presupuestos de vehículos de un cliente (o de todos): listado.</summary>
Public Class FrmAdmPresupuestosVehiculos
    Inherits modStock.FrmAdmPestania

    Private ReadOnly _cliente As cliente

    Public Sub New()
        MyBase.New("Presupuestos Vehículos")
    End Sub

    Public Sub New(cliente As cliente)
        ' Chains to the parameterless constructor so both constructors share the tab title.
        Me.New()
        _cliente = cliente
    End Sub

    Protected Overrides Function Cargar() As List(Of KeyValuePair(Of Object, Object))
        ' 0 lists every client's budgets. Only budgets with a vehicle (vehiculo_id > 0) are
        ' loaded, newest 500 first. Each entry pairs the budget with its number, date and vehicle
        ' id.
        Dim entidadId = If(_cliente Is Nothing, 0, _cliente.id)
        Return presupuesto.FillListWhere(Of presupuesto)(ClsVariablesSesion.Instancia.getConn, "vehiculo_id > 0 AND (@p0 = 0 OR entidad_id = @p0) ORDER BY id DESC LIMIT 500", entidadId).
            Select(Function(p) New KeyValuePair(Of Object, Object)(p, New With {p.nro_presupuesto, p.fecha, p.vehiculo_id})).ToList
    End Function
End Class
