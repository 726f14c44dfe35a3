Partial Class FrmPedido
    Inherits System.Windows.Forms.Form


End Class
