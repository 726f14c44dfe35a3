Partial Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

End Class
