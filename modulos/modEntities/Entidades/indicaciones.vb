Imports MySql.Data.MySqlClient

Partial Public Class indicaciones
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The quantity and stock are Decimal, while idSector is text rather than an integer id.
    ''' </summary>
    Public Property cantidad As Decimal
    Public Property codigo As String
    Public Property desc_alias As String
    Public Property descripcion As String
    Public Property idSector As String
    Public Property tipo_unidad As String
    Public Property indicaciones_id As Integer
    ''' <summary>
    ''' RefList is asked by indicaciones_id, a column of this same type, so entries nest under a
    ''' parent row of this type; the setter only feeds SetCache.
    ''' </summary>
    Public Property lstIndicaciones As List(Of indicaciones)
        Get
            Return RefList(Of indicaciones)("indicaciones_id")
        End Get
        Set(value As List(Of indicaciones))
            SetCache(value)
        End Set
    End Property
    Public Property producto As String
    Public Property seleccionada As Boolean
    Public Property stock As Decimal
End Class
