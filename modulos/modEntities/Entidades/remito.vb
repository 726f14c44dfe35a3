Imports MySql.Data.MySqlClient

Partial Public Class remito
    Inherits TablaDB.ClsEntidadAbstract

    Public Property anulado As Integer
    Public Property lst_RemitoLinea As List(Of remito_linea)
        Get
            Return RefList(Of remito_linea)("remito_id")
        End Get
        Set(value As List(Of remito_linea))
            SetCache(value)
        End Set
    End Property
End Class
