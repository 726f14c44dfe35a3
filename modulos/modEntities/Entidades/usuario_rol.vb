Imports MySql.Data.MySqlClient

Partial Public Class usuario_rol
    Inherits TablaDB.ClsEntidadAbstract

    Public Property usuario_id As Integer
    Public Property rol_id As Integer

    Public Property Rol As rol
        Get
            ' The cached Rol is reused while rol_id matches; vRoles in usuario reads nombre from
            ' it for each role row.
            Return Ref(Of rol)(NameOf(rol_id))
        End Get
        Set(value As rol)
            SetRef(NameOf(rol_id), value)
        End Set
    End Property

End Class
