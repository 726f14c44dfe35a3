Imports MySql.Data.MySqlClient

Partial Public Class usuario_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property usuario_id As Integer
    Public Property sucursal_id As Integer

    Public Property Usuario As usuario
        Get
            ' Reads through a join of the tables in usuario's inheritance chain, entidad included,
            ' matched by id.
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property

End Class
