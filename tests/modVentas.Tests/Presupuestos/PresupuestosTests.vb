Imports modEntities
Imports Xunit

''' <summary>Los trabajos de presupuestos como los llaman FrmPresupuesto y FrmAdmPresupuestos: guardar, listar y eliminar.</summary>
Public Class PresupuestosTests

    ''' <summary>
    ''' Builds and commits one budget in its own transaction, so each test gets data it can find
    ''' alone. A fresh client is inserted each time, which is why listing by that client can expect
    ''' exactly one budget. The single line is 2 units at 100 with a descuento of 20, so the
    ''' expected total is 2 × 100 − 20 = 180. IniciarTrn must come before PersistirPresupuesto, and
    ''' the same transaction is then committed through gettrn. With a vehiculo, its id ties the
    ''' budget to that vehicle for the filter test.
    ''' </summary>
    Private Shared Function PresupuestoGuardado(nro As String, Optional vehiculo As vehiculo = Nothing) As ClsPresupuesto
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PRESUPUESTO", .ApeyNom = "CLIENTE PRESUPUESTO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim cls As New ClsPresupuesto
        With cls.Presupuesto
            .Cliente = cli
            .nro_presupuesto = nro
            .fechahora = ClsMain.FechaHora
            If vehiculo IsNot Nothing Then .vehiculo_id = vehiculo.id
            .lstPresupuestoLinea.Add(New presupuesto_linea With {.descripcion = "TRABAJO", .cantidad = 2D, .precio = 100D, .descuento = 20D})
        End With
        cls.IniciarTrn()
        cls.PersistirPresupuesto()
        cls.gettrn.Commit()
        Return cls
    End Function

    ''' <summary>
    ''' One shared generator for every test in the class: budget numbers, nro_trabajo values and
    ''' promotion names all draw from it, so values differ between runs and repeated runs do not
    ''' collide on fixed keys.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    Private Shared Function NumeroNuevo() As String
        ' Random.Next excludes its upper bound, so the suffix is always eight digits, 10000000 to
        ' 99999998, after the fixed "0001-" prefix; UnNumeroYaUsadoSeRenumera checks this same
        ' prefix.
        Return "0001-" & _azar.Next(10000000, 99999999).ToString
    End Function

    <Fact>
    Public Sub ElPresupuestoGuardadoSeListaConSuTotal()
        Dim cls = PresupuestoGuardado(NumeroNuevo())

        Dim lista As New ClsPresupuesto
        ' The date range is today to today, because PresupuestoGuardado stamps fechahora with the
        ' current time. Filtering by the new client should leave only the budget just saved.
        lista.CargarPresupuestos(ClsMain.FechaHoy, ClsMain.FechaHoy, cls.Presupuesto.Cliente, Nothing, Nothing, 1)
        Dim p = Assert.Single(lista.lst_Presupuesto)
        ' 180 is the line's 2 × 100 less its descuento of 20, read back through the listing rather
        ' than from the saved object.
        Assert.Equal(180D, p.vPrecioTotal)
        ' A budget that has just been saved is still reported as pending.
        Assert.True(p.vPendienteTotal)
    End Sub

    <Fact>
    Public Sub UnNumeroYaUsadoSeRenumera()
        Dim nro = NumeroNuevo()
        Dim primero = PresupuestoGuardado(nro)
        ' The same number is saved a second time on purpose; the first keeps it and the second is
        ' expected to get a different one with the same "0001-" prefix.
        Dim segundo = PresupuestoGuardado(nro)

        Assert.Equal(nro, primero.Presupuesto.nro_presupuesto)
        Assert.NotEqual(nro, segundo.Presupuesto.nro_presupuesto)
        Assert.StartsWith("0001-", segundo.Presupuesto.nro_presupuesto)
    End Sub

    <Fact>
    Public Sub LaListaFiltraPorElVehiculoDado()
        BaseDatos.AbrirSesion()
        Dim veh As New vehiculo
        ' A brand-new vehicle has no other budgets, so filtering by it isolates the one saved
        ' next.
        veh.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim cls = PresupuestoGuardado(NumeroNuevo(), veh)

        Dim lista As New ClsPresupuesto
        ' An empty cliente is passed so that only the vehicle restricts the listing.
        lista.CargarPresupuestos(ClsMain.FechaHoy, ClsMain.FechaHoy, New cliente, veh, Nothing, 0)
        Assert.Equal(cls.Presupuesto.id, Assert.Single(lista.lst_Presupuesto).id)
    End Sub

    <Fact>
    Public Sub EliminarPresupuestoPendienteLoBorraYUnoSinGuardarNoSePuede()
        Dim cls = PresupuestoGuardado(NumeroNuevo())
        Dim id = cls.Presupuesto.id
        Dim motivo = ""

        ' motivo is filled in by SePuedeEliminar and is read again at the end of the test, so the
        ' same variable is reused for both calls.
        Assert.True(cls.SePuedeEliminar(motivo))
        cls.IniciarTrn()
        cls.EliminarPresupuesto()
        cls.gettrn.Commit()
        ' Fill returns False once the row is gone, which proves the delete was committed and did
        ' not just clear the object.
        Assert.False(New presupuesto().Fill(id, ClsVariablesSesion.Instancia.getConn))

        ' A ClsPresupuesto with nothing loaded cannot be deleted, and the reason comes back in
        ' motivo.
        Assert.False(New ClsPresupuesto().SePuedeEliminar(motivo))
        Assert.Equal("No hay un presupuesto seleccionado.", motivo)
    End Sub
    <Fact>
    Public Sub LaPantallaGuardaElPresupuestoDeProductoYTrabajoYQuedaLibreParaOtro()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PANTALLA", .ApeyNom = "CLIENTE PANTALLA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO PRESUPUESTO", .precio_vta = 121D, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim trabajo As New trabajo_precio With {.nro_trabajo = _azar.Next(100000, 999999), .marca = "FORD", .descripcion = "CAMBIO DE ACEITE", .precio = 500D, .moneda_id = 1}
        trabajo.Insert(conn, Nothing)
        ' Los trabajos se presupuestan donde la instalación no los oculta.
        FacturaExistenciaGuardarTests.CambiarParametro("OCULTAR_PRESUPUESTO_TRABAJO", "0")
        ' La cantidad que pide la pantalla se contesta 2; el aviso de éxito se cierra.
        Using dialogos As New Timer With {.Interval = 300}
            ' This Windows Forms timer ticks on the UI thread while a modal dialog runs its own
            ' loop, so it can answer dialogs opened inside the handlers below. FrmIngresar gets 2
            ' as the answer and OK; any other modal form, such as a success message, is closed.
            AddHandler dialogos.Tick, Sub()
                                          For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                              If f.GetType.Name = "FrmIngresar" Then f.Tag = 2D : f.DialogResult = DialogResult.OK Else f.Close()
                                          Next
                                      End Sub
            dialogos.Start()
            ' The form is opened for the client directly, so no customer search dialog appears.
            Using frm = modPermisos.ClsPermisos.loadForm(New FrmPresupuesto(cli), False)
                frm.Show()
                Dim txt = CType(frm.Controls.Find("txtProducto", True)(0), TextBox)
                txt.Text = prod.cod_bar
                ' The KeyDown handlers are private instance methods, so reflection is used to call
                ' them just as pressing Enter in each box would.
                Dim metodo = Function(n As String) GetType(FrmPresupuesto).GetMethod(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                ' Entering the product's bar code adds it with the quantity 2 supplied by the
                ' timer: 2 × 121 = 242.
                metodo("txtProducto_KeyDown").Invoke(frm, {txt, New KeyEventArgs(Keys.Enter)})
                Dim txtTrabajo = CType(frm.Controls.Find("txtTrabajo", True)(0), TextBox)
                txtTrabajo.Text = trabajo.nro_trabajo.ToString
                ' Adding the work item also asks for a quantity, which is again 2: 2 × 500 = 1000.
                metodo("txtTrabajo_KeyDown").Invoke(frm, {txtTrabajo, New KeyEventArgs(Keys.Enter)})
                FacturaExistenciaTests.Clic(frm, "btnAceptar")
                ' An empty grid after Aceptar shows that the form was reset and is ready for a new
                ' budget.
                Assert.Equal(0, CType(frm.Controls.Find("dgvPresupuestoLinea", True)(0), DataGridView).Rows.Count)
            End Using
        End Using
        ' The parameter is set back to "1" so that later tests see the installation's usual
        ' setting.
        FacturaExistenciaGuardarTests.CambiarParametro("OCULTAR_PRESUPUESTO_TRABAJO", "1")
        ' The saved budget is read back by the client's id; Single fails if saving created more
        ' than one.
        Dim guardado = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", cli.id))
        ' The expected total is the product line (2 × 121 = 242) plus the work line (2 × 500 =
        ' 1000).
        Assert.Equal(242D + 1000D, guardado.vPrecioTotal)
        ' The work line's description joins the work's marca and descripcion with a space.
        Assert.Equal("FORD CAMBIO DE ACEITE", guardado.lstPresupuestoLinea.Single(Function(l) l.trabajo_precio_id = trabajo.id).descripcion)
    End Sub
    <Fact>
    Public Sub LaPantallaCambiaElPrecioYAplicaDescuentoYRecargoPorUnidades()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PRECIOS", .ApeyNom = "CLIENTE PRECIOS", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO MODIFICABLE"}
        r.Insert(conn, Nothing)
        ' El precio se cambia en los productos de los rubros que nombra el parámetro.
        parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "")
        Dim rubros = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "RUBROS PRODUCTOS MODIFICABLES", "sucursal_id", 0).Single
        ' The new rubro id is added to the comma list. TrimStart handles an empty starting value:
        ' "" becomes ",7" and then "7".
        rubros.valor = (rubros.valor & "," & r.id).TrimStart(","c) : rubros.Update(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO MODIFICABLE", .precio_vta = 121D, .rubro_id = r.id, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim promo = "PROMO PRESUPUESTO " & _azar.Next(1000000, 9999999)
        ' Two promotions, each with one line: a 10 percent discount, and an IMPORTE line whose
        ' negative descuento of −5 works as a surcharge of 5. Both start yesterday, so they are in
        ' force today.
        For Each l In {New promocion_linea With {.descripcion = "DESC", .tipo = "PORCENTAJE", .descuento = 10D},
                       New promocion_linea With {.descripcion = "REC", .tipo = "IMPORTE", .descuento = -5D}}
            Dim p As New promocion With {.descripcion = promo & " " & l.descripcion, .fecha_inicio = Today.AddDays(-1)}
            p.Insert(conn, Nothing)
            l.promocion_id = p.id
            l.Insert(conn, Nothing)
        Next
        ' Cantidades y precio que se contestan, en orden (sin valor, se acepta lo que propone: todas las unidades de la
        ' línea); la promoción que se busca en DlgPromocion.
        Dim respuestas As New Queue(Of Decimal?)(New Decimal?() {3D, 100D, 1D, Nothing})
        Dim buscar = ""
        Using frm = modPermisos.ClsPermisos.loadForm(New FrmPresupuesto(cli), False)
            frm.Show()
            Dim metodo = Function(n As String) GetType(FrmPresupuesto).GetMethod(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim grilla = Pantalla.Control(Of DataGridView)(frm, "dgvPresupuestoLinea")
            ' Wraps each action so that every dialog it opens is answered. Each FrmIngresar uses
            ' up one queued answer, and Dequeue throws if more are asked for than are queued.
            Dim hacer = Sub(accion As Action)
                            Pantalla.ConDialogos(accion, Sub(d)
                                                             If TypeOf d Is modFunciones.FrmIngresar Then
                                                                 Dim resp = respuestas.Dequeue
                                                                 ' With no value, clicking the dialog's own
                                                                 ' btnAceptar keeps whatever it proposed, which is
                                                                 ' all the units of the line.
                                                                 If resp.HasValue Then d.Tag = resp.Value : d.DialogResult = DialogResult.OK Else Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                                             ElseIf TypeOf d Is modStock.DlgPromocion Then
                                                                 ' buscar is captured by the lambda and read when the
                                                                 ' dialog appears, so it must be set before each
                                                                 ' click that opens DlgPromocion.
                                                                 Pantalla.Campo(Of TextBox)(d, "txtBuscar").Text = buscar
                                                                 Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                                             Else
                                                                 d.Close()
                                                             End If
                                                         End Sub)
                        End Sub
            Dim txt = Pantalla.Control(Of TextBox)(frm, "txtProducto")
            txt.Text = prod.cod_bar
            hacer(Sub() metodo("txtProducto_KeyDown").Invoke(frm, {txt, New KeyEventArgs(Keys.Enter)}))
            ' Una de las tres unidades pasa a 100; las otras dos quedan en otra línea, con el 10% de descuento.
            hacer(Sub() FacturaExistenciaTests.Clic(frm, "btnModificarPrecio"))
            ' After the price change, row 1 is the line with the other two units, and it receives
            ' the 10 percent discount.
            Pantalla.Elegir(grilla, grilla.Rows(1))
            buscar = promo & " DESC"
            hacer(Sub() FacturaExistenciaTests.Clic(frm, "btnDescuento"))
            ' Row 0 is the unit priced at 100, which receives the surcharge of 5.
            Pantalla.Elegir(grilla, grilla.Rows(0))
            buscar = promo & " REC"
            hacer(Sub() FacturaExistenciaTests.Clic(frm, "btnRecargo"))
            hacer(Sub() FacturaExistenciaTests.Clic(frm, "btnAceptar"))
        End Using
        Dim guardado = Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", cli.id))
        Assert.Equal(2, guardado.lstPresupuestoLinea.Count)
        ' 100 + 5 for the repriced unit with its surcharge, plus 2 × 121 = 242 less 10 percent
        ' (24.2) for the other line.
        Assert.Equal(100D + 5D + 242D - 24.2D, guardado.vPrecioTotal)
        ' Both saved lines must keep a reference to the promotion line that was applied to them.
        Assert.All(guardado.lstPresupuestoLinea, Sub(l) Assert.True(l.promocion_linea_id > 0))
    End Sub
    <Fact>
    Public Sub ElTotalDeLaPantallaSumaLasLineasQueSeAgregan()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "TOTAL", .ApeyNom = "CLIENTE TOTAL", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO TOTAL", .precio_vta = 121D, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' Como la abre el menú: el cliente y el producto se eligen en sus buscadores; la cantidad que se pide es 2.
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmPresupuesto, False)
        frm.Show()
        Dim responder = Sub(d As Form)
                            If TypeOf d Is modEntidad.DlgCliente Then
                                d.Tag = cli : d.DialogResult = DialogResult.OK
                            ElseIf TypeOf d Is modStock.DlgProducto Then
                                ' The product dialog's accept button is clicked; this relies on
                                ' the bar code already typed into txtProducto.
                                CType(d.AcceptButton, Button).PerformClick()
                            ElseIf TypeOf d Is modFunciones.FrmIngresar Then
                                d.Tag = 2D : d.DialogResult = DialogResult.OK
                            Else
                                d.Close()
                            End If
                        End Sub
        ' The customer is chosen through its search dialog, whose Tag carries the cliente back to
        ' the form.
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarCliente").PerformClick(), responder)
        Pantalla.Control(Of TextBox)(frm, "txtProducto").Text = prod.cod_bar
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarProductos").PerformClick(), responder)
        ' Two units at 121 give 242, compared using the current culture's currency format.
        Assert.Equal(String.Format("{0:c}", 242D), Pantalla.Control(Of Label)(frm, "lblTotal").Text)
        frm.Dispose()
    End Sub
    <Fact>
    Public Sub ElPresupuestoCuyaUnicaLineaSeQuitaNoSeGuarda()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "QUITAR", .ApeyNom = "CLIENTE QUITAR", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO QUITAR", .precio_vta = 121D, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' La cantidad que se pide al agregar y al quitar es 1; los avisos se cierran.
        Dim responder = Sub(d As Form)
                            ' 1 is the answer both when adding the line and when asked how many
                            ' units to remove.
                            If TypeOf d Is modFunciones.FrmIngresar Then d.Tag = 1D : d.DialogResult = DialogResult.OK Else d.Close()
                        End Sub
        Using frm = modPermisos.ClsPermisos.loadForm(New FrmPresupuesto(cli), False)
            frm.Show()
            Dim txt = Pantalla.Control(Of TextBox)(frm, "txtProducto")
            txt.Text = prod.cod_bar
            Pantalla.ConDialogos(Sub() GetType(FrmPresupuesto).GetMethod("txtProducto_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {txt, New KeyEventArgs(Keys.Enter)}), responder)
            ' Removing the single unit of the only line leaves the grid empty.
            Pantalla.ConDialogos(Sub() Pantalla.Clic(frm, "btnQuitarLinea"), responder)
            Assert.Equal(0, Pantalla.Control(Of DataGridView)(frm, "dgvPresupuestoLinea").Rows.Count)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(frm, "btnAceptar"), responder)
        End Using
        ' Accepting with no lines must not write a budget for this client.
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", cli.id))
    End Sub
End Class
