Imports MySql.Data.MySqlClient

Partial Public Class pago_vale
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property
    Public Property cuotas As Integer
    Public Property entidad_id As Integer
    Public Property lstPagoValeLinea As List(Of pago_vale_linea)
        Get
            ' Lines are found by their literal "pago_vale_id" column; nothing here checks that
            ' their number matches cuotas.
            Return RefList(Of pago_vale_linea)("pago_vale_id")
        End Get
        Set(value As List(Of pago_vale_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lstTransferenciaLinea As List(Of transferencia_linea)
        Get
            ' transferencia_linea is listed by "pago_vale_id" here, while pago_tarjeta lists the
            ' same type by "pago_tarjeta_id".
            Return RefList(Of transferencia_linea)("pago_vale_id")
        End Get
        Set(value As List(Of transferencia_linea))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' The column that pago.PagoVale uses to find this row.
    ''' </summary>
    Public Property pago_id As Integer
End Class
