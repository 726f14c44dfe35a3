Imports System.IO.File
Imports System.Math
Imports modComunicacion
Imports modEcom
Imports modEntidad
Imports modEntities
Imports modFiscal
Imports modPermisos
Imports modRecursos
Imports modReportes
Imports modServicios
Imports modStock
Imports modTarjeta
Imports modTesoreria
Imports modWebServices
Imports MySql.Data.MySqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

#Region "Declaraciones"

#End Region

End Class
