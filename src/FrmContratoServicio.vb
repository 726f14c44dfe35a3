' Designer-side part of a Windows form that declares two grid text columns and releases the form's
' component container before base disposal.
Imports modEntidad.ModEntidad
Imports System.ComponentModel
Imports modPermisos.ModPermisos
Imports modFunciones.ModFunciones
Imports modStock.ModStock
Imports modVentas.ClsContrato
Imports modVentas.ClsContrato.ClsContratoServicio
Imports modVentas.ModVentas
Imports modEntidad

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets this column's events be bound by Handles clauses elsewhere in the class.
    ''' </summary>
    Friend WithEvents costo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinSubtotal As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Variables"
#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose call, and only if the designer
            ' ever created the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes base disposal run even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
