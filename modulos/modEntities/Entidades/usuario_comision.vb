Imports MySql.Data.MySqlClient

Partial Public Class usuario_comision
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Comision As comision
        Get
            Return Ref(Of comision)(NameOf(comision_id))
        End Get
        Set(value As comision)
            SetRef(NameOf(comision_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    ''' <summary>
    ''' Defaults to a real date rather than Date.MinValue, so it is saved as that date, not NULL. A
    ''' NULL read back becomes Date.MinValue.
    ''' </summary>
    Public Property fecha_baja As Date = #1/1/1900#
    Public Property usuario_id As Integer
End Class
