Imports MySql.Data.MySqlClient
Imports modEntities

''' <summary>Configuración de ECOM (parámetros "USA ECOM" y "URL ECOM").</summary>
Public Class ClsEcomConfig
    Public Shared ReadOnly Property UsaEcom As Boolean
        Get
            Return parametro.GetValor("USA ECOM", "0", "1 = las órdenes de beneficio se informan a ECOM.", ClsEnumerados.Acceso.Administrador, "ECOM") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property Url As String
        Get
            Dim u As String = parametro.GetValor("URL ECOM", "", "Dirección del servicio de altas de ECOM.", ClsEnumerados.Acceso.Administrador, "ECOM")
            If String.IsNullOrWhiteSpace(u) Then Throw New Exception("Falta configurar el parámetro URL ECOM.")
            Return u.Trim.TrimEnd("/"c)
        End Get
    End Property
End Class

''' <summary>La cola de altas a ECOM: cada comprobante se encola al guardarse y se envía después de confirmado.</summary>
Public Class ClsAltaEcom

    Public Class ResultadoEncolar
        ''' <summary>El alta encolada (Nothing si no se encoló).</summary>
        Public Property Operacion As ecom_alta
        ''' <summary>Por qué no se encoló.</summary>
        Public Property Motivo As String = ""
    End Class

    ''' <summary>Encola el alta del comprobante en la transacción dada.</summary>
    Public Shared Function EncolarDesdeFactura(fac As factura, conn As MySqlConnection, trn As MySqlTransaction) As ResultadoEncolar
        Dim r As New ResultadoEncolar
        If fac.v_TotalFactura = 0 Then
            r.Motivo = "El comprobante no tiene importe."
            Return r
        End If
        r.Operacion = New ecom_alta With {.factura_id = fac.id, .estado = "PENDIENTE", .comprobante = fac.nro_factura, .importe = fac.v_TotalFactura}
        r.Operacion.Insert(conn, trn)
        Return r
    End Function

    ''' <summary>Pone en el alta el número actual del comprobante.</summary>
    Public Shared Sub ActualizarComprobante(alta As ecom_alta, fac As factura, conn As MySqlConnection, trn As MySqlTransaction)
        alta.comprobante = fac.nro_factura
        alta.Update(conn, trn)
    End Sub

    ''' <summary>Envía a ECOM las altas pendientes del comprobante ya guardado. Un error queda en el alta y se avisa.</summary>
    Public Shared Sub ProcesarVenta(fac As factura)
        If fac Is Nothing OrElse fac.id = 0 OrElse Not ClsEcomConfig.UsaEcom Then Exit Sub
        Dim conn = ClsVariablesSesion.Instancia.getConn
        For Each alta In ecom_alta.FillListByFactura(fac.id, conn).Where(Function(x) x.estado = "PENDIENTE")
            Try
                Using wc As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
                    wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json; charset=utf-8"
                    Dim r = Newtonsoft.Json.Linq.JObject.Parse(wc.UploadString(ClsEcomConfig.Url & "/altas",
                        Newtonsoft.Json.JsonConvert.SerializeObject(New With {alta.comprobante, alta.importe, .documento = fac.Entidad.nro_documento, .socio = fac.Entidad.ApeyNom})))
                    alta.id_ecom = CStr(r("id"))
                    alta.estado = CStr(r("estado"))
                End Using
            Catch ex As Exception
                alta.setAdicional("error", ex.Message)
                MessageBox.Show($"No se pudo informar a ECOM el comprobante {alta.comprobante}." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            alta.Update(conn, ClsVariablesSesion.Instancia.getTrnActiva)
        Next
    End Sub
End Class
