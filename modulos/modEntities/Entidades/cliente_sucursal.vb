Imports MySql.Data.MySqlClient

Partial Public Class cliente_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property zona_id As Integer
    Public Property Zona As zona
        Get
            Return Ref(Of zona)(NameOf(zona_id))
        End Get
        Set(value As zona)
            SetRef(NameOf(zona_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property direccion As String
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    Public Property Localidad As localidad
        Get
            Return Ref(Of localidad)(NameOf(localidad_id))
        End Get
        Set(value As localidad)
            SetRef(NameOf(localidad_id), value)
        End Set
    End Property
    Public Property localidad_id As Integer
    Public Property orden_reparto As String
    <TablaDB.NoColumna>
    Public Property vIdWebAdic As String
        Get
            Return getAdicional("id_web")
        End Get
        Set(value As String)
            setAdicional("id_web", value)
        End Set
    End Property
    Public Property baja As Date

    Public Property descripcion As String
    Public Property fecha_alta As Date
End Class
