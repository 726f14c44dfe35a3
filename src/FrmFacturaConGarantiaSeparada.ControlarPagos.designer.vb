Partial Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

End Class
