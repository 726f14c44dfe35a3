''' <summary>The report viewer screen: shows the report set in ReportViewer1, which can print it or save it as PDF.</summary>
Public Class FrmConsultaReports
    Inherits Form

    Public WithEvents ReportViewer1 As New Telerik.ReportViewer.WinForms.ReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Reporte"
        Size = New Size(900, 650)
        Controls.Add(ReportViewer1)
    End Sub

End Class
