' Declares, within the partial form class, a public nested delegate type whose signature is a Sub
' taking a single MotivoRefresh value.
Imports modEntidad.ClsFact
Imports modEntidad.ClsProd
Imports modEntidad.Clases
Imports modEntidad.Clases.ClsLista
Imports modEntities.ClsEnumerados
Imports modEntities.ModEntities
Imports modFiscal.AFIP_Fe_Param
Imports modFiscal.ClsFiscal
Imports modFunciones.ClsFunciones
Imports modLogistica
Imports modPermisos
Imports modPermisos.ClsPermisos
Imports modServicios.ClsModServ
Imports modTesoreria.clsAdmPagosVtas
Imports modTesoreria.ClsTesoreria
Imports modWebServices
Imports modRecursos.My.Resources.Resources
Imports System.Drawing.Drawing2D
Imports modFunciones

Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form


#Region "   DEFINICIONES"


    ''' <summary>
    ''' Any Sub that takes one MotivoRefresh argument and returns nothing matches this signature.
    ''' Because it is nested and public, outside code names it as
    ''' FrmAdmFacturasVta.RefreshNeededEventHandler.
    ''' </summary>
    Public Delegate Sub RefreshNeededEventHandler(motivo As modEntities.ClsEnumerados.MotivoRefresh)

#End Region

End Class
