Imports MySql.Data.MySqlClient

Partial Public Class propiedad_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' producto_stk.lst_PropiedadProducto_stk collects these rows by this column.
    ''' </summary>
    Public Property producto_stk_id As Integer
    Public Property propiedad_id As Integer
    ''' <summary>
    ''' Resolved and assigned through the propiedad_id key. The value for this unit is in valor.
    ''' </summary>
    Public Property Propiedad As propiedad
        Get
            Return Ref(Of propiedad)(NameOf(propiedad_id))
        End Get
        Set(value As propiedad)
            SetRef(NameOf(propiedad_id), value)
        End Set
    End Property
    Public Property valor As String
End Class
