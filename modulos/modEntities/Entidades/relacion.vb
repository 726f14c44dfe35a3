Imports MySql.Data.MySqlClient

Partial Public Class relacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property entidad_id As Integer
    Public Property cliente_id As Integer
    Public Property relacion As String
    ''' <summary>
    ''' Keyed by the literal "entidad_id_Destino" rather than NameOf. It is separate from
    ''' entidad_id, which is the relation's own entity.
    ''' </summary>
    Public Property Entidad_destino As entidad
        Get
            Return Ref(Of entidad)("entidad_id_Destino")
        End Get
        Set(value As entidad)
            SetRef("entidad_id_Destino", value)
        End Set
    End Property
    Public Property entidad_id_Destino As Integer
End Class
