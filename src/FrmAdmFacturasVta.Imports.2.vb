Imports System.ComponentModel
Imports modConstantes
Imports modContabilidad.ClsAsientoModelo
Imports modEntities
Imports modEstilos
Imports modFiscal.ClsFacturaElect
Imports modFunciones
Imports modStock
Imports modTesoreria.ClsRecibo
Imports modVentas.ClsExportarComprobanteExcel
Imports System.Math
Imports modVentas.ClsFacturaVta.ClsNCredConcepto
Imports modWebServices
Imports modProduccion
Imports Telerik.ReportViewer.WinForms
Imports modImagenes
Imports Telerik.Reporting
Imports modFiscal
Imports modEcom.ClsRestOESup
Imports modLogistica.ClsEnvio
Imports modComunicacion
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports modRecursos

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

End Class
