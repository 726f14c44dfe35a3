Imports MySql.Data.MySqlClient

Partial Public Class pago_cuenta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property pago_id As Integer
    ''' <summary>
    ''' Key behind Banco_sucursal_cuenta.
    ''' </summary>
    Public Property banco_sucursal_cuenta_id As Integer
    Public Property fechahora As Date
    Public Property nro_referencia As String
    ''' <summary>
    ''' Ties this row to an orden_pago, read back through OrdenPago.
    ''' </summary>
    Public Property orden_pago_id As Integer
    Public Property Banco_sucursal_cuenta As banco_sucursal_cuenta
        Get
            Return Ref(Of banco_sucursal_cuenta)(NameOf(banco_sucursal_cuenta_id))
        End Get
        Set(value As banco_sucursal_cuenta)
            SetRef(NameOf(banco_sucursal_cuenta_id), value)
        End Set
    End Property
    Public Property OrdenPago As orden_pago
        Get
            Return Ref(Of orden_pago)(NameOf(orden_pago_id))
        End Get
        Set(value As orden_pago)
            SetRef(NameOf(orden_pago_id), value)
        End Set
    End Property
    Public Property lstMovimientoComprobante As List(Of movimiento_comprobante)
        Get
            ' movimiento_comprobante rows are listed by their literal "pago_cuenta_id" column,
            ' checked by no compiler.
            Return RefList(Of movimiento_comprobante)("pago_cuenta_id")
        End Get
        Set(value As List(Of movimiento_comprobante))
            SetCache(value)
        End Set
    End Property

    ''' <summary>
    ''' pago_id is read from both sides: this reference resolves the pago, and pago.PagoCuenta finds
    ''' this row by the same column.
    ''' </summary>
    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property

End Class
