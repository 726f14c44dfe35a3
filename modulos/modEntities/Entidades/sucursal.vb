Imports MySql.Data.MySqlClient

Partial Public Class sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property empresa_id As Integer

    Public Property Empresa As empresa
        Get
            Return Ref(Of empresa)(NameOf(empresa_id))
        End Get
        Set(value As empresa)
            SetRef(NameOf(empresa_id), value)
        End Set
    End Property

End Class
