Imports MySql.Data.MySqlClient

Partial Public Class comunicacion_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comunicacion_id As Integer
    ''' <summary>
    ''' Each line carries its own entidad_id, separate from the parent comunicacion's entidad_id.
    ''' FillListByEntidad filters on this one.
    ''' </summary>
    Public Property entidad_id As Integer
    Public Property motivo_id As Integer
    Public Property observaciones As String
    Public Property usuario_id As Integer
    Public Property valoracion As Decimal
    Public Property Comunicacion As comunicacion
        Get
            Return Ref(Of comunicacion)(NameOf(comunicacion_id))
        End Get
        Set(value As comunicacion)
            SetRef(NameOf(comunicacion_id), value)
        End Set
    End Property

    Public Shared Function FillListByEntidad(entidadId As Integer, conn As MySqlConnection) As List(Of comunicacion_linea)
        ' Returns the lines for one entidad across all communications, matching entidad_id
        ' exactly.
        Return FillListBy(Of comunicacion_linea)(conn, "entidad_id", entidadId)
    End Function
    Public Property lst_Tarea As List(Of tarea)
        Get
            ' Tasks whose comunicacion_linea_id points to this line. Assigning the list goes
            ' through SetCache.
            Return RefList(Of tarea)("comunicacion_linea_id")
        End Get
        Set(value As List(Of tarea))
            SetCache(value)
        End Set
    End Property

End Class
