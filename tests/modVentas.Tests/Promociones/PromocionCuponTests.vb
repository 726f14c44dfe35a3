Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Promociones con cupón desde su pantalla: alta con su código; sin descripción no se guarda, y el código que ya usa otra promoción vigente se rechaza.</summary>
Public Class PromocionCuponTests
    ''' <summary>
    ''' Same lookup as Pantalla.Control. Single throws if the name matches no control or more than
    ''' one control.
    ''' </summary>
    Private Shared Function Control(Of T As Windows.Forms.Control)(frm As Form, nombre As String) As T
        Return DirectCast(frm.Controls.Find(nombre, True).Single, T)
    End Function

    ''' <summary>
    ''' Adds one coupon line: opens a new line, sets the code, a 15 percent discount and,
    ''' optionally, one client chosen in the search dialog, then confirms. Pantalla.Clic removes the
    ''' "_Click" suffix, so "btnLineaNueva_Click" clicks btnLineaNueva.
    ''' </summary>
    Private Shared Sub CargarCupon(frm As Form, codigo As String, Optional cliente As String = Nothing)
        Clic(frm, "btnLineaNueva_Click")
        Control(Of TextBox)(frm, "txtCodigo").Text = codigo
        Control(Of TextBox)(frm, "txtDescuento").Text = "15"
        Control(Of ComboBox)(frm, "cbxTipoDescuento").SelectedItem = "PORCENTAJE"
        If cliente IsNot Nothing Then
            ' In the client dialog, the given text is searched and the first row of the results is
            ' chosen and accepted.
            ConDialogos(Sub() Clic(frm, "btnAgregarCliente_Click"), Sub(d)
                                                                         Campo(Of TextBox)(d, "txtBuscar").Text = cliente
                                                                         Campo(Of Button)(d, "btnBuscar").PerformClick()
                                                                         Elegir(Campo(Of DataGridView)(d, "dgvClientes"), Campo(Of DataGridView)(d, "dgvClientes").Rows(0))
                                                                         Campo(Of Button)(d, "btnAceptar").PerformClick()
                                                                     End Sub)
        End If
        Clic(frm, "btnLineaConfirmar_Click")
    End Sub

    <Fact>
    Public Sub GuardaLaPromocionConSuCuponYRechazaElCodigoDeOtra()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cta As New cuenta With {.descripcion = "PROMOCIONES VENTAS"}
        cta.Insert(conn, Nothing)
        parametro.GetValor("CUENTA PROMOCIONES VENTAS", "", "", ClsEnumerados.Acceso.USUARIO, "VENTAS")
        ' GetValor makes sure the parameter exists; this UPDATE then points it at the new account.
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = 'CUENTA PROMOCIONES VENTAS'", conn)
            cmd.Parameters.AddWithValue("@v", cta.id.ToString)
            cmd.ExecuteNonQuery()
        End Using
        ' Clearing the cached accounts makes the next read load the account just inserted.
        ClsEnumerados.Instancia.Cuentas = Nothing
        ' "CUP" plus eight uppercase hex characters from a new Guid, so each run uses a code that
        ' no earlier promotion has.
        Dim codigo = "CUP" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        ' Opened from the Ventas menu as a user would; Last picks the child form that was just
        ' created.
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Promociones con cupón").PerformClick()
        Using frm = mdi.MdiChildren.OfType(Of modVentas.FrmPromocionCupon).Last
            Clic(frm, "btnPromNueva_Click")
            CargarCupon(frm, codigo, "CONSUMIDOR FINAL")
            ' A coupon without customers after one with them is for everyone.
            CargarCupon(frm, codigo & "B")
            ' Without a description nothing is saved.
            Clic(frm, "btnPromGuardar_Click")
            ' The first save lacked a description, so no line with this code may have been stored.
            Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of promocion_linea)(conn, "codigo", codigo))
            Control(Of TextBox)(frm, "txtPromDescripción").Text = "PRUEBA " & codigo
            ' The customer is not synchronized with the web shop: the save warns and goes on.
            ConDialogos(Sub() Clic(frm, "btnPromGuardar_Click"), Nothing)
        End Using

        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(conn, "descripcion", "PRUEBA " & codigo).Single
        ' The promotion takes its account from the parameter set at the start of the test.
        Assert.Equal(cta.id, prom.cuenta_id)
        ' The "B" coupon was confirmed with no client, so it is stored with entidad_id 0.
        Assert.Equal(0, prom.lstPromocionLinea.Single(Function(l) l.codigo = codigo & "B").entidad_id)
        Dim lin = prom.lstPromocionLinea.Single(Function(l) l.codigo = codigo)
        Assert.Equal(codigo, lin.codigo)
        Assert.Equal(15D, lin.descuento)
        ' The discount type is shown as the value followed by " %" for PORCENTAJE.
        Assert.Equal("15 %", lin.vDescuentoTipo)
        Assert.Equal("CONSUMIDOR FINAL", lin.Entidad.ApeyNom)

        ' The same code in a second promotion is refused while the first one is in force.
        Using frm As New modVentas.FrmPromocionCupon
            frm.Show()
            Clic(frm, "btnPromNueva_Click")
            CargarCupon(frm, codigo)
            Dim msg = Control(Of TextBox)(frm, "txtCodigo")
            ' erpError is a non-public property, so reflection is used to read the message set on
            ' txtCodigo.
            Dim err = DirectCast(frm.GetType.GetProperty("erpError", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), ErrorProvider)
            Assert.Contains("ya existe en la promoción: PRUEBA " & codigo, err.GetError(msg))
            Dim cls = frm.GetType.GetField("Cls", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
            ' The rejected line must not have been added to the promotion that the form is
            ' editing.
            Assert.Empty(DirectCast(cls, modStock.ClsPromocion).Promocion.lstPromocionLinea)
        End Using
    End Sub

    ''' <summary>Una promoción sin fecha de fin (la fecha por defecto que escriben las pantallas) sigue vigente: se lista entre las vigentes y su cupón no se puede usar en otra.</summary>
    <Fact>
    Public Sub LaPromocionSinFinSigueVigente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim codigo = "SINFIN" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim prom As New promocion With {.descripcion = "PRUEBA " & codigo, .tipo = "NORMAL", .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy.AddDays(-3),
                                        .fecha_fin = dbCOLUMNS.getDefaultValue(GetType(Date))}
        prom.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .codigo = codigo, .descuento = 10D, .tipo = "PORCENTAJE"}.Insert(conn, Nothing)

        Using frm As New modVentas.FrmPromocionCupon
            frm.Show()
            Control(Of TextBox)(frm, "txtBusTexto").Text = codigo
            ' Only promotions in force are listed, so a promotion with no end must still appear.
            Control(Of CheckBox)(frm, "chkVigentes").Checked = True
            Clic(frm, "btnBuscar_Click")
            Assert.Equal(prom.id, DirectCast(Control(Of DataGridView)(frm, "dgvPromociones").Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, promocion).id)
            Clic(frm, "btnPromNueva_Click")
            CargarCupon(frm, codigo)
            Dim err = DirectCast(frm.GetType.GetProperty("erpError", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), ErrorProvider)
            Assert.Contains("ya existe en la promoción: PRUEBA " & codigo, err.GetError(Control(Of TextBox)(frm, "txtCodigo")))
        End Using
    End Sub

    ''' <summary>Desde el menú, un cupón de importe modificado sigue siendo de importe aunque antes se haya elegido porcentaje para otro.</summary>
    <Fact>
    Public Sub ElCuponDeImporteModificadoSigueDeImporte()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim codigo = "IMP" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim prom As New promocion With {.descripcion = "PRUEBA " & codigo, .tipo = "NORMAL", .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy.AddDays(-3),
                                        .fecha_fin = ClsVariablesSesion.Instancia.FechaHoy.AddDays(3)}
        prom.Insert(conn, Nothing)
        ' An IMPORTE line of 500 that the test later changes to 600 and checks keeps its type.
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .codigo = codigo, .descuento = 500D, .tipo = "IMPORTE", .aplicable = "FACTURA CLIENTE"}
        lin.Insert(conn, Nothing)

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Promociones con cupón").PerformClick()
        Dim frm = mdi.MdiChildren.OfType(Of modVentas.FrmPromocionCupon).Last
        Control(Of TextBox)(frm, "txtBusTexto").Text = codigo
        Control(Of Button)(frm, "btnBuscar").PerformClick()
        ' Each toolbar item is checked to be enabled before it is clicked, because PerformClick on
        ' a ToolStripItem does not check this itself.
        Dim pulsar = Sub(nombre As String)
                         Dim b = DirectCast(Pantalla.Campo(frm, nombre), ToolStripItem)
                         Assert.True(b.Enabled)
                         b.PerformClick()
                     End Sub
        pulsar("btnPromModificar")
        ' Un cupón nuevo de porcentaje, que se cancela.
        Control(Of Button)(frm, "btnLineaNueva").PerformClick()
        Control(Of ComboBox)(frm, "cbxTipoDescuento").SelectedItem = "PORCENTAJE"
        Control(Of Button)(frm, "btnLineaCancelar").PerformClick()

        Dim lineas = Control(Of DataGridView)(frm, "dgvLineas")
        Pantalla.Elegir(lineas, lineas.Rows(0))
        Dim cms = lineas.ContextMenuStrip
        ' Showing and closing the context menu runs its Opening, which sets which items are
        ' enabled, before btnLinModificar is clicked.
        cms.Show(lineas, New Drawing.Point(5, 30))
        cms.Close()
        cms.Items("btnLinModificar").PerformClick()
        Control(Of TextBox)(frm, "txtDescuento").Text = "600"
        ' Del tope, el clic en el límite de usos deja allí el foco para escribirlo.
        ClicConRaton(Control(Of TextBox)(frm, "txtTope"))
        ' DoEvents processes the pending focus messages so that each box's validation runs before
        ' the next step.
        Application.DoEvents()
        Dim usos = Control(Of TextBox)(frm, "txtCantUsoTotal")
        ClicConRaton(usos)
        Application.DoEvents()
        Assert.True(usos.Focused)
        usos.Text = "100"
        ' El clic del usuario lleva el foco al botón antes de pulsarlo.
        Dim confirmar = Control(Of Button)(frm, "btnLineaConfirmar")
        confirmar.Select()
        ' The focus moves to the button first, so txtCantUsoTotal is validated before the line is
        ' confirmed.
        Application.DoEvents()
        confirmar.PerformClick()
        pulsar("btnPromGuardar")
        frm.Close()

        Dim leida = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion_linea)(conn, "codigo", codigo).Single
        Assert.Equal(600D, leida.descuento)
        Assert.Equal("IMPORTE", leida.tipo)
        ' The usage limit typed as 100 is read back as vLimiteUsoTotalAdic.
        Assert.Equal(100D, leida.vLimiteUsoTotalAdic)
    End Sub

    ''' <summary>Cambiar una promoción con cupón: se modifica su descripción, se da de baja y se reactiva.</summary>
    <Fact>
    Public Sub ModificaDaDeBajaYReactivaLaPromocion()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim codigo = "MOD" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim prom As New promocion With {.descripcion = "PRUEBA " & codigo, .tipo = "NORMAL", .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy.AddDays(-3),
                                        .fecha_fin = ClsVariablesSesion.Instancia.FechaHoy.AddDays(3)}
        prom.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .codigo = codigo, .descuento = 10D, .tipo = "PORCENTAJE"}.Insert(conn, Nothing)
        ' Reads the promotion again from the database on every call, so each check sees what was
        ' actually stored.
        Dim leida = Function()
                        Dim p As New promocion
                        p.Fill(prom.id, conn)
                        Return p
                    End Function

        Using frm As New modVentas.FrmPromocionCupon
            frm.Show()
            Dim buscar = Sub()
                             Control(Of TextBox)(frm, "txtBusTexto").Text = codigo
                             Clic(frm, "btnBuscar_Click")
                         End Sub
            buscar()
            Clic(frm, "btnPromModificar_Click")
            Control(Of TextBox)(frm, "txtPromDescripción").Text = "CAMBIADA " & codigo
            Clic(frm, "btnPromGuardar_Click")
            Assert.Equal("CAMBIADA " & codigo, leida().descripcion)
            buscar()
            ' btnPromBaja switches the state: here it deactivates the promotion, and any dialog it
            ' opens is closed.
            ConDialogos(Sub() Clic(frm, "btnPromBaja_Click"), Sub(d) d.Close())
            Assert.True(leida().vDadaDeBaja)
            ' The search filter is changed so that the promotion, now deactivated, is listed again
            ' for the second click.
            Control(Of ComboBox)(frm, "cbxBusBaja").SelectedIndex = 0
            buscar()
            ' The same button, clicked on the deactivated promotion, reactivates it.
            ConDialogos(Sub() Clic(frm, "btnPromBaja_Click"), Sub(d) d.Close())
            Assert.False(leida().vDadaDeBaja)
        End Using
    End Sub

    ''' <summary>Una promoción que empieza más adelante se lista sin el filtro de vigentes y se modifica sin cambiar su inicio.</summary>
    <Fact>
    Public Sub ModificaUnaPromocionQueEmpiezaMasAdelante()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim codigo = "FUT" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        ' Starts five days from now, so it is not in force yet.
        Dim prom As New promocion With {.descripcion = "PRUEBA " & codigo, .tipo = "NORMAL", .fecha_inicio = ClsVariablesSesion.Instancia.FechaHoy.AddDays(5),
                                        .fecha_fin = ClsVariablesSesion.Instancia.FechaHoy.AddDays(9)}
        prom.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .codigo = codigo, .descuento = 10D, .tipo = "PORCENTAJE"}.Insert(conn, Nothing)

        Using frm As New modVentas.FrmPromocionCupon
            frm.Show()
            Control(Of TextBox)(frm, "txtBusTexto").Text = codigo
            ' With the filter for promotions in force turned off, the future promotion is listed.
            Control(Of CheckBox)(frm, "chkVigentes").Checked = False
            Clic(frm, "btnBuscar_Click")
            Clic(frm, "btnPromModificar_Click")
            Control(Of TextBox)(frm, "txtPromDescripción").Text = "CAMBIADA " & codigo
            Clic(frm, "btnPromGuardar_Click")
        End Using
        Dim leida As New promocion
        leida.Fill(prom.id, conn)
        Assert.Equal("CAMBIADA " & codigo, leida.descripcion)
        ' Saving the changed description must keep the future start date as it was.
        Assert.Equal(prom.fecha_inicio, leida.fecha_inicio)
    End Sub
End Class
