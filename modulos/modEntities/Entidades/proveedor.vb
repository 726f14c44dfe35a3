Imports MySql.Data.MySqlClient

Partial Public Class proveedor
    Inherits TablaDB.ClsEntidadAbstract

    Public Property ApellidoProv As String
    ''' <summary>
    ''' Resolved and assigned through the entidad_id key, so setting it goes through that key.
    ''' </summary>
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property entidad_id As Integer
    Public Property razon_social As String
End Class
