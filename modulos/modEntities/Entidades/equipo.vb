Imports MySql.Data.MySqlClient

Partial Public Class equipo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The state rows and client-equipment rows are selected by their equipo_id column. The setters
    ''' store the given list with SetCache instead of querying.
    ''' </summary>
    Public Property lstEquipoEstado As List(Of equipo_estado)
        Get
            Return RefList(Of equipo_estado)("equipo_id")
        End Get
        Set(value As List(Of equipo_estado))
            SetCache(value)
        End Set
    End Property
    Public Property lstClienteEquipo As List(Of cliente_equipo)
        Get
            Return RefList(Of cliente_equipo)("equipo_id")
        End Get
        Set(value As List(Of cliente_equipo))
            SetCache(value)
        End Set
    End Property
End Class
