Imports Telerik.Reporting

Imports Newtonsoft.Json
Imports modEntities
Imports modEntities.ClsEnumerados

Imports modFunciones
Imports modWebServices

Imports System.Windows.Forms
Imports System.Drawing
Imports modFiscal
Imports System.Data.SqlClient

Imports modStock
Imports modCuentas

Imports modImagenes


Imports modEcom
Imports modServicios
Imports modPermisos
Imports modEstilos

Imports System.Runtime.InteropServices
Imports modLogistica

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''Parte 1 del form.

    'Requerido por el Diseñador de Windows Forms

    '-----Considerando a eliminar
    '-----

    ' Estado visual del banner de ARCA

    ' Almacena el valor original de spcArriba.Top






End Class
