' Manages the point-of-sale combo of the invoice form and, for electronic-invoice points of sale,
' checks them against Arca. Load fills the combo and runs a first validation with a waiting
' banner. Later selection changes either revalidate with Arca or, for manual points of sale,
' reserve the next internal number. ValidarPtoVtaArcaAsync runs AutorizarFacturaSegunTipoFactura
' on a worker thread and applies its result through AplicarResultadoArca. A shared counter,
' contadorConsultaArca, makes sure only the newest query's result reaches the form.
Option Compare Text

Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports MySql.Data

Imports modEntities
Imports modFiscal
Imports modEstilos.ModEstilos
Imports modEntities.modEntidades
Imports modFunciones.FuncGrilla
Imports modFunciones.FuncTexto
Imports modFunciones.FuncFechas
Imports modFunciones.FuncReportes
Imports modFunciones.FuncSistema
Imports modFunciones.FuncConvert
Imports modFunciones.FuncABM
Imports modFunciones.FuncCtrl
Imports modFunciones.FuncUtiles
Imports modTesoreria.ModTesoreria
Imports modTarjeta.ModTarjeta
Imports modFiscal.ModFiscal
Imports modFiscal.FuncFiscal
Imports modServicios.ModServicios
Imports modEntidad.ModEntidad
Imports modEcom.modEcommerce


