Imports MySql.Data.MySqlClient

Partial Public Class pago_gift_card
    Inherits TablaDB.ClsEntidadAbstract

    Public Property pago_id As Integer
    Public Property gift_card_id As Integer
    ''' <summary>
    ''' Resolves gift_card_id. pago.PagoGiftCard reaches this row by pago_id, so a pago leads to its
    ''' gift_card in two steps.
    ''' </summary>
    Public Property GiftCard As gift_card
        Get
            Return Ref(Of gift_card)(NameOf(gift_card_id))
        End Get
        Set(value As gift_card)
            SetRef(NameOf(gift_card_id), value)
        End Set
    End Property

End Class
