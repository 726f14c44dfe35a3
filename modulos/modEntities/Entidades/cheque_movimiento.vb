Imports MySql.Data.MySqlClient

Partial Public Class cheque_movimiento
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cheque As cheque
        Get
            ' Resolved through cheque_id. cheque.lstChequeMovimiento gathers movements by this
            ' same column, so this is its inverse.
            Return Ref(Of cheque)(NameOf(cheque_id))
        End Get
        Set(value As cheque)
            SetRef(NameOf(cheque_id), value)
        End Set
    End Property
    Public Property cheque_id As Integer
    ''' <summary>
    ''' cheque.v_UltimoMovimientoSuc sorts by this value, newest first, and filters on sucursal_id
    ''' to pick a branch's latest movement.
    ''' </summary>
    Public Property fechahora As Date
    Public Property libro_diario_id As Integer
    Public Property movimiento_estado_id As Integer
    Public Property sucursal_id As Integer
    Public Property LibroDiario As libro_diario
        Get
            Return Ref(Of libro_diario)(NameOf(libro_diario_id))
        End Get
        Set(value As libro_diario)
            SetRef(NameOf(libro_diario_id), value)
        End Set
    End Property
    Public Property caja_operacion_id As Integer
    ''' <summary>
    ''' cheque.FillListByEntidad follows pago_id to a pago and then to its factura to find a
    ''' client's cheques, so a movement with no pago is not counted there.
    ''' </summary>
    Public Property pago_id As Integer
    Public Property pago_prov_id As Integer
    Public Property factura_linea_id As Integer

    Public Property Movimiento_estado As movimiento_estado
        Get
            Return Ref(Of movimiento_estado)(NameOf(movimiento_estado_id))
        End Get
        Set(value As movimiento_estado)
            SetRef(NameOf(movimiento_estado_id), value)
        End Set
    End Property

End Class
