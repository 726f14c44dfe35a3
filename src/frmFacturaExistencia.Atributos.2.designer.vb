Partial Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

End Class
