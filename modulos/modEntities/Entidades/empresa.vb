Imports MySql.Data.MySqlClient

Partial Public Class empresa
    Inherits TablaDB.ClsEntidadAbstract

    Public Property condicion_iva As String
    Public Property cuit As String
    Public Property marca As String
    Public Property razonsocial As String
    Public Property nombre As String

    ''' <summary>
    ''' The branches whose empresa_id equals this company's id. The setter stores the given list
    ''' with SetCache without querying.
    ''' </summary>
    Public Property Sucursales As List(Of sucursal)
        Get
            Return RefList(Of sucursal)("empresa_id")
        End Get
        Set(value As List(Of sucursal))
            SetCache(value)
        End Set
    End Property

End Class
