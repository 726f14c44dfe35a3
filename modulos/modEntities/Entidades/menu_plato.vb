Imports MySql.Data.MySqlClient

Partial Public Class menu_plato
    Inherits TablaDB.ClsEntidadAbstract

    Public Property menu_id As Integer
    Public Property producto_id As Integer

    ''' <summary>
    ''' Reads through Ref and writes through SetRef using the menu_id column name, so that integer
    ''' column is the link both ways.
    ''' </summary>
    Public Property Menu As menu
        Get
            Return Ref(Of menu)(NameOf(menu_id))
        End Get
        Set(value As menu)
            SetRef(NameOf(menu_id), value)
        End Set
    End Property

End Class
