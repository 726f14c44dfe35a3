' Finishes the form's disposal by releasing its designer component container before passing
' cleanup to the base form.
Imports Telerik.WinControls.UI
Imports System.Data.Entity
Imports System.Data.Entity.Validation
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modEntidad
Imports modFunciones
Imports modServicios
Imports modStock
Imports modReportes
Imports modFiscal
Imports System.ComponentModel
Imports modVentas.ClsPedido.ResCliqueSave
Imports modPermisos.ClsPermiso.Accion

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmPedido
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose call, not from the finalizer,
            ' and only if the designer created any.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form's cleanup runs even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms

#Region "Ini"

#End Region
End Class
