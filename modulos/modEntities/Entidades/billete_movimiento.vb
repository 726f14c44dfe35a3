Imports MySql.Data.MySqlClient

Partial Public Class billete_movimiento
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Id of the note; Billete below reads and sets through this field.
    ''' </summary>
    Public Property billete_id As Integer
    Public Property proceso_id As Integer
    Public Property sucursal_id As Integer
    Public Property tipo As String
    ''' <summary>
    ''' Getter and setter both pass NameOf(billete_id), so renaming that field keeps this reference
    ''' in step.
    ''' </summary>
    Public Property Billete As billete
        Get
            Return Ref(Of billete)(NameOf(billete_id))
        End Get
        Set(value As billete)
            SetRef(NameOf(billete_id), value)
        End Set
    End Property

End Class
