Imports MySql.Data.MySqlClient

Partial Public Class comision_rubro
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Comision As comision
        Get
            ' Points back to the owning commission through comision_id, the column
            ' comision.lstComisionRubro filters on.
            Return Ref(Of comision)(NameOf(comision_id))
        End Get
        Set(value As comision)
            SetRef(NameOf(comision_id), value)
        End Set
    End Property
    Public Property Rubro As rubro
        Get
            ' Resolves the rubro from rubro_id by property name.
            Return Ref(Of rubro)(NameOf(rubro_id))
        End Get
        Set(value As rubro)
            SetRef(NameOf(rubro_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property rubro_id As Integer
End Class
