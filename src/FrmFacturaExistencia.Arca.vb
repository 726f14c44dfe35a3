' Validates the selected point of sale against Arca and shows the result. The check runs when the
' form is shown, when the type or point-of-sale combo changes, on the conciliado key toggle, and
' from the retry button. Each query increments contadorConsultaArca and keeps that value as its
' own id. Its result is applied only if no later query or non-fiscal selection has bumped the
' counter since, so stale answers are dropped. With the banner, the query races a timeout; a late
' answer is then applied by a background continuation.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Math
Imports modEntities.cMedia
Imports modEstilos
Imports modEstilos.ClsEstilo

Imports Telerik.WinControls.Data
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI
Imports System.Threading.Tasks
Imports modEntities
Imports modFiscal
Imports MySqlX.XDevAPI.Common
Imports System.Reflection.Emit


Partial Public Class FrmFacturaExistencia

#Region "Eventos generales"

    Private Async Sub FrmFacturaCliente_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Me.cerrarPantalla AndAlso Not esFormularioHeredado Then
            Me.Close()
            Exit Sub
        End If

        ' Reubicar para que siempre quede visible
        PrepararBotonReintentarArca()

        colorComboOriginal = cbxPtoVta.BackColor

        abrioForm = True
        Me.AjustarAltoGrilla()

        CargarPtoVta()
        ' validacionInicialPendiente is cleared only after this awaited check, so the conciliado
        ' key toggle stays blocked during the startup query.
        Await ValidarPtoVtaArcaAsync(True)   ' con banner en el arranque
        validacionInicialPendiente = False
    End Sub

    Private Async Sub FrmFacturaExistencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Conciliado
        If ClsEstilo.PresionoPrueba(e) AndAlso permiteCambiarConciliado AndAlso Not cambiandoConciliado AndAlso Not validacionInicialPendiente Then
            ' Blocks re-entry while the validation below is awaited; Finally resets it even if the
            ' toggle or the query throws.
            cambiandoConciliado = True
            Try
                Me.AlternarConciliado()
                ' The new conciliado value doubles as conBanner, so the banner appears only when
                ' switching into conciliado.
                Await ValidarPtoVtaArcaAsync(Cls.Factura.conciliado, True)
            Finally
                cambiandoConciliado = False
            End Try

        End If
    End Sub


    Private Async Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged, cbxTipo.SelectedIndexChanged
        erpWarning.SetError(cbxPtoVta, Nothing)

        If refrescarPV AndAlso cbxPtoVta.Visible AndAlso cbxPtoVta.SelectedItem IsNot Nothing Then
            Dim ptoVta = DirectCast(cbxPtoVta.SelectedItem, pto_vta)

            If chkObservaciones.Visible Then chkObservaciones.Checked = ptoVta.vObservaciones

            If tipoComprobanteSeleccionado = "FACTURA" AndAlso ptoVta.conciliado AndAlso ptoVta.vEsFiscal AndAlso ptoVta.PtoVtaFiscal.pto_vta_id > 0 Then
                ' Mientras se inicializa el formulario o se suspende la validación, no se consulta a Arca.
                If Not inicializandoArca AndAlso Not suspenderValidacionArca Then
                    Await ValidarPtoVtaArcaAsync(False)
                End If
            Else
                ' Bumping the counter makes any pending Arca answer stale, so it cannot overwrite
                ' the non-fiscal state.
                contadorConsultaArca += 1
                MostrarEstadoArca(modFiscal.EstadoArca.Invisible, "")
                If Cls.Factura.EstadoFila = "N" Then
                    ObtenerUltimoNro()
                End If
            End If

            adecuarConsumidorFinal()

            VerificarTipoYValorIVA()
        End If
    End Sub

    Private Async Sub ValidarPtoVtaArcaEnSegundoPlano()
        Await ValidarPtoVtaArcaAsync(False)
    End Sub

    Private Async Function ValidarPtoVtaArcaAsync(conBanner As Boolean, Optional desdeF11 As Boolean = False) As Task
        Dim miId As Integer
        Dim pv As pto_vta

        Dim miTipoComp As String
        Dim miCodFiscal As tipo_comprobante_fiscal

        ' Taken before every early exit, so even a call that exits early invalidates earlier
        ' pending queries.
        contadorConsultaArca += 1
        miId = contadorConsultaArca
        pv = TryCast(Me.cbxPtoVta.SelectedItem, modEntities.pto_vta)
        If pv Is Nothing Then Exit Function

        If tipoComprobanteSeleccionado <> "FACTURA" OrElse Not pv.conciliado OrElse Not pv.vEsFiscal OrElse pv.PtoVtaFiscal.pto_vta_id <= 0 Then
            MostrarEstadoArca(modFiscal.EstadoArca.Invisible, "")
            Exit Function
        End If
        ' Only new rows ("N") get a number from Arca; existing invoices keep their current
        ' display.
        If Cls.Factura.EstadoFila <> "N" Then Exit Function

        ' Read on the UI thread before Task.Run, because the background task must not touch
        ' controls.
        miTipoComp = Me.cbxTipo.Text
        miCodFiscal = Me.Cls.Factura.tipo_factura

        MostrarEstadoArca(modFiscal.EstadoArca.Buscando, "")
        txtNroFact.Text = "…"

        If conBanner Then
            ' A parameter of 0 or less falls back to 5 seconds, for example a 5000 ms wait.
            Dim segundos As Integer = If(modEntities.cfg_Configuracion.Param_SEGUNDOS_ESPERA_CONEXION_ARCA > 0, modEntities.cfg_Configuracion.Param_SEGUNDOS_ESPERA_CONEXION_ARCA, 5)
            Me.frmBannerArca = FuncUtiles.CargarBarraDeProgreso("Conectando con Arca. Aguarde un instante…")
            Dim tareaArca = Task.Run(Function() pv.ObtenerDatosArca(miTipoComp, miCodFiscal))
            ' WhenAny does not cancel the Arca task; after a timeout it keeps running and is
            ' handed to the background continuation.
            Dim ganador = Await Task.WhenAny(tareaArca, Task.Delay(segundos * 1000))

            FuncUtiles.CerrarBarraDeProgreso(Me.frmBannerArca)
            Me.frmBannerArca = Nothing


            ' Checked after closing the banner, so the banner is closed even when this answer has
            ' gone stale.
            If miId <> contadorConsultaArca Then Exit Function
            If ganador Is tareaArca Then
                AplicarResultadoArca(pv, tareaArca.Result, True, desdeF11)
            Else
                MostrarEstadoArca(modFiscal.EstadoArca.TimeOut, "Sin respuesta de Arca…")
                ContinuarEsperaArcaEnSegundoPlano(tareaArca, pv, miId, True, desdeF11)
            End If
        Else
            ' Without the banner there is no timeout, so this waits as long as Arca takes.
            Dim resultado = Await Task.Run(Function() pv.ObtenerDatosArca(miTipoComp, miCodFiscal))
            If miId = contadorConsultaArca Then AplicarResultadoArca(pv, resultado, False, False)
        End If


        Exit Function

    End Function

    Private Async Sub ContinuarEsperaArcaEnSegundoPlano(tarea As Task(Of modFiscal.ResultadoArca), pv As modEntities.pto_vta, miId As Integer, avisarTemprano As Boolean, Optional desdeF11 As Boolean = False)
        ' Awaits the same task that lost the timed race, then re-checks the id, because newer
        ' queries may have started meanwhile.
        Dim resultado = Await tarea
        If miId <> contadorConsultaArca Then Return
        AplicarResultadoArca(pv, resultado, avisarTemprano, desdeF11)
    End Sub

    Private Async Sub btnReintentarArca_Click(sender As Object, e As EventArgs) Handles btnReintentarArca.Click
        ' A retry always shows the banner and its timeout.
        Await ValidarPtoVtaArcaAsync(True)
    End Sub


#End Region

End Class
