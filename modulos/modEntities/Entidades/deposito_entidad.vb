Imports MySql.Data.MySqlClient

Partial Public Class deposito_entidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property deposito_id As Integer
    Public Property entidad_id As Integer
    Public Property usuario_id As Integer
    ''' <summary>
    ''' Resolved from deposito_id. entidad_id and usuario_id have no reference properties and stay
    ''' plain ids.
    ''' </summary>
    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property

End Class
