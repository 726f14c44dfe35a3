Imports MySql.Data.MySqlClient

Partial Public Class pago_ctacte
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property
    Public Property comprobante As String
    Public Property cuotas As Integer
    Public Property pago_id As Integer
    Public Property vencimiento As Date
    Public Property interes As Decimal
    ''' <summary>La primera de las cuotas iguales del importe: lleva el resto del redondeo.</summary>
    Public Shared Function PrimerCuota(importe As Decimal, cuotas As Integer, moneda As moneda) As Decimal
        ' A single cuota, or a count of 0 or less, returns importe unchanged and skips the
        ' division.
        If cuotas <= 1 Then Return importe
        ' The other cuotas-1 each get the rounded share and the first takes the rest, so all
        ' cuotas sum exactly to importe: 100 in 3 gives 33.34, then 33.33 twice.
        Return importe - Math.Round(importe / cuotas, 2, MidpointRounding.AwayFromZero) * (cuotas - 1)
    End Function

    ''' <summary>El interés en pesos, a la cotización de la moneda del pago.</summary>
    Public Function vInteresPeso() As Decimal
        ' Decides by moneda_id = 0, while pago.vImportePeso decides by Moneda.id. The conversion
        ' itself is left to Moneda.Cotizar, with no rounding here.
        Return If(Pago.moneda_id = 0, interes, Pago.Moneda.Cotizar(interes))
    End Function

    Public Shared Function FillListByPagoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of pago_ctacte)
        ' A Nothing or empty list returns a new empty list without calling FillListBy.
        If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of pago_ctacte)
        Return FillListBy(Of pago_ctacte)(conn, "pago_id", ids)
    End Function

End Class
