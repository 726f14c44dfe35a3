Imports MySql.Data.MySqlClient

Partial Public Class caja_pto_vta
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' caja_id is the key that the Caja property below resolves by name, so the id and the Caja
    ''' object always point at the same row.
    ''' </summary>
    Public Property caja_id As Integer
    Public Property pto_vta_id As Integer
    Public Property Caja As caja
        Get
            Return Ref(Of caja)(NameOf(caja_id))
        End Get
        Set(value As caja)
            SetRef(NameOf(caja_id), value)
        End Set
    End Property
    Public Property Pto_vta As pto_vta
        Get
            ' Same pattern as Caja: NameOf keeps this link tied to pto_vta_id, even if that
            ' property is renamed.
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property

End Class
