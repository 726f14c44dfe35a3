Option Compare Text

Partial Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblDeudaAVencer As System.Windows.Forms.Label
    Friend WithEvents lblDeudaVencida As System.Windows.Forms.Label
    Protected Friend WithEvents btnMasOpciones As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsdMasOpciones As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents btnModificarEquipoVehiculo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnEstadoEquipo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnVueltaAuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnImagenesEquipoVehiculo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbxAutorizarModifVencimientoPresu As PictureBox
    Friend WithEvents gbxTrabajo As GroupBox
    Friend WithEvents lblInfoRetiroPosterior As Label
    Friend WithEvents btnAgregarGarantia As ToolStripMenuItem
    Friend WithEvents gbxTiendaPuntos As GroupBox
    Friend WithEvents spcAgrLineaGrilla As SplitContainer
    Private WithEvents btnReintentarArca As Button


    <Obsolete("")>
    Public Sub New()
        InitializeComponent()
        If modEntities.ClsVariablesSesion.Instancia.Usuario.superusuario Then
            MessageBox.Show("Obsoleto. Ver: Caso A.")
        End If
        Constructor("PRESUPUESTO,PREFACTURA", mostrarPrecios, True, Nothing)
    End Sub

    <Obsolete("Utilizar: New(lstOrden, strComprobantesPermitidos,mostrarImportes,conciliado,otraEntidad,registrarSenia)")>
    Public Sub New(lstOrden As List(Of modEntities.orden), conciliado As Boolean, Optional otraEntidad As modEntities.entidad = Nothing)
        InitializeComponent()
        If modEntities.ClsVariablesSesion.Instancia.Usuario.superusuario Then
            MessageBox.Show("Obsoleto. Ver: Caso B.")
        End If
        Cls.lstOrden = lstOrden
        Constructor(tipoComprobanteSeleccionado, mostrarPrecios, conciliado, otraEntidad)
        Cls.CargarFacturaOrdenesVehiculos(conciliado, otraEntidad, False)
    End Sub
End Class
