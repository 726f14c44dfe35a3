Imports MySql.Data.MySqlClient

Partial Public Class comision_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Sucursal As sucursal
        Get
            ' Resolves the sucursal from sucursal_id. comision.lstComisionSucursal gathers these
            ' rows by comision_id.
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property sucursal_id As Integer
End Class
