' Tests a point-of-sale record against a stored reconciled flag and voucher value through
' Coincide.
Option Strict Off
Option Explicit On

Imports Telerik.WinControls.Data
Imports modProduccion.ClsProduccion
Imports modComunicacion.ClsMail
Imports modCuentas
Imports modEntities
Partial Public Class ClsFacturaVta
	Inherits modEntities.ClsMain
    Partial Friend NotInheritable Class PtoVtaFiltro
        Public FiltroConciliado As Boolean
		Public FiltroComprobante As String

        ''' <summary>
        ''' Matches only if conciliado equals FiltroConciliado and hasAdicional accepts
        ''' FiltroComprobante under "COMPROBANTE"; AndAlso skips that call when the flags differ.
        ''' </summary>
        Friend Function Coincide(pt As modEntities.pto_vta) As Boolean
            Return pt.conciliado = FiltroConciliado AndAlso pt.hasAdicional("COMPROBANTE", FiltroComprobante)
        End Function
    End Class
	
End Class
