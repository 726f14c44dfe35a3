Imports MySql.Data.MySqlClient

Partial Public Class comision_lista_precio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Lista_precio As lista_precio
        Get
            ' Resolves the price list from lista_precio_id. Setting it writes the key through
            ' SetRef.
            Return Ref(Of lista_precio)(NameOf(lista_precio_id))
        End Get
        Set(value As lista_precio)
            SetRef(NameOf(lista_precio_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property lista_precio_id As Integer
    Public Property Comision As comision
        Get
            ' Points back to the owning commission by comision_id, the same column
            ' comision.lstComisionListaPrecio filters on.
            Return Ref(Of comision)(NameOf(comision_id))
        End Get
        Set(value As comision)
            SetRef(NameOf(comision_id), value)
        End Set
    End Property
End Class
