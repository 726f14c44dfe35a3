Partial Class FrmVentaAgilProdCant
    Inherits System.Windows.Forms.Form

End Class
