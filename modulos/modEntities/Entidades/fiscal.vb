Imports MySql.Data.MySqlClient

Partial Public Class fiscal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property LotesAbiertos As String
    Public Property Pto_vta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property baja As Date
    Public Property marca As String
    Public Property pto_vta_id As Integer
End Class
