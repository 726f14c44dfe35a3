' Asks ARCA for the selected point of sale's next invoice number on a background task and applies
' the answer to the form, ignoring answers that are no longer current. The shared counter
' contadorConsultaArca goes up whenever a query starts. Each call keeps its own copy and applies
' its result only if the counter has not moved since. Points of sale that are not fiscal skip ARCA
' and take the number from the database. The first query waits behind a progress banner with a
' timeout; the retry button starts a new query.
#Region "Imports"

Imports modEntidad.modEntidad
Imports modEntities
Imports modFunciones.FuncChar
Imports modFunciones.FuncUtiles
Imports modFunciones.FuncConvert
Imports modFunciones.FuncReg
Imports modFunciones.FuncNumber
Imports modFunciones.FuncDeclaraciones
Imports modFunciones.FuncDate
Imports modFunciones.FuncReporting
Imports modFunciones.FuncExcel
Imports modFunciones.FuncArrays
Imports modFunciones.FuncColeccion
Imports System.Math
Imports Telerik.WinControls.UI
Imports modPermisos.Permisos
Imports modServicios
Imports modTarjeta.Tarjeta
Imports modStock.StockUtil
Imports modStock
Imports modProduccion
Imports modVentas.VentasUtil
Imports modLogistica.LogisticaUtil
Imports modComunicacion.ComunicacionUtil
Imports modEstilos.Estilos
Imports modTesoreria.Tesoreria
Imports modCuentas.Cuentas
Imports modWeb.WebUtil
Imports modEcom.EcomUtil
Imports modFiscal
Imports modWebServices
Imports modImagenes

#End Region

Partial Public Class FrmVentaAgilProdCant
    Inherits System.Windows.Forms.Form


#Region "ARCA Integration"

    ' --------------------------------------------------------------------------
    ' VerificarPtoVtaArcaAsync
    ' --------------------------------------------------------------------------
    Private Async Function VerificarPtoVtaArcaAsync(pv As pto_vta) As Task
        ' OrElse short-circuits, so a null pv never reaches vEsFiscal or PtoVtaFiscal.
        If pv Is Nothing OrElse Not pv.vEsFiscal OrElse pv.PtoVtaFiscal.pto_vta_id <= 0 Then
            If Not pv Is Nothing Then
                ' Raising the counter even here makes a pending ARCA query for a previously
                ' selected point of sale stale, so its late answer cannot overwrite the database
                ' number.
                contadorConsultaArca += 1
                MostrarEstadoArca(EstadoArca.Ninguno, "")
                ObtenerProximoNroFacturaDB(pv)
            End If
            Return
        End If

        ' Increment call counter to detect stale results
        contadorConsultaArca += 1
        Dim miId = contadorConsultaArca
        ' The combo text is read on the UI thread before the work moves to a pool thread.
        Dim tipoCfg = cbxTipo.Text

        ' Show visual feedback
        MostrarEstadoArca(EstadoArca.Consultando, "")
        txtNro.Text = "…"
        btnGuardarVenta.Enabled = False
        btnReintentarArca.Enabled = False

        ' After the Await, the code continues on the UI thread, so the counter check and control
        ' updates below run there.
        Dim result = Await Task.Run(Function() ConsultarArca(pv, tipoCfg))

        ' Discard if a newer call was started
        If miId <> contadorConsultaArca Then Return

        AplicarResultadoArca(pv, result)
    End Function

    ' --------------------------------------------------------------------------
    ' InicializarPtoVtaArcaAsync: Waits with timeout.
    ' --------------------------------------------------------------------------
    Private Async Function InicializarPtoVtaArcaAsync() As Task

        inicializando = False

        Dim pv = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pv Is Nothing Then Return
        If Not pv.vEsFiscal OrElse pv.PtoVtaFiscal.pto_vta_id <= 0 Then
            ObtenerProximoNroFacturaDB(pv)
            Return
        End If

        Dim segundos = cfg_Configuracion.Param_SEGUNDOS_ESPERA_CONEXION_ARCA
        ' A zero or negative setting falls back to 5 seconds; a setting of 3 gives
        ' Task.Delay(3000).
        If segundos <= 0 Then segundos = 5

        contadorConsultaArca += 1
        Dim miId = contadorConsultaArca
        Dim tipoCfg_ = cbxTipo.Text

        ' Show visual feedback
        MostrarEstadoArca(EstadoArca.Consultando, "")
        txtNro.Text = "…"  ' placeholder
        btnGuardarVenta.Enabled = False

        frmBannerArca = modFunciones.FuncUtiles.CargarBarraDeProgreso("Conectando con Arca. Aguarde un instante…")

        ' Launch task
        Dim tarea = Task.Run(Function() ConsultarArca(pv, tipoCfg_))

        ' Wait with timeout
        Dim tareaCompleta As Task = Await Task.WhenAny(tarea, Task.Delay(segundos * 1000))

        ' Close progress bar regardless of outcome
        modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBannerArca)
        frmBannerArca = Nothing

        ' Discard if a newer call was started
        If miId <> contadorConsultaArca Then Return

        ' WhenAny returns whichever task finished first, so identity with tarea means ARCA
        ' answered in time and Result will not block.
        If tareaCompleta Is tarea Then
            AplicarResultadoArca(pv, tarea.Result)
        Else
            btnGuardarVenta.Enabled = True
            MostrarEstadoArca(EstadoArca.Expirado, "Sin respuesta de Arca. Puede facturar en modo Prueba o reintentar.")
            ' The timed-out query is not cancelled. Saving is allowed again, and the answer is
            ' still applied later if no newer query has started.
            ContinuarEsperaArcaEnSegundoPlano(tarea, pv, miId)
        End If

    End Function

    ''' <summary>
    ''' Callers do not await this Async Sub, so the initializer returns while this keeps waiting; it
    ''' uses the same counter check as the other paths.
    ''' </summary>
    Private Async Sub ContinuarEsperaArcaEnSegundoPlano(tarea As Task(Of ResultadoArca),
                                                    pv As pto_vta,
                                                    miId As Integer)
        Dim result = Await tarea
        If miId <> contadorConsultaArca Then Return
        AplicarResultadoArca(pv, result)
    End Sub

    ' --------------------------------------------------------------------------
    ' btnReintentarArca_Click
    ' Manual retry handler — launches a fresh ARCA consultation on demand.
    ' --------------------------------------------------------------------------
    Private Async Sub btnReintentarArca_Click(sender As Object, e As EventArgs) Handles btnReintentarArca.Click
        Dim pv = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pv Is Nothing Then Return
        ' Remove from the error list so the user can move on if needed
        lstPVErrorAfip.RemoveAll(Function(x) x.id = pv.id)
        ' Starting this query raises the counter, so any answer still pending from an earlier
        ' timed-out wait is discarded.
        Await VerificarPtoVtaArcaAsync(pv)
    End Sub

#End Region

End Class
