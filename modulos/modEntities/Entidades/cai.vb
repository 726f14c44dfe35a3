Imports MySql.Data.MySqlClient

Partial Public Class cai
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fecha As Date
    ''' <summary>
    ''' Lines of this CAI, matched on their cai_id; the setter stores the given list with SetCache.
    ''' </summary>
    Public Property lstCaiLinea As List(Of cai_linea)
        Get
            Return RefList(Of cai_linea)("cai_id")
        End Get
        Set(value As List(Of cai_linea))
            SetCache(value)
        End Set
    End Property
    Public Property notificar As String
    Public Property nro As String
    ''' <summary>
    ''' Expiry date, separate from fecha.
    ''' </summary>
    Public Property vencimiento As Date
End Class
