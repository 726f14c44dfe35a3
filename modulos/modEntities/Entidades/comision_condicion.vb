Imports MySql.Data.MySqlClient

Partial Public Class comision_condicion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cuotas As Integer
    Public Property descripcion As String
    Public Property limite_inf As Decimal
    Public Property limite_sup As Decimal
    ''' <summary>
    ''' Gathered by comision_condicion_id, so one condition can belong to several commissions
    ''' through these link rows.
    ''' </summary>
    Public Property lstComision_ComisionCondicion As List(Of comision_comision_condicion)
        Get
            Return RefList(Of comision_comision_condicion)("comision_condicion_id")
        End Get
        Set(value As List(Of comision_comision_condicion))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' marca_id, producto_id, rubro_id and sucursal_id are plain ids here, with no Ref property to
    ''' resolve them.
    ''' </summary>
    Public Property marca_id As Integer
    Public Property objetivo As Decimal
    Public Property producto_id As Integer
    Public Property rubro_id As Integer
    Public Property sucursal_id As Integer
    Public Property tipo As String
End Class
