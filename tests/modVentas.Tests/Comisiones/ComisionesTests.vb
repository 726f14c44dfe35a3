Imports modEntities
Imports Xunit

''' <summary>Los trabajos de las pantallas de comisiones, por ClsComision como ellas la llaman.</summary>
Public Class ComisionesTests

    ''' <summary>
    ''' Reads one row by id through FillListBy; FirstOrDefault gives Nothing when the row is gone,
    ''' which the delete checks rely on.
    ''' </summary>
    Private Shared Function Leer(Of T As {TablaDB.ClsEntidadAbstract, New})(id As Integer) As T
        Return TablaDB.ClsEntidadAbstract.FillListBy(Of T)(Nothing, "id", id).FirstOrDefault
    End Function

    <Fact>
    Public Sub LaCondicionSeCreaModificaYBorra()
        BaseDatos.AbrirSesion()
        Dim cls As New ClsComision
        cls.Condicion = New comision_condicion With {.descripcion = "MAS DE 3 CUOTAS", .tipo = "PORCENTAJE", .limite_inf = 1000D, .cuotas = 3}
        ' No transaction is opened here; the row is read back at once and the same object must
        ' appear in the cached lstCondicion.
        cls.PersistirCondicion()
        Dim id = cls.Condicion.id
        Assert.Equal(1000D, Leer(Of comision_condicion)(id).limite_inf)
        Assert.Contains(cls.Condicion, ClsEnumerados.Instancia.lstCondicion)

        cls.Condicion.descripcion = "MAS DE 6 CUOTAS"
        ' EstadoFila tells PersistirCondicion what to do: "U" updates the existing row and "D"
        ' below deletes it and removes it from the cache.
        cls.Condicion.EstadoFila = "U"
        cls.PersistirCondicion()
        Assert.Equal("MAS DE 6 CUOTAS", Leer(Of comision_condicion)(id).descripcion)

        cls.Condicion.EstadoFila = "D"
        cls.PersistirCondicion()
        Assert.Null(Leer(Of comision_condicion)(id))
        Assert.DoesNotContain(cls.Condicion, ClsEnumerados.Instancia.lstCondicion)
    End Sub

    ''' <summary>El objetivo de ventas se guarda dentro de la transacción de la pantalla: si ésta vuelve atrás, no queda.</summary>
    <Fact>
    Public Sub ElObjetivoDeVentasSeGuardaEnLaTransaccionDeLaPantalla()
        BaseDatos.AbrirSesion()
        Dim cls As New ClsComision
        cls.Condicion = New comision_condicion With {.descripcion = "OBJETIVO MENSUAL", .tipo = "IMPORTE", .objetivo = 50000D}
        cls.IniciarTrn()
        cls.PersistirCondicion()
        ' Rolling back must leave no row, proving PersistirCondicion used the transaction opened
        ' by IniciarTrn.
        cls.gettrn.Rollback()
        Assert.Null(Leer(Of comision_condicion)(cls.Condicion.id))

        ' A new condition object is built for the committed attempt.
        cls.Condicion = New comision_condicion With {.descripcion = "OBJETIVO MENSUAL", .tipo = "IMPORTE", .objetivo = 50000D}
        cls.IniciarTrn()
        cls.PersistirCondicion()
        cls.gettrn.Commit()
        Assert.Equal(50000D, Leer(Of comision_condicion)(cls.Condicion.id).objetivo)
    End Sub

    ''' <summary>Configurar una comisión por objetivo: su sucursal y los rubros tildados del árbol; al volver a configurarla quedan sólo los tildados.</summary>
    <Fact>
    Public Sub LaComisionGuardaSucursalYLosRubrosTildados()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim padre As New rubro With {.descripcion = "BEBIDAS"}
        padre.Insert(conn, Nothing)
        Dim hijo As New rubro With {.descripcion = "GASEOSAS", .rubro_padre_id = padre.id}
        hijo.Insert(conn, Nothing)

        Dim cls As New ClsComision
        cls.Comision = New comision With {.nombre = "COBRANZA BEBIDAS", .periodo = "SEMANAL", .tipo = "COBRANZA", .fijo = "1500", .fecha_vigencia = ClsMain.FechaHoy}
        ' The first active sucursal of the company; the assert on vStrSucursal expects it to be
        ' the session's sucursal.
        cls.Comision_sucursal.Sucursal = ClsVariablesSesion.Instancia.Empresa.lstSucursalActivas.First
        cls.Comision.lstComisionSucursal.Add(cls.Comision_sucursal)
        Dim tv As New TreeView
        ' ArmarArbolRubros builds the tree from the two rubros with the child under the parent, so
        ' Nodes(0).Nodes(0) is GASEOSAS.
        cls.ArmarArbolRubros(tv, New List(Of rubro) From {padre, hijo})
        tv.Nodes(0).Nodes(0).Checked = True

        cls.IniciarTrn()
        cls.PersistirComision()
        ' The tree's checked nodes decide the commission's rubros: only GASEOSAS is checked, so
        ' only hijo is stored.
        cls.PersistirConfigurarComision(Nothing, tv)
        cls.gettrn.Commit()

        Dim guardada = Leer(Of comision)(cls.Comision.id)
        Assert.Equal("SEMANAL", guardada.periodo)
        Assert.Equal(ClsVariablesSesion.Instancia.Sucursal.nombre, guardada.vStrSucursal)
        Assert.Equal({hijo.id}, guardada.lstComisionRubro.Select(Function(r) r.rubro_id))

        ' On a plain TreeView checking the parent does not check its child, so this second
        ' configuration has only padre checked and must replace the earlier rubro link.
        tv.Nodes(0).Checked = True
        tv.Nodes(0).Nodes(0).Checked = False
        cls.Comision = guardada
        cls.IniciarTrn()
        cls.PersistirConfigurarComision(Nothing, tv)
        cls.gettrn.Commit()
        Assert.Equal({padre.id}, Leer(Of comision)(guardada.id).lstComisionRubro.Select(Function(r) r.rubro_id))
    End Sub

    ''' <summary>Asignar comisiones a un vendedor: una sola activa por tipo; la dada de baja se reactiva.</summary>
    <Fact>
    Public Sub ElVendedorTieneUnaComisionActivaPorTipo()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c1 As New comision With {.nombre = "VENTA 2%", .tipo = "VENTA", .porcentaje = 2D}
        c1.Insert(conn, Nothing)
        Dim c2 As New comision With {.nombre = "VENTA 3%", .tipo = "VENTA", .porcentaje = 3D}
        c2.Insert(conn, Nothing)
        Dim vendedor As New usuario With {.usuario = "vend" & Guid.NewGuid.ToString("N").Substring(0, 8), .ApeyNom = "VENDEDOR PRUEBA"}
        vendedor.Insert(conn, Nothing)

        Dim cls As New ClsComision With {.Vendedor = vendedor}
        ' Both commissions share tipo VENTA, so the second assignment is refused while the first
        ' is active.
        Assert.True(cls.AsignarComision(c1))
        Assert.False(cls.AsignarComision(c2))
        cls.IniciarTrn()
        ' Saves the links of the listed users in the test's transaction.
        cls.PersisitirUsuarioComision(New List(Of usuario) From {vendedor})
        cls.gettrn.Commit()
        Dim vinculos = usuario_comision.FillListByUsuCom(c1.id, vendedor.id, conn)
        Assert.Single(vinculos)
        Assert.False(vinculos(0).vBaja)

        ' After bajaUsuarioComision the link still exists but is marked as a baja.
        cls.bajaUsuarioComision(c1, vendedor)
        Assert.True(usuario_comision.FillListByUsuCom(c1.id, vendedor.id, conn)(0).vBaja)
        ' A fresh ClsComision with the seller read from the database can take c2, because the only
        ' VENTA commission left is in baja.
        Dim otro As New ClsComision With {.Vendedor = New usuario}
        otro.Vendedor.Fill(vendedor.id, conn)
        Assert.True(otro.AsignarComision(c2))
    End Sub

    ''' <summary>Guardar una condición sin nombre: la pantalla marca el campo y no guarda nada.</summary>
    <Fact>
    Public Sub LaCondicionSinNombreNoSeGuarda()
        BaseDatos.AbrirSesion()
        Using f As New FrmComisionCondicion(ClsVariablesSesion.Instancia)
            f.Show()
            ' Reads the form's controls through their non-public instance properties by name.
            Dim control = Function(nombre As String) f.GetType.GetProperty(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
            Dim antes = ClsEnumerados.Instancia.lstCondicion.Count
            Clic(f, "btnNuevo")
            ' A name of spaces counts as empty.
            CType(control("txtNombre"), TextBox).Text = "  "
            Clic(f, "btnGuardar")
            Assert.Equal("Debe ingresar un Nombre", CType(control("ErrorProvider1"), ErrorProvider).GetError(CType(control("txtNombre"), TextBox)))
            ' An unchanged count in the cached list shows that nothing was saved.
            Assert.Equal(antes, ClsEnumerados.Instancia.lstCondicion.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LasPantallasDeComisionesAbren()
        BaseDatos.AbrirSesion()
        ' Each commission screen must open, show and close without error.
        For Each f As Form In {New FrmComisionCondicion(ClsVariablesSesion.Instancia), New FrmComisionObjetivoVentas(ClsVariablesSesion.Instancia),
                               New FrmConfigurarComisionObjetivo, New FrmAsignacionDeComision(ClsVariablesSesion.Instancia)}
            f.Show()
            Assert.True(f.Visible)
            f.Close()
        Next
    End Sub

    ''' <summary>Configurar una comisión: sus marcas, productos, categorías de cliente, servicios, formas de pago y listas de precio;
    ''' las filas marcadas para borrar se quitan.</summary>
    <Fact>
    Public Sub LaComisionGuardaYQuitaSusVinculos()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim mar As New marca With {.descripcion = "MARCA COMISION"}
        mar.Insert(conn, Nothing)
        Dim prod As New producto With {.cod_bar = "CM" & Guid.NewGuid.ToString("N").Substring(0, 8), .descripcion = "PRODUCTO COMISION"}
        prod.Insert(conn, Nothing)
        Dim cat As New cliente_categoria With {.categoria = "MAYORISTA"}
        cat.Insert(conn, Nothing)
        Dim lp As New lista_precio
        lp.Insert(conn, Nothing)
        Dim serv As New servicio
        serv.Fill(4000, conn)
        ' The first payment form in the cached list stands for any.
        Dim fp = ClsEnumerados.Instancia.Formas_Pago.First

        Dim cls As New ClsComision
        cls.Comision = New comision With {.nombre = "VENTA MARCA", .tipo = "VENTA", .porcentaje = 2D}
        With cls.Comision
            .lstComisionMarca.Add(New comision_marca With {.Marca = mar})
            .lstComisionProducto.Add(New comision_producto With {.Producto = prod})
            .lstComisionClienteCategoria.Add(New comision_cliente_categoria With {.Cliente_Categoria = cat})
            .lstComisionServicio.Add(New comision_servicio With {.Servicio = serv})
            .lstComisionFormaPago.Add(New comision_forma_pago With {.Forma_pago = fp})
            .lstComisionListaPrecio.Add(New comision_lista_precio With {.Lista_precio = lp})
        End With
        cls.IniciarTrn()
        cls.PersistirComision()
        ' An empty TreeView leaves the commission with no rubros.
        cls.PersistirConfigurarComision(Nothing, New TreeView)
        cls.gettrn.Commit()

        Dim guardada = Leer(Of comision)(cls.Comision.id)
        Assert.Equal(mar.id, guardada.lstComisionMarca.Single.marca_id)
        Assert.Equal(prod.id, guardada.lstComisionProducto.Single.producto_id)
        Assert.Equal(cat.id, guardada.lstComisionClienteCategoria.Single.cliente_categoria_id)
        Assert.Equal(4000, guardada.lstComisionServicio.Single.servicio_id)
        Assert.Equal(fp.id, guardada.lstComisionFormaPago.Single.forma_pago_id)
        Assert.Equal(lp.id, guardada.lstComisionListaPrecio.Single.lista_precio_id)

        ' Marking two links with "D" makes the next configuration delete them while the product
        ' link stays.
        guardada.lstComisionMarca.Single.EstadoFila = "D"
        guardada.lstComisionFormaPago.Single.EstadoFila = "D"
        cls.Comision = guardada
        cls.IniciarTrn()
        cls.PersistirConfigurarComision(Nothing, New TreeView)
        cls.gettrn.Commit()
        Dim leida = Leer(Of comision)(guardada.id)
        Assert.Empty(leida.lstComisionMarca)
        Assert.Empty(leida.lstComisionFormaPago)
        Assert.Single(leida.lstComisionProducto)
    End Sub

    ''' <summary>Los porcentajes de un vendedor por rubro y por servicio: cada porcentaje es una comisión del vendedor con lo suyo.</summary>
    <Fact>
    Public Sub ElPorcentajeDelVendedorPorRubro()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim rub As New rubro With {.descripcion = "FIAMBRES"}
        rub.Insert(conn, Nothing)
        Dim rub2 As New rubro With {.descripcion = "QUESOS"}
        rub2.Insert(conn, Nothing)
        Dim vendedor As New usuario With {.usuario = "p" & Guid.NewGuid.ToString("N").Substring(0, 8), .ApeyNom = "VENDEDOR PORCENTAJE"}
        vendedor.Insert(conn, Nothing)
        Dim cls As New ClsComision
        ' Reloads the seller's commission links, reads each commission by id and returns the
        ' single one that matches the condition, failing if none or several do.
        Dim comisionCon = Function(tiene As Func(Of comision, Boolean))
                              vendedor.lst_UsuarioComision = Nothing
                              Return vendedor.lst_UsuarioComision.Select(Function(uc) Leer(Of comision)(uc.comision_id)).Single(tiene)
                          End Function

        cls.IniciarTrn()
        ' Both rubros at 3% go into one commission, hence two rubro rows under it.
        cls.DefinirComisionesRubros(vendedor, New List(Of rubro) From {rub, rub2}, 3D, New List(Of lista_precio))
        cls.gettrn.Commit()
        Assert.Equal(3D, comisionCon(Function(c) c.lstComisionRubro.Exists(Function(r) r.rubro_id = rub.id)).porcentaje)
        Assert.Equal(2, comisionCon(Function(c) c.lstComisionRubro.Exists(Function(r) r.rubro_id = rub.id)).lstComisionRubro.Count)

        Dim serv As New servicio
        serv.Fill(4000, conn)
        cls.IniciarTrn()
        ' The service percentage becomes its own commission with service 4000 at 5%.
        cls.DefinirComisionesServicios(vendedor, New List(Of servicio) From {serv}, 5D, New List(Of lista_precio))
        cls.gettrn.Commit()
        Assert.Equal(5D, comisionCon(Function(c) c.lstComisionServicio.Exists(Function(x) x.servicio_id = 4000)).porcentaje)
    End Sub

    ''' <summary>El objetivo de cobranza desde FrmConfigurarComisionObjetivo: tildar un rubro tilda sus hijos, el nombre vacío toma
    ''' los rubros tildados, un objetivo negativo no se guarda; la grilla muestra lo guardado y borra la fila elegida.</summary>
    <Fact>
    Public Sub ElObjetivoDeCobranzaSeGuardaConLosRubrosTildados()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim padre As New rubro With {.descripcion = "ALMACEN " & Guid.NewGuid.ToString("N").Substring(0, 6)}
        padre.Insert(conn, Nothing)
        Dim hijo As New rubro With {.descripcion = "ACEITES", .rubro_padre_id = padre.id}
        hijo.Insert(conn, Nothing)
        ClsEnumerados.Instancia.Limpiar()
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmConfigurarComisionObjetivo, False)
        frm.Show()
        ' The form is used twice: once with an empty name, which must take the names of the
        ' checked rubros, and once with a distinct name; each time a negative objective is tried
        ' first.
        For Each nombre In {"", padre.descripcion & " B"}
            Pulsar(frm, "btnNuevo")
            Control(Of ComboBox)(frm, "cbxSucursal").SelectedValue = 1
            Control(Of TextBox)(frm, "txtNombre").Text = nombre
            ' The parent's node is found by its Tag being the same rubro object held in the cached
            ' list.
            Dim nodo = Control(Of TreeView)(frm, "tvRubro").Nodes.Cast(Of TreeNode).Single(Function(n) n.Tag Is ClsEnumerados.Instancia.lst_Rubro.Find(Function(r) r.id = padre.id))
            nodo.Checked = True
            ' On this form checking a rubro checks its children.
            Assert.True(nodo.Nodes(0).Checked)
            Control(Of TextBox)(frm, "txtObjetivo").Text = "-5"
            ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)
            ' A refused save leaves the form in edit, so the objective field stays enabled for the
            ' corrected value.
            Assert.True(Control(Of TextBox)(frm, "txtObjetivo").Enabled)
            Control(Of TextBox)(frm, "txtObjetivo").Text = "2000"
            ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)
        Next
        ' The commission saved with the empty name carries the parent rubro's description as its
        ' name.
        Dim guardada = Leer(Of comision)(ClsEnumerados.Instancia.lstComision.Single(Function(c) c.nombre = padre.descripcion).id)
        Assert.Equal("COBRANZA", guardada.tipo)
        ' Both the parent and the child checked through it are stored; sorting makes the check
        ' independent of load order.
        Assert.Equal({padre.id, hijo.id}, guardada.lstComisionRubro.Select(Function(r) r.rubro_id).OrderBy(Function(x) x))

        Dim grilla = Control(Of DataGridView)(frm, "dgvComision")
        Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("colNombre").FormattedValue = padre.descripcion)
        Assert.Equal(padre.descripcion & ", ACEITES", fila.Cells("colStrRubro").FormattedValue)
        Assert.Equal(ClsVariablesSesion.Instancia.Sucursal.nombre, fila.Cells("colSucursal").FormattedValue)
        Assert.Equal(2000D.ToString("N2"), fila.Cells("colObjetivo").FormattedValue)
        ' Se borra la fila elegida con el ratón, y es la que nombra el aviso; luego se elige otra.
        Dim filas = grilla.RowCount
        ' Clicks row 1 as the mouse would, so CurrentRow is that row before deleting.
        ClicEnFila(grilla, 1)
        Dim elegida As comision = grilla.CurrentRow.DataBoundItem
        ' Respondiendo answers the confirmation and returns its messages; the single message must
        ' name the chosen commission.
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Pulsar(frm, "btnEliminar"))
        Assert.Contains("Comisión " & elegida.nombre & "?", avisos.Single)
        Assert.Null(Leer(Of comision)(elegida.id))
        ' The grid loses exactly the deleted row.
        Assert.Equal(filas - 1, grilla.RowCount)
        ClicEnFila(grilla, 0)
        ' Clicking row 0 afterwards must make that row's commission the same object the form's Cls
        ' now holds.
        Assert.Same(grilla.Rows(0).DataBoundItem, Campo(Of ClsComision)(frm, "Cls").Comision)
        frm.Close()
    End Sub
End Class
