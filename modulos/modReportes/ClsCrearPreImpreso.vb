Imports modEntities

''' <summary>Prints an invoice straight to the default printer, on the branch's pre-printed forms.</summary>
Public Class ClsCrearPreImpreso
    Private ReadOnly Sesion As ClsVariablesSesion

    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    Public Sub ImprimirFactura(f As factura)
        Dim rpt As New rptFacturaNoConciliada
        rpt.CargarDatos(Sesion, f)
        ClsReportes.ImprimirDirecto(rpt, "")
    End Sub
End Class
