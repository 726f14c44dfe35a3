Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Conciliar una factura de prueba desde la lista: queda oficial en el punto de venta elegido, con un número libre.</summary>
<Collection("BaseDatos")>
Public Class FrmConciliarPruebaTests
    <Fact>
    Public Sub LaFacturaDePruebaQuedaOficialConUnNumeroLibre()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Un punto de venta manual propio, con la B 7 ya usada: nadie más numera en él.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(5000, 9999), .descripcion = "CONCILIAR PRUEBA", .conciliado = True, .orden = 99, .adicionales = "COMPROBANTE=FACTURA"}
        ' Inserting gives pv its id, which the dialog's point-of-sale combo and the final asserts
        ' both use.
        pv.Insert(conn, Nothing)
        ' The cached point-of-sale list is cleared after the insert so a later load can include
        ' pv, since the dialog must offer pv.id.
        ClsEnumerados.Instancia.lstPtoVtaSucursal = Nothing
        Dim usada As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = pv.id, .sucursal_id = 1, .entidad_id = 1,
                                       .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy, .nro_factura = pv.vNro & "-00000007"}
        ' With B number 7 already taken on pv, the first free number the dialog can propose is
        ' 00000008.
        usada.Insert(conn, Nothing)
        ' Unconciliated, type X, on point of sale 1001 and with no IVA on its first line, the sale
        ' is saved as a test invoice that the list offers to conciliate.
        venta.conciliado = False
        venta.pto_vta_id = 1001
        venta.tipo = "X"
        venta.lst_FacturaLinea(0).iva = 0
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, conn)
        ' Primero el número usado, que rechaza; después el que propone. Sólo se contesta el diálogo de arriba, una vez por vez.
        Dim intentos = 0, propuesto = "", ocupado = False, avisos As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it keeps firing inside the modal
        ' dialog's message loop and can drive that dialog.
        Using frm As New FrmAdmFacturasVta(cli), t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                   If f Is Nothing Then Return
                                   ' Any other modal, such as the warning about the used number,
                                   ' has its private msgbox_text read by reflection and is
                                   ' answered Yes. The value is Nothing if the field is missing.
                                   If TypeOf f IsNot FrmConciliarPrueba Then
                                       avisos.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
                                       f.DialogResult = DialogResult.Yes
                                       Return
                                   End If
                                   ' ocupado stays True from posting Accept until that click
                                   ' returns. Warnings opened in between are still answered by the
                                   ' branch above, but the dialog is not driven twice.
                                   If ocupado Then Return
                                   intentos += 1
                                   Dim nro = f.Controls.Find("txtNroFact", True).First
                                   If intentos = 1 Then
                                       CType(f.Controls.Find("cbxPtoVta", True).First, ComboBox).SelectedValue = pv.id
                                       CType(f.Controls.Find("cbxTipo", True).First, ComboBox).Text = "B"
                                       propuesto = nro.Text
                                       ' Number 7 is already used on pv, so Accept must reject it
                                       ' and leave the dialog open for a second attempt.
                                       nro.Text = "7"
                                   ElseIf intentos = 2 Then
                                       nro.Text = propuesto
                                   Else
                                       ' A third visit means the dialog stayed open even with the
                                       ' proposed number, so it is closed to end the modal loop.
                                       f.Close()
                                       Return
                                   End If
                                   ocupado = True
                                   ' BeginInvoke posts the click so the tick handler returns
                                   ' first, because PerformClick can open its own modal warning.
                                   f.BeginInvoke(Sub()
                                                     CType(f.Controls.Find("btnAceptar", True).First, Button).PerformClick()
                                                     ocupado = False
                                                 End Sub)
                               End Sub
            frm.Show()
            ' Cancelada una conciliación, la factura de la lista sigue de prueba: el menú vuelve a ofrecer Conciliar.
            Using c = DialogosFacturas.Contestar(Function(f)
                                                     If TypeOf f IsNot FrmConciliarPrueba Then Return False
                                                     f.DialogResult = DialogResult.Cancel
                                                     Return True
                                                 End Function)
                Clic(frm, "btnConciliarPrueba_Click")
            End Using
            Dim menu = CType(frm.Controls.Find("dgvFacturas", True).First, DataGridView).ContextMenuStrip
            ' The menu is shown so that its items are read in the state they have when it opens.
            menu.Show(frm, New Point(5, 5))
            Assert.True(menu.Items("btnConciliarPrueba").Enabled)
            menu.Close()
            ' The timer starts only now, so the cancelled run above is not driven by the tick
            ' handler.
            t.Start()
            ' This click blocks inside the modal dialog until the timer has accepted a number or
            ' closed it.
            Clic(frm, "btnConciliarPrueba_Click")
        End Using
        Assert.Equal("00000008", propuesto)
        Assert.Contains(avisos, Function(a) a IsNot Nothing AndAlso a.Contains("ya se encuentra guardado"))
        Dim g As New factura
        g.Fill(fac.id, conn)
        Assert.True(g.conciliado)
        Assert.Equal(pv.id, g.pto_vta_id)
        ' The invoice is reread from the database: it is conciliated, moved to pv and numbered
        ' with pv's prefix plus eight digits.
        Assert.Equal(pv.vNro & "-00000008", g.nro_factura)
    End Sub
End Class
