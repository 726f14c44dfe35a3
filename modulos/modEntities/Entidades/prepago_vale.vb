Imports MySql.Data.MySqlClient

Partial Public Class prepago_vale
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Voucher detail of a prefactura payment, joined by prefactura_pago_id. Its installment lines
    ''' sit in prepago_vale_linea.
    ''' </summary>
    Public Property cuotas As Integer
    Public Property entidad_id As Integer
    Public Property prefactura_pago_id As Integer
    Public Property lstPrepagoValeLinea As List(Of prepago_vale_linea)
        Get
            ' Returns the lines whose prepago_vale_id matches this voucher.
            Return RefList(Of prepago_vale_linea)("prepago_vale_id")
        End Get
        Set(value As List(Of prepago_vale_linea))
            SetCache(value)
        End Set
    End Property
End Class
