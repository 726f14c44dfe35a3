Imports System.Math
Imports System.Drawing.Color
Imports modEntidad.Entidades
Imports modEntities
Imports modEstilos
Imports modFiscal
Imports modFunciones.FuncUtiles
Imports modFunciones.FuncLista
Imports modPermisos
Imports modReportes.clsReportes
Imports modServicios
Imports modTesoreria

Partial Public Class FrmVentaAgilProdCant
    Inherits Form

    Private Async Function ObtenerDatosPtoVta() As Task
        inicializando = False

        Dim pto As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)

        If pto Is Nothing Then Exit Function

        If pto.vEsFiscal AndAlso pto.PtoVtaFiscal.pto_vta_id > 0 Then

            Dim vSegundosEsperaConexionArca As Integer = cfg_Configuracion.Param_SEGUNDOS_ESPERA_CONEXION_ARCA
            ' A zero or negative setting falls back to 5 seconds, so the wait is 5000 ms.
            If vSegundosEsperaConexionArca <= 0 Then vSegundosEsperaConexionArca = 5

            contadorConsultaArca += 1
            Dim miContador As Integer = contadorConsultaArca

            '+ Capturo el tipo seleccionado antes de invocar a Arca para que 
            '+ si cambia mientras, la respuesta la recibamos para el tipo seleccionado inicialmente:
            Dim vTipo As String = cbxTipo.Text
            MostrarEstadoArca(EstadoArca.Consultando, "")
            '+ Mientras aguardo a Arca, no asigno número de Comprobante (evita error 10010 por condición IVA mal informada).
            '+ Una vez que responda Arca le asignamos el valor que corresponde según lo que nos ha retornado:
            txtNro.Text = "…"
            btnGuardarVenta.Enabled = False

            Dim vBannerArca = CargarBarraDeProgreso("Conectando con Arca. Aguarde un instante…")
            frmBannerArca = vBannerArca

            Dim tareaArca As Task(Of ResultadoArca) = Task.Run(Function() ConsultarArca(pto, vTipo))
            ' The delay only bounds the wait; the service call is not cancelled and keeps running
            ' after a timeout.
            Dim completada As Task = Await Task.WhenAny(tareaArca, Task.Delay(vSegundosEsperaConexionArca * 1000))

            ' The banner closes on both outcomes, even when the result is discarded.
            CerrarBarraDeProgreso(vBannerArca)
            If frmBannerArca Is vBannerArca Then frmBannerArca = Nothing

            ' Only the latest query may apply its result; if the user picked another point
            ' meanwhile, the counter has moved on and this answer is dropped.
            If miContador = contadorConsultaArca Then
                If completada Is tareaArca Then
                    ' Result does not block here because the task has already completed.
                    AplicarResultadoArca(pto, tareaArca.Result)
                Else
                    '+ Cortó por timeout: libero el botón y continúo trabajando con el refresco en segundo plano.
                    btnGuardarVenta.Enabled = True
                    MostrarEstadoArca(EstadoArca.Ninguno, "Sin respuesta de Arca. Puede facturar en modo Prueba o reintentar.")
                    ContinuarEsperaArcaEnSegundoPlano(tareaArca, pto, miContador)
                End If
            End If


        Else
            contadorConsultaArca += 1
            ObtenerProximoNroFacturaDB(pto)
        End If

    End Function

    Private Async Sub ContinuarEsperaArcaEnSegundoPlano(tarea As Task(Of ResultadoArca),
                                                    ptoVta As pto_vta,
                                                    miContador As Integer)
        Dim resultado As ResultadoArca = Await tarea

        ' The late answer is applied only if no newer query has started since this one timed out.
        If miContador = contadorConsultaArca Then
            AplicarResultadoArca(ptoVta, resultado)
        End If
    End Sub

    Private Async Sub cbxPtoVta_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim pto As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)

        If pto Is Nothing Then Exit Sub

        ' Earlier error entries for this point are dropped before re-checking it.
        lstPVErrorAfip.RemoveAll(Function(x) x.id = pto.id)
        Await VerificarPtoVtaArcaAsync(pto)
    End Sub

End Class
