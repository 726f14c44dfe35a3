Partial Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

End Class
