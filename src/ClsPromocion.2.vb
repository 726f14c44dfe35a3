''' <summary>
''' Inherits all behavior of modStock.ClsPromocion unchanged, adding no members of its own.
''' </summary>
Public Class ClsPromocion
    Inherits modStock.ClsPromocion
End Class
