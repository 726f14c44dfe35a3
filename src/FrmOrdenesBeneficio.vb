Public Class FrmOrdenesBeneficio
    Inherits Form
    Public Event RefreshNeeded()
End Class
