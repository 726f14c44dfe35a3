Partial Class FrmNotaCD
    Inherits System.Windows.Forms.Form

End Class
