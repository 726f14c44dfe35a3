Imports Xunit
Imports modEntities

''' <summary>La pestaña de comunicaciones de la gestión del cliente.</summary>
Public Class ComunicacionesTests

    <Fact>
    Public Sub LaGestionListaLasComunicacionesDelCliente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Two clients are created, each with one communication and one line. Only the first
        ' client's management screen is opened, so a single row shows that the tab filters by
        ' client.
        Dim clientes = {"UNO", "OTRO"}.Select(Function(n)
                                                  Dim c As New cliente With {.nombre = n, .ApeyNom = "COMUNICA " & n, .iva = "CONSUMIDOR FINAL"}
                                                  c.Insert(conn, Nothing)
                                                  ' Insert has filled c.id, which links the
                                                  ' communication to the client through entidad_id.
                                                  Dim com As New comunicacion With {.entidad_id = c.id, .fecha_hora = ClsMain.FechaHora}
                                                  com.Insert(conn, Nothing)
                                                  ' The line's observaciones and valoracion are the
                                                  ' values read back from the grid cells.
                                                  Call New comunicacion_linea With {.comunicacion_id = com.id, .entidad_id = c.id, .usuario_id = 1,
                                                                                    .observaciones = "LLAMADO A " & n, .valoracion = 4D}.Insert(conn, Nothing)
                                                  Return c
                                              End Function).ToList
        Using gestion As New FrmGestionCliente(clientes(0), "", False, Nothing)
            gestion.Show()
            ' The tab is found by its caption. Single fails if the caption is missing or repeated.
            Dim pestania = CType(Ctl(gestion, "tabGestion"), TabControl).TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Comunicaciones")
            ' Single on the rows is what proves that the other client's communication is not
            ' listed.
            Dim fila = pestania.Controls.OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Single
            Assert.Equal("LLAMADO A UNO", fila.Cells("Observaciones").Value)
            ' CDec is applied to the cell value before comparing it with the decimal 4.
            Assert.Equal(4D, CDec(fila.Cells("Valoracion").Value))
        End Using
    End Sub
End Class
