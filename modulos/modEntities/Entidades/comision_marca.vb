Imports MySql.Data.MySqlClient

Partial Public Class comision_marca
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Marca As marca
        Get
            ' Resolves the brand from marca_id. comision.lstComisionMarca gathers these rows by
            ' comision_id.
            Return Ref(Of marca)(NameOf(marca_id))
        End Get
        Set(value As marca)
            SetRef(NameOf(marca_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property marca_id As Integer
End Class
