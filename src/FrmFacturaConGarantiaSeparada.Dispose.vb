' Frees the form's designer-created components when the form is disposed, then passes the rest of
' the cleanup to the base Form class.
Imports modEntities
Imports modEntidad
Imports modFunciones
Imports modPermisos
Imports modEstilos
Imports modRecursos
Imports modFiscal
Imports modEcom
Imports modLogistica
Imports modTesoreria
Imports modCuentas
Imports modCuentas.clsCuentas
Imports modTarjeta
Imports modVentas.FrmFacturaVta

Imports modComunicacion
Imports modImagenes
Imports modServicios
Imports modTarjeta.clsPromos
Imports modTarjeta.Promociones
Imports modVentas.clsVentas
Imports modEntidad.clsEntidadesComerciales
Imports modProduccion.clsPedidosTrabajo
Imports modWebServices
Imports modProduccion.clsTrabajosOrdenes
Imports modStock
Imports modReportes
Imports Telerik.WinControls.UI
Imports System.ComponentModel.Design
Imports Newtonsoft.Json
Imports UC_FechaAmigable
Imports modTarjeta.FrmPromoConArbol
Imports System.Data.SqlClient
Imports modTarjeta.Promociones.ClsPromociones
Imports modVentas.ClsVentas.TipoMovimientoDuplicado


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only when disposing is True, meaning the call came from
            ' Dispose rather than from finalization. The container can be Nothing when the
            ' designer created no components, so it is checked first.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base Form cleanup still runs even if disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
