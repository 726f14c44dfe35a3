Imports MySql.Data.MySqlClient

Partial Public Class comision_servicio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Comision As comision
        Get
            ' Points back to the owning commission through comision_id, the column
            ' comision.lstComisionServicio filters on.
            Return Ref(Of comision)(NameOf(comision_id))
        End Get
        Set(value As comision)
            SetRef(NameOf(comision_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            ' Resolves the service from servicio_id. Setting it writes that key through SetRef.
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property servicio_id As Integer
End Class
