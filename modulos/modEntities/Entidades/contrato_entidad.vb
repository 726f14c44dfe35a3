Imports MySql.Data.MySqlClient

Partial Public Class contrato_entidad
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Both references below are keyed by their id column through NameOf. Setting either one
    ''' updates its id through SetRef.
    ''' </summary>
    Public Property Contrato As contrato
        Get
            Return Ref(Of contrato)(NameOf(contrato_id))
        End Get
        Set(value As contrato)
            SetRef(NameOf(contrato_id), value)
        End Set
    End Property
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    ''' <summary>
    ''' contrato.lstContratoEntidad selects rows by this column.
    ''' </summary>
    Public Property contrato_id As Integer
    Public Property dias_carencia As Integer
    Public Property entidad_id As Integer
    Public Property fecha_alta As Date
    ''' <summary>
    ''' Kept in the adicionales text under "relacion" rather than in a column, so it is read and
    ''' written as plain text.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vRelacionAdic As String
        Get
            Return getAdicional("relacion")
        End Get
        Set(value As String)
            setAdicional("relacion", value)
        End Set
    End Property
End Class
