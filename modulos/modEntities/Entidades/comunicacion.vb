Imports MySql.Data.MySqlClient

Partial Public Class comunicacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comunicacion_estado_id As Integer
    Public Property comunicacion_cat_id As Integer
    Public Property entidad_id As Integer
    Public Property fecha_hora As Date
    Public Property Entidad As entidad
        Get
            ' Resolves the entidad from entidad_id by property name. Setting it writes that key
            ' through SetRef.
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property lst_ComunicacionLinea As List(Of comunicacion_linea)
        Get
            ' Lines whose comunicacion_id points here. Each line resolves this comunicacion back
            ' through the same column.
            Return RefList(Of comunicacion_linea)("comunicacion_id")
        End Get
        Set(value As List(Of comunicacion_linea))
            SetCache(value)
        End Set
    End Property

End Class