Imports System.Windows.Forms.ToolTip
Imports modLogistica.ModLogistica
Imports MySql.Data.MySqlClient.MySqlException
Imports modEntidad.ModEntidad.EntidadErrores
Imports modEntidad.ModEntidad.Entidad
Imports Telerik.WinControls.UI
Imports modEcom.FuncEcom
Imports modFiscal.FuncWs_Fiscal


Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Private Async Sub FrmFacturaExistencia_Load(sender As Object, e As EventArgs)
        ' When cerrarPantalla is set on a non-inherited form, the form closes at once and no point
        ' of sale is loaded or validated.
        If cerrarPantalla AndAlso Not esFormularioHeredado Then Me.Close() : Exit Sub
        PrepararBotonReintentarArca()
        colorComboOriginal = cbxPtoVta.BackColor
        abrioForm = True
        Call CargarPtoVta()
        ' True turns on the banner and the timeout, and validacionInicialPendiente is cleared only
        ' after this first validation finishes.
        Await ValidarPtoVtaArcaAsync(True)
        validacionInicialPendiente = False
    End Sub

    Private Async Sub cbxPtoVta_SelectedValueChanged(sender As Object, e As EventArgs)

        erpWarning.SetError(cbxPtoVta, Nothing)


        If refrescarPV Then
            If cbxPtoVta.Visible AndAlso cbxPtoVta.SelectedItem IsNot Nothing Then
                Dim pvta As pto_vta = CType(cbxPtoVta.SelectedItem, pto_vta)
                If chkObservaciones.Visible Then chkObservaciones.Checked = pvta.vObservaciones

                Dim esComprobanteConFE As Boolean
                ' This is the same electronic-invoice test as in ValidarPtoVtaArcaAsync, so the
                ' two must be changed together.
                esComprobanteConFE = tipoComprobanteSeleccionado = "FACTURA" AndAlso
                                     pvta.conciliado AndAlso
                                     pvta.vEsFiscal AndAlso
                                     pvta.PtoVtaFiscal.pto_vta_id > 0

                ' While inicializandoArca is set, no Arca query starts from a selection change.
                If esComprobanteConFE Then
                    ' Punto de venta de Factura Electrónica
                    ' - Conecta con AFIP para validar
                    If Not inicializandoArca Then Await ValidarPtoVtaArcaAsync(False)
                Else
                    ' Punto de venta de Factura Manual Interna.
                    ' - Obtiene Último Número Interno.  Bloquea el número.
                    If Cls.Factura.EstadoFila = "N" Then ObtenerUltimoNro()
                End If

                ' Because the validation is awaited, consumer-final and VAT adjustments run only
                ' after the Arca result or internal number is in place.
                adecuarConsumidorFinal()

                VerificarTipoYValorIVA()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts a validation without the banner and returns no task, so the caller can neither await
    ''' it nor see its exceptions.
    ''' </summary>
    Private Async Sub RevalidarPtoVtaArca()
        Await ValidarPtoVtaArcaAsync(False)
    End Sub


    Private Async Function ValidarPtoVtaArcaAsync(Optional habilitarEsperaArca As Boolean = False) As System.Threading.Tasks.Task
        Dim pvta As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pvta Is Nothing Then Exit Function

        Dim esComprobanteConFE As Boolean
        esComprobanteConFE = tipoComprobanteSeleccionado = "FACTURA" AndAlso
                             pvta.conciliado AndAlso
                             pvta.vEsFiscal AndAlso
                             pvta.PtoVtaFiscal.pto_vta_id > 0

        If Not esComprobanteConFE Then
            MostrarEstadoArca(EstadoArca.Ninguno, "")
            Exit Function
        End If

        ' Only new rows (EstadoFila "N") are queried, so saved invoices keep their number.
        If Cls.Factura.EstadoFila <> "N" Then Exit Function

        ' Each call takes a ticket from the counter. If query 3 is still running when the user
        ' picks another point of sale and query 4 starts, query 3 later sees 3 <> 4 and its result
        ' is dropped.
        contadorConsultaArca += 1
        Dim miConsulta As Integer = contadorConsultaArca
        ' Combo and invoice values are copied on the UI thread before Task.Run, so the worker
        ' never reads controls.
        Dim miTipo As String = cbxTipo.Text
        Dim miTipoFactura As String = Cls.Factura.tipo_factura

        MostrarEstadoArca(EstadoArca.Consultando, "")
        txtNroFact.Text = "…"

        If habilitarEsperaArca Then
            Dim segs As Integer = cfg_Configuracion.Param_SEGUNDOS_ESPERA_CONEXION_ARCA
            ' Zero or negative settings fall back to 5 seconds, so a setting of 8 waits 8000 ms.
            If segs <= 0 Then segs = 5
            frmBannerArca = CargarBarraDeProgreso("Conectando con Arca. Aguarde un instante…")

            Dim tareaArca = Task.Run(Function() AutorizarFacturaSegunTipoFactura(pvta, miTipo, miTipoFactura))
            ' WhenAny returns whichever finishes first, and a timeout does not cancel the Arca
            ' task.
            Dim tareaFinal = Await Task.WhenAny(tareaArca, Task.Delay(segs * 1000))

            CerrarBarraDeProgreso(frmBannerArca)
            frmBannerArca = Nothing

            ' The banner is closed before the ticket check, so a stale query never leaves it open.
            If miConsulta <> contadorConsultaArca Then Exit Function

            If tareaFinal Is tareaArca Then
                ' The task has already finished, so Result returns at once without blocking.
                AplicarResultadoArca(pvta, tareaArca.Result, True)
            Else
                MostrarEstadoArca(EstadoArca.ErrorTimeout, "Sin respuesta de Arca…")
                ' The Arca task keeps running, and its result is still applied later if no newer
                ' query has started.
                ContinuarEsperaArcaEnSegundoPlano(tareaArca, pvta, miConsulta, True)
            End If

        Else
            ' Without the banner there is no time limit, and the form waits as long as Arca takes.
            Dim resultado As ResultadoArca = Await Task.Run(Function() AutorizarFacturaSegunTipoFactura(pvta, miTipo, miTipoFactura))
            If miConsulta <> contadorConsultaArca Then Exit Function
            AplicarResultadoArca(pvta, resultado, False)
        End If

    End Function

    Private Async Sub ContinuarEsperaArcaEnSegundoPlano(tareaArca As System.Threading.Tasks.Task(Of ResultadoArca), pvta As pto_vta, miConsulta As Integer, Optional mostrarUltimoNumero As Boolean = False)
        Dim resultado As ResultadoArca = Await tareaArca
        ' The ticket is checked again because other queries may have started during the long wait.
        If miConsulta <> contadorConsultaArca Then Exit Sub
        AplicarResultadoArca(pvta, resultado, mostrarUltimoNumero)
    End Sub

    Private Async Sub btnReintentarCAEA_Click(sender As Object, e As EventArgs)
        ' A retry uses the banner path with its timeout, as the first validation on load does.
        Await ValidarPtoVtaArcaAsync(True)
    End Sub

End Class
