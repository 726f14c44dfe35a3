Imports MySql.Data.MySqlClient

Partial Public Class cliente_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property zona_id As Integer
    Public Property Zona As zona
        Get
            Return Ref(Of zona)(NameOf(zona_id))
        End Get
        Set(value As zona)
            SetRef(NameOf(zona_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property direccion As String
End Class
