Imports MySql.Data.MySqlClient

''' <summary>Tarea que sale de una línea de comunicación con una entidad.</summary>
Partial Public Class tarea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comunicacion_linea_id As Integer
    Public Property entidad_id As Integer
    Public Property estado As String
    Public Property descripcion As String
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
End Class
