Imports MySql.Data.MySqlClient

Partial Public Class comision_cliente_categoria
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cliente_Categoria As cliente_categoria
        Get
            ' Resolves the category from cliente_categoria_id.
            ' comision.lstComisionClienteCategoria gathers these rows by comision_id, so each row
            ' joins one commission to one client category.
            Return Ref(Of cliente_categoria)(NameOf(cliente_categoria_id))
        End Get
        Set(value As cliente_categoria)
            SetRef(NameOf(cliente_categoria_id), value)
        End Set
    End Property
    Public Property cliente_categoria_id As Integer
    Public Property comision_id As Integer
End Class
