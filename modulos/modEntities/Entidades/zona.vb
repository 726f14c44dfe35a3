Imports MySql.Data.MySqlClient

Partial Public Class zona
    Inherits TablaDB.ClsEntidadAbstract

    Public Property lstClienteSucursal As List(Of cliente_sucursal)
        Get
            ' cliente_sucursal rows whose zona_id is this zone's id. Assigning a list replaces the
            ' cache without writing anything to the database.
            Return RefList(Of cliente_sucursal)("zona_id")
        End Get
        Set(value As List(Of cliente_sucursal))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property codigo As String
    Public Property importe As Decimal
End Class
