Imports MySql.Data.MySqlClient

Partial Public Class pago_vale_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Points back to the pago_vale through pago_vale_id, the same column its lstPagoValeLinea
    ''' lists by.
    ''' </summary>
    Public Property Pago_vale As pago_vale
        Get
            Return Ref(Of pago_vale)(NameOf(pago_vale_id))
        End Get
        Set(value As pago_vale)
            SetRef(NameOf(pago_vale_id), value)
        End Set
    End Property
    Public Property cobrado As Boolean
    ''' <summary>
    ''' Numbers one line; nothing here ties it to pago_vale.cuotas.
    ''' </summary>
    Public Property cuota As Integer
    Public Property importe As Decimal
    Public Property nro_comprobante As Integer
    Public Property pago_vale_id As Integer
    Public Property vencimiento As Date
End Class
