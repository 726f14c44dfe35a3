Partial Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

End Class
