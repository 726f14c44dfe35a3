Partial Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

End Class
