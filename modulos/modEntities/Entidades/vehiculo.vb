Imports MySql.Data.MySqlClient

Partial Public Class vehiculo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property lstVehiculoEstado As List(Of vehiculo_estado)
        Get
            ' Rows with vehiculo_id equal to this id, ordered by id, queried once and then cached.
            ' A new vehiculo (id 0) gets an empty list.
            Return RefList(Of vehiculo_estado)("vehiculo_id")
        End Get
        Set(value As List(Of vehiculo_estado))
            SetCache(value)
        End Set
    End Property
    Public Property activo As Boolean
    Public Property lstClienteVehiculo As List(Of cliente_vehiculo)
        Get
            ' Cached under its own property name, apart from lstVehiculoEstado.
            Return RefList(Of cliente_vehiculo)("vehiculo_id")
        End Get
        Set(value As List(Of cliente_vehiculo))
            SetCache(value)
        End Set
    End Property
End Class
