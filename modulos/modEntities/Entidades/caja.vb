Imports MySql.Data.MySqlClient

Partial Public Class caja
    Inherits TablaDB.ClsEntidadAbstract

    Public Property lstCajaPtoVta As List(Of caja_pto_vta)
        Get
            Return RefList(Of caja_pto_vta)("caja_id")
        End Get
        Set(value As List(Of caja_pto_vta))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property sucursal_id As Integer
End Class
