Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>El control del número de un CAI nuevo en FrmCaiAltaModificar.</summary>
<Collection("BaseDatos")>
Public Class FrmCaiAltaModificarTests
    ''' <summary>
    ''' A CAI number that is already stored must fail the form's ControlarDatosCai check, and the
    ''' same number with one more digit must pass it.
    ''' </summary>
    <Fact>
    Public Sub UnNumeroDeCaiYaUsadoSeRechaza()
        AbrirSesion()
        Dim existente As New cai With {.nro = "9" & Now.ToString("MMddHHmmssfff"), .fecha = Today, .vencimiento = Today}
        existente.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' Drops the cached CAI list so the number inserted above is among those the form compares
        ' against.
        ClsEnumerados.Instancia.lstCai = Nothing
        Using frm As New FrmCaiAltaModificar
            frm.Show()
            Dim numero = frm.Controls.Find("tbxNumero", True).First
            ' ControlarDatosCai is not public, so it is found among the non-public instance
            ' methods and invoked with no arguments; its Boolean result is the verdict.
            Dim controlar = GetType(FrmCaiAltaModificar).GetMethod("ControlarDatosCai", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            numero.Text = existente.nro
            Assert.False(CBool(controlar.Invoke(frm, Nothing)))
            numero.Text = existente.nro & "1"
            Assert.True(CBool(controlar.Invoke(frm, Nothing)))
        End Using
    End Sub

    ''' <summary>Las líneas de un CAI muestran su punto de venta, en la lista de CAI y al modificarlo.</summary>
    <Fact>
    Public Sub LasLineasMuestranSuPuntoDeVenta()
        AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cai With {.nro = "8" & Now.ToString("MMddHHmmssfff"), .fecha = Today, .vencimiento = Today.AddMonths(6), .notificar = Today.AddMonths(5)}
        c.Insert(conn, Nothing)
        ' One line on point of sale 1, so both grids below should show that point of sale as "0001
        ' - PUNTO DE VENTA 1".
        Call New cai_linea With {.cai_id = c.id, .pto_vta_id = 1, .tipo_comprobante = "FACTURAS A", .nro_desde = 1, .cantidad_autorizada = 100}.Insert(conn, Nothing)
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmCai, False)
        frm.Show()
        Dim cais = Control(Of DataGridView)(frm, "dgvCai")
        ' Choosing the row bound to the new CAI fills dgvCaiLinea with its lines; Single fails if
        ' the CAI is missing or listed twice.
        Elegir(cais, cais.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, cai).id = c.id))
        Dim linea = Assert.Single(Control(Of DataGridView)(frm, "dgvCaiLinea").Rows.Cast(Of DataGridViewRow))
        Assert.Equal("0001 - PUNTO DE VENTA 1", linea.Cells("colPtoVtaLinea").FormattedValue)
        Dim enModificar = ""
        ' Modificar opens a dialog; the handler reads the point of sale shown in its first line
        ' and closes the dialog so the click returns.
        ConDialogos(Sub() Pulsar(frm, "btnModificar"),
                    Sub(d)
                        enModificar = Control(Of DataGridView)(d, "dgv").Rows(0).Cells("colPtoVta").FormattedValue
                        d.Close()
                    End Sub)
        Assert.Equal("0001 - PUNTO DE VENTA 1", enModificar)
        ' Una búsqueda sin resultados (como borrar el último CAI) no deja Modificar abierto sobre el CAI que ya no se ve.
        Dim buscar = Control(Of TextBox)(frm, "tbxBuscar")
        buscar.Text = "ninguno"
        ' OnKeyUp is protected, so it is called by reflection to run the search box's key handling
        ' as if a key had been released after typing "ninguno".
        GetType(TextBox).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(buscar, {New KeyEventArgs(Keys.O)})
        Dim abierto = False
        ConDialogos(Sub() Pulsar(frm, "btnModificar"), Sub(d)
                                                           abierto = True
                                                           d.Close()
                                                       End Sub)
        ' With no CAI left in the list, Modificar must open no dialog, so the handler never runs
        ' and abierto stays False.
        Assert.False(abierto)
        frm.Close()
    End Sub

    ''' <summary>Nuevo y Cancelar vuelven a la línea elegida: Modificar y Guardar la cambian, no agregan otra.</summary>
    <Fact>
    Public Sub CancelarUnaLineaNuevaVuelveALaElegida()
        AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cai With {.nro = "7" & Now.ToString("MMddHHmmssfff"), .fecha = Today, .vencimiento = Today.AddMonths(6), .notificar = Today.AddMonths(5)}
        c.Insert(conn, Nothing)
        Call New cai_linea With {.cai_id = c.id, .pto_vta_id = 1, .tipo_comprobante = "FACTURAS A", .nro_desde = 1, .cantidad_autorizada = 100}.Insert(conn, Nothing)
        ' The form opens on the existing CAI and its single line of 100 numbers starting at 1.
        Using frm As New FrmCaiAltaModificar(c)
            frm.Show()
            ' Nuevo followed by Cancelar must return to the chosen line, so the later Modificar
            ' and Guardar change that line instead of adding a second one.
            Pulsar(frm, "btnNuevo")
            Pulsar(frm, "btnCancelar")
            Pulsar(frm, "btnModificar")
            Control(Of TextBox)(frm, "tbxCantidadAutorizada").Text = "50"
            ' Guardar shows a dialog, which is closed at once so the test can go on.
            ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Sub(d) d.Close())
        End Using
        ' Setting the list to Nothing makes the next read load the lines from the database, so the
        ' asserts see what was saved and not the form's objects.
        c.lstCaiLinea = Nothing
        Dim linea = Assert.Single(c.lstCaiLinea)
        ' The line keeps its start at 1; only its amount changes from 100 to 50.
        Assert.Equal(50D, CDec(linea.cantidad_autorizada))
        Assert.Equal(1D, CDec(linea.nro_desde))
    End Sub
End Class
