Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Comprobantes recibidos → Enviar Mail: la plantilla MIS COMPROBANTES AFIP a cada proveedor, y el motivo cuando no se pudo.</summary>
<Collection("BaseDatos")>
Public Class MailComprobantesRecibidosTests

    <Fact>
    Public Sub EnviaLosComprobantesNoCargadosYDiceElMotivoDelQueNoSalio()
        AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The column names are the ones the grid is given. Each row below fills only the first
        ' five columns, so "Factura Cargada" and "motivo" stay empty.
        Dim tabla As New DataTable
        For Each c In {"Fecha", "Tipo", "Punto de Venta", "Número Desde", "Nro# Doc# Emisor", "Factura Cargada", "motivo"}
            tabla.Columns.Add(c)
        Next
        ' The index i tells the two providers apart: i = 0 gets a mail address and i = 1 gets
        ' none. The cuil is "30", then i, then the time as HHmmssff, so the two differ within a
        ' run. ToList creates both providers before the table reaches the form.
        Dim ents = {"prov@prueba.local", ""}.Select(Function(m, i)
                                                          Dim e As New entidad With {.nombre = "PROV MAIL", .ApeyNom = "PROV MAIL " & i, .cuil = "30" & i & Now.ToString("HHmmssff")}
                                                          e.Insert(conn, Nothing)
                                                          Call New proveedor With {.entidad_id = e.id}.Insert(conn, Nothing)
                                                          If m <> "" Then Call New mail With {.entidad_id = e.id, .mail = m}.Insert(conn, Nothing)
                                                          ' Each row's issuer document is the provider's cuil,
                                                          ' and the invoice number is "3" followed by i.
                                                          tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "7", "3" & i, e.cuil)
                                                          Return e
                                                      End Function).ToList
        Dim frm As New FrmFECompRecibidos
        ' Permissions are loaded on the form before it is shown and before its grid gets data.
        modPermisos.ClsPermisos.loadForm(frm, False)
        frm.Show()
        DirectCast(frm.Controls.Find("dgvFacturas", True).First, DataGridView).DataSource = tabla
        ' Respondiendo runs the click and returns the message texts it collected, which are
        ' searched below.
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() DirectCast(frm.Controls.Find("btnEnviarMail", True).First, Button).PerformClick())
        frm.Close()

        ' The provider with a mail address must have exactly one salutacion_linea, keyed by
        ' cliente_id = its entity id, marked as sent.
        Dim enviados = TablaDB.ClsEntidadAbstract.FillListBy(Of salutacion_linea)(conn, "cliente_id", ents(0).id)
        Assert.True(enviados.Single.vEnviado)
        ' The provider without an address does not block the other one; its reason shows up among
        ' the collected messages instead.
        Assert.Contains(avisos, Function(a) a.Contains("No hay dirección de destino"))
    End Sub
End Class
