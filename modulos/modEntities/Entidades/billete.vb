Imports MySql.Data.MySqlClient

Partial Public Class billete
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Face value, kept as Decimal so fractional amounts stay exact.
    ''' </summary>
    Public Property denominacion As Decimal
    Public Property moneda_id As Integer
    Public Property nro_serie As String

    ''' <summary>
    ''' Movements whose billete_id points at this note; the setter passes the given list to
    ''' SetCache.
    ''' </summary>
    Public Property lst_BilleteMovimiento As List(Of billete_movimiento)
        Get
            Return RefList(Of billete_movimiento)("billete_id")
        End Get
        Set(value As List(Of billete_movimiento))
            SetCache(value)
        End Set
    End Property

End Class
