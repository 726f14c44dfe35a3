Imports MySql.Data.MySqlClient

Partial Public Class proceso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property caja_operacion_id As Integer
    Public Property comprobante As String
    Public Property fecha_operacion As Date
    Public Property fechahora As Date
    Public Property lst_libro_diario As List(Of libro_diario)
        Get
            Return RefList(Of libro_diario)("proceso_id")
        End Get
        Set(value As List(Of libro_diario))
            SetCache(value)
        End Set
    End Property
    Public Property observacion As String
    Public Property sucursal_id As Integer
End Class
