Imports MySql.Data.MySqlClient

Partial Public Class sector
    Inherits TablaDB.ClsEntidadAbstract

    Public Property lst_Deposito As List(Of deposito)
        Get
            ' Rows of deposito whose sector_id equals this id, read once and cached; an unsaved
            ' sector (id 0) gets an empty list.
            Return RefList(Of deposito)("sector_id")
        End Get
        Set(value As List(Of deposito))
            SetCache(value)
        End Set
    End Property
    Public Property sucursal_id As Integer
    Public Property nombre As String
    Public Property tipo As String
End Class
