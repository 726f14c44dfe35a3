Imports MySql.Data.MySqlClient

Partial Public Class equipo_estado
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Resolved from equipo_id. equipo.lstEquipoEstado selects rows by the same column.
    ''' </summary>
    Public Property Equipo As equipo
        Get
            Return Ref(Of equipo)(NameOf(equipo_id))
        End Get
        Set(value As equipo)
            SetRef(NameOf(equipo_id), value)
        End Set
    End Property
    Public Property equipo_id As Integer
    ''' <summary>
    ''' Delegates to the base Fill with the given id and connection and returns its success flag.
    ''' </summary>
    Public Function FillByequipo_estado(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
