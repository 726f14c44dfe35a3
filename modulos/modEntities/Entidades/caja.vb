Imports MySql.Data.MySqlClient

Partial Public Class caja
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Points of sale linked through caja_id; the setter passes the list to SetCache.
    ''' </summary>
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
    Public Property fecha_baja As Date

    ''' <summary>
    ''' True only when fecha_baja is after 1/1/1900 and on or before today; a future date still
    ''' counts as active.
    ''' </summary>
    Public ReadOnly Property vDadaDeBaja As Boolean
        Get
            Return fecha_baja > #1/1/1900# AndAlso fecha_baja <= Date.Today
        End Get
    End Property

    ''' <summary>Si las ventas exigen una caja abierta (parámetro USA CONTROL DE CAJA = 1).</summary>
    Public Shared Function UsaControlDeCaja() As Boolean
        ' Text comparison with "1"; any other value turns the control off.
        Return cfg_Configuracion.Param_USA_CONTROL_DE_CAJA = "1"
    End Function

End Class
