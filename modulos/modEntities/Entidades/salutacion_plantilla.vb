Imports MySql.Data.MySqlClient

Partial Public Class salutacion_plantilla
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' New templates start active; any nonzero stored value reads back as True.
    ''' </summary>
    Public Property activo As Boolean = True

    Public Property salutacion_categoria_id As Integer
    Public Property Salutacion_categoria As salutacion_categoria
        Get
            ' Never returns Nothing: with salutacion_categoria_id at 0 it gives a new, unread
            ' category whose id is 0.
            Return Ref(Of salutacion_categoria)(NameOf(salutacion_categoria_id))
        End Get
        Set(value As salutacion_categoria)
            SetRef(NameOf(salutacion_categoria_id), value)
        End Set
    End Property

End Class
