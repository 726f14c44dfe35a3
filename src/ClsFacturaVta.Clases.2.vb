' Declares, inside the partial ClsFacturaVta class, the nested data holder RubroInfo, which groups
' a comision_id, a descripcion, objetivo and venta amounts and a list of rubro items.
Imports System.Collections.Generic
Imports modEntities.ClsDatos
Imports modEntities.My.Resources
Imports modEntities
Imports modEntidad.ClsCredito
Imports modEntidad.ClsCreditos
Imports modPermisos.ClsPermiso
Imports modReportes.ClsRptFactura
Imports modFunciones.ClsFunciones
Imports modProduccion
Imports modReportes
Imports modFiscal
Imports modTesoreria
Imports modTarjeta
Imports System.Drawing.Printing
Imports modServicios
Imports modWebServices.ClsTucuman
Imports modCuentas.ClsMovimiento
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Clases"
    Partial Public Class RubroInfo
        Public Property comision_id As Integer
        Public Property descripcion As String
        ''' <summary>
        ''' objetivo and venta are Decimal auto-properties, so until assigned they read as 0.
        ''' </summary>
        Public Property objetivo As Decimal
        Public Property venta As Decimal
        ''' <summary>
        ''' The auto-property has no initializer, so rubros is Nothing until a list is assigned;
        ''' adding items before that throws a NullReferenceException.
        ''' </summary>
        Public Property rubros As List(Of rubro)
    End Class
#End Region
End Class
