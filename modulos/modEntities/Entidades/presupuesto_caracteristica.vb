Imports MySql.Data.MySqlClient

Partial Public Class presupuesto_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Tracks one characteristic on a quote as a start and an end. Each side has its own date,
    ''' observation and user id. The characteristic is tied to its quote by presupuesto_id and
    ''' resolved through Caracteristica from caracteristica_id.
    ''' </summary>
    Public Property caracteristica_id As Integer
    Public Property fin As Date
    Public Property inicio As Date
    Public Property observacion_fin As String
    Public Property observacion_inicio As String
    Public Property presupuesto_id As Integer
    Public Property usuario_fin_id As Integer
    Public Property usuario_inicio_id As Integer
    Public Property Caracteristica As caracteristica
        Get
            ' Resolves the linked characteristic from caracteristica_id.
            Return Ref(Of caracteristica)(NameOf(caracteristica_id))
        End Get
        Set(value As caracteristica)
            SetRef(NameOf(caracteristica_id), value)
        End Set
    End Property
End Class
