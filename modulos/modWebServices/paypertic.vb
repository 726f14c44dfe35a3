Imports modEntities

''' <summary>Respuesta de PayPertic al crear una adhesión a débito.</summary>
Public Class payperticJson
    Public Property id As String
    Public Property form_url As String
    Public Property status As String
End Class

''' <summary>Suscripciones y cobros de PagoTIC / PayPertic (dirección en el parámetro "URL PAYPERTIC").</summary>
Public Class paypertic

    ''' <summary>Un cobro hecho en PayPertic.</summary>
    Public Class notificacion_pago
        Public Property id As String
        Public Property status As String
        Public Property amount As Decimal
        Public Property external_transaction_id As String
    End Class

    Private Shared Function Url() As String
        Return ClsRest.Url("URL PAYPERTIC", "Dirección de la API de PayPertic (PagoTIC).")
    End Function

    ''' <summary>Crea la adhesión a débito del titular del contrato y devuelve la respuesta (JSON con id y form_url).</summary>
    Public Function AdhesionSuscripcion(con As contrato) As String
        Return ClsRest.Pedir("POST", Url() & "/adhesiones", New With {.external_reference = con.id.ToString,
            .payer = New With {.name = con.Cliente.ApeyNom, .email = con.Cliente.v_FirstMail, .document = con.Cliente.nro_documento}})
    End Function

    ''' <summary>Cobra el pago al cliente de la factura por su adhesión; el cobro se agrega a notificaciones. False si no se pudo.</summary>
    Public Shared Function RealizarPagoDeFactura(fac As factura, pag As pago, notificaciones As List(Of notificacion_pago)) As Boolean
        Try
            Dim adhesion = fac.Cliente.getAdicional("PAYPERTIC_ADHESION_ID")
            If String.IsNullOrWhiteSpace(adhesion) Then Throw New Exception("El cliente no tiene una adhesión a PagoTIC.")
            Dim n = ClsRest.Pedir(Of notificacion_pago)("POST", Url() & "/pagos", New With {.adhesion_id = adhesion, .amount = pag.importe,
                .external_transaction_id = fac.v_PrefijoTipoNro, .description = $"{fac.tipo_factura} {fac.v_PrefijoTipoNro}"})
            notificaciones.Add(n)
            Return n.status = "approved"
        Catch ex As Exception
            MessageBox.Show("No se pudo realizar el pago con PagoTIC." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>Devuelve los cobros aprobados de la lista (cuando la factura no se pudo guardar).</summary>
    Public Shared Sub RealizarDevolucionPagoFactura(fac As factura, notificaciones As List(Of notificacion_pago))
        For Each n In notificaciones.Where(Function(x) x.status = "approved")
            Try
                n.status = ClsRest.Pedir(Of notificacion_pago)("POST", $"{Url()}/pagos/{n.id}/devolucion", New With {.reason = "No se guardó la factura"}).status
            Catch ex As Exception
                MessageBox.Show($"No se pudo devolver el pago {n.id} de PagoTIC. Devuélvalo desde PagoTIC." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Next
    End Sub
End Class
