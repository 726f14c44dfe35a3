Imports modContratosServicio.modEntidades
Imports modProductos.modEntidades

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "Variables generales"

#End Region

End Class
