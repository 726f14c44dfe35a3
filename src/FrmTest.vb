' Prints numbered sample lines at 70 per page, with the field linea carrying the next line number
' from one PrintPage event to the next so each page resumes where the previous one stopped, and
' resetting it to 1 after the last page.
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Public Class FrmTest
    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub
    Dim linea As Integer = 1
    Private Sub FrmTest_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim customFont As System.Drawing.Font = New System.Drawing.Font("arial", 10)

        Dim y As Int32 = 20
        Dim NumeroDeLinea As Int32 = 0
        Dim MasPaginas As Boolean
        Dim NumeroDeLineaMaximo As Integer = 70
        For variable As Integer = linea To 150 Step 1
            e.Graphics.DrawString("Ejemplo de linea: " & linea, customFont, System.Drawing.Brushes.Black, 10, y)
            y += 15
            linea += 1
            NumeroDeLinea += 1
            If NumeroDeLinea = NumeroDeLineaMaximo Then
                MasPaginas = True

                Exit For
            End If
        Next
        If MasPaginas Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            linea = 1
        End If
        customFont.Dispose()



    End Sub
End Class
