''' <summary>
''' Uses modStock.ClsPromocion's behaviour under this name, adding no members.
''' </summary>
Public Class ClsPromocion
    Inherits modStock.ClsPromocion

End Class
