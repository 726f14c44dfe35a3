Imports MySql.Data.MySqlClient

Partial Public Class deposito
    Inherits TablaDB.ClsEntidadAbstract

    Public Property sector_id As Integer
    Public Property Sector As sector
        Get
            Return Ref(Of sector)(NameOf(sector_id))
        End Get
        Set(value As sector)
            SetRef(NameOf(sector_id), value)
        End Set
    End Property
    Public Property nombre As String
    Public Property sucursal_id As Integer

End Class
