Imports modEntities

''' <summary>Modifica un pago ya cargado en una factura: su forma de pago queda fija; al aceptar, el pago queda en Tag.</summary>
Public Class FrmPagoFactura
    Inherits FrmPago

    Public Sub New(ses As ClsVariablesSesion, pago As pago, importe As Decimal, esCobro As Boolean)
        MyBase.New(ses, pago, False, importe, Nothing, False, False, Nothing, esCobro)
        Text = "Modificar pago"
    End Sub
End Class
