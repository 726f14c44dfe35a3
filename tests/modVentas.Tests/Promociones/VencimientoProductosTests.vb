Imports modEntities
Imports Xunit

''' <summary>Los lotes del depósito de vencidos desde su pantalla: la lista con su vencimiento, el cambio de vencimiento de una parte y el pase a un depósito de venta.</summary>
Public Class VencimientoProductosTests
    ''' <summary>Contesta los FrmIngresar de la pantalla: la fecha, la cantidad y el depósito destino.</summary>
    Private Shared Sub Ingresar(d As Form, fecha As Date, cantidad As String, deposito_id As Integer)
        ' The prompt's _tipoDato chooses the answer: 'F' sets the date, 'D' sets the quantity, and
        ' any other value picks the depot in the combo. This lets one helper answer every
        ' FrmIngresar the screen opens, whatever their order.
        Select Case Campo(Of Char)(d, "_tipoDato")
            Case "F"c : Campo(Of DateTimePicker)(d, "dtpDato").Value = fecha
            Case "D"c : Campo(Of TextBox)(d, "txtDato").Text = cantidad
            Case Else : Campo(Of ComboBox)(d, "cbxDato").SelectedValue = deposito_id
        End Select
        ' Accept is clicked after whichever field was filled.
        Campo(Of Button)(d, "btnAceptar").PerformClick()
    End Sub

    Private Shared Function Lotes(producto_id As Integer) As List(Of producto_lote)
        ' The lots are ordered by id, so index 0 is the original lot and index 1 is the lot split
        ' off from it later.
        Return TablaDB.ClsEntidadAbstract.FillListBy(Of producto_lote)(ClsVariablesSesion.Instancia.getConn, "producto_id", producto_id).OrderBy(Function(l) l.id).ToList
    End Function

    <Fact>
    Public Sub CambiaElVencimientoDeParteDelLoteYLoPasaAlDepositoDeVenta()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The session's FechaHoy is used so that the dates built here match the dates the screen
        ' formats.
        Dim hoy = ClsVariablesSesion.Instancia.FechaHoy
        Dim prod As New producto With {.descripcion = "QUESO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' The lot holds 10 units in depot 5000 and expired two days ago. The line after it records
        ' the same 10 units as stock of that depot.
        Call New producto_lote With {.producto_id = prod.id, .deposito_id = 5000, .cantidad = 10D, .vencimiento = hoy.AddDays(-2)}.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 5000)

        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmAdmVencimientoProductos, False)
        Using frm
            frm.Show()
            Dim grilla = Control(Of DataGridView)(frm, "dgvProductos")
            ' elegirLote runs the search again on every call, because each operation changes the
            ' lots. It then selects the row bound to the lot at position i, read fresh from the
            ' database.
            Dim elegirLote = Function(i As Integer)
                                 Pulsar(frm, "btnBuscar")
                                 Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, producto_lote).id = Lotes(prod.id)(i).id)
                                 Elegir(grilla, fila)
                                 Return fila
                             End Function
            ' The screen opens with depot 5000 chosen.
            Assert.Equal(5000, Control(Of ComboBox)(frm, "cbxDeposito").SelectedValue)
            ' The expected date uses the short "d" format so it can be compared with the cell's
            ' formatted value.
            Assert.Equal(hoy.AddDays(-2).ToString("d"), elegirLote(0).Cells("colVencimiento").FormattedValue)
            ' The answers are a new expiry 30 days ahead and a quantity of 4. The depot 0 is
            ' passed only to fill the helper's parameter.
            ConDialogos(Sub() Pulsar(frm, "btnModificarFechaVencimiento"), Sub(d) Ingresar(d, hoy.AddDays(30), "4", 0))
            ' Changing the expiry of part of the lot splits it: the original keeps 10 − 4 = 6 and
            ' a new lot gets 4.
            Assert.Equal({6D, 4D}, Lotes(prod.id).Select(Function(l) l.cantidad))

            ' The split lot is chosen and must show the new date, 30 days ahead.
            Assert.Equal(hoy.AddDays(30).ToString("d"), elegirLote(1).Cells("colVencimiento").FormattedValue)
            ' The 4 units of the split lot are moved to depot 5001, and the date answer is today.
            ConDialogos(Sub() Pulsar(frm, "btnQuitarDeDepositoVencidos"), Sub(d) Ingresar(d, hoy, "4", 5001))
            ' Only the split lot changes depot, and the original stays in 5000.
            Assert.Equal({5000, 5001}, Lotes(prod.id).Select(Function(l) l.deposito_id))
            ' The stock record of depot 5001 now holds the 4 moved units.
            Assert.Equal(4D, TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(conn, "producto_id", prod.id, "deposito_id", 5001).Single.cantidad)
            ' After the move the grid lists no lot of depot 5001.
            Assert.DoesNotContain(grilla.Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, producto_lote).deposito_id = 5001)

        End Using
    End Sub
    ''' <summary>Facturar de prueba los lotes elegidos: la factura guardada del cliente elegido, una línea por lote, y el lote y su existencia en cero.</summary>
    <Fact>
    Public Sub FacturaLosLotesElegidos()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' El rubro del producto con la cuenta contable que pide la factura.
        Dim c As New cuenta With {.descripcion = "VENTAS VENCIDOS", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO VENCIDOS", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        ' The product costs 121, has control_lote on, and gets a random barcode.
        Dim prod As New producto With {.descripcion = "MANTECA", .precio_vta = 121D, .rubro_id = r.id, .control_lote = True, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' The lot holds 3 units in depot 5000 and expires today. The stock of that depot is set to
        ' the same 3.
        Dim lote As New producto_lote With {.producto_id = prod.id, .deposito_id = 5000, .cantidad = 3D, .vencimiento = ClsVariablesSesion.Instancia.FechaHoy}
        lote.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 3D, 5000)
        ' The random surname makes the search in DlgCliente find only this client, so the first
        ' row of its grid is the right one.
        Dim cli As New cliente With {.nombre = "ANA", .apellido = "LOTES " & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)

        Dim avisos As List(Of String)
        Using frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmAdmVencimientoProductos, False)
            frm.Show()
            Pulsar(frm, "btnBuscar")
            Dim grilla = Control(Of DataGridView)(frm, "dgvProductos")
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(f) DirectCast(f.DataBoundItem, producto_lote).id = lote.id))
            ' Contestando returns the messages shown during the click into avisos. The handler
            ' ignores every dialog that is not a DlgCliente.
            avisos = FrmAdmPresupuestosTests.Contestando(Sub() Pulsar(frm, "btnFacturaPrueba"),
                        Sub(d)
                            If Not TypeOf d Is modEntidad.DlgCliente Then Exit Sub
                            Campo(Of TextBox)(d, "txtBuscar").Text = cli.apellido
                            Campo(Of Button)(d, "btnBuscar").PerformClick()
                            Dim clientes = Campo(Of DataGridView)(d, "dgvClientes")
                            Elegir(clientes, clientes.Rows(0))
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        End Sub)
        End Using
        Dim fac = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(conn, "entidad_id", cli.id)
        ' The messages are joined into the failure text, so a refused invoice shows why it was
        ' refused.
        Assert.True(fac.Count = 1, String.Join(" | ", avisos))
        Assert.False(fac(0).conciliado)
        Dim linea = fac(0).lst_FacturaLinea.Single
        ' The invoice line keeps the lot's product and depot 5000, and it bills the lot's 3 units
        ' at the product price of 121.
        Assert.Equal({prod.id, 5000}, {linea.producto_id, linea.deposito_id})
        Assert.Equal({3D, 121D}, {linea.cantidad, linea.precio})
        lote.Fill(lote.id, conn)
        ' The lot and the stock of depot 5000 both drop from 3 to 0.
        Assert.Equal(0D, lote.cantidad)
        Assert.Equal(0D, TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(conn, "producto_id", prod.id, "deposito_id", 5000).Single.cantidad)
    End Sub
    ''' <summary>Remito al proveedor y baja de stock de parte de un lote vencido: el lote y la existencia bajan; una cantidad mayor que la del lote se rechaza.</summary>
    <Fact>
    Public Sub RemiteAlProveedorYDaDeBajaParteDelLote()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prod As New producto With {.descripcion = "YOGUR", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' The lot holds 10 units in depot 5000 and expired yesterday. The line after it records
        ' the same 10 as stock of that depot.
        Dim lote As New producto_lote With {.producto_id = prod.id, .deposito_id = 5000, .cantidad = 10D, .vencimiento = ClsVariablesSesion.Instancia.FechaHoy.AddDays(-1)}
        lote.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 5000)
        Dim prov As New proveedor With {.razon_social = "LACTEOS SA"}
        prov.Insert(conn, Nothing)
        ' El remito sale de la existencia por cantidad: el parámetro que la activa, mientras dura la prueba.
        Dim antes = parametro.GetValor("USA PRODUCTO_CANTIDAD", "0", "")
        Dim usa = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "USA PRODUCTO_CANTIDAD", "sucursal_id", 0).Single
        usa.valor = "1" : usa.Update(conn, Nothing)
        ' vueltas counts how many times each lot dialog has been answered.
        Dim vueltas As New Dictionary(Of Form, Integer)
        ' Cada pantalla de lotes primero recibe una cantidad mayor que la del lote (se avisa y sigue abierta), después la buena.
        Dim sacar = Sub(d As Form, cantidad As String)
                        ' AndAlso binds tighter than OrElse, so the answer is skipped when the
                        ' dialog has already been answered twice, or when it is not the topmost
                        ' modal form still open.
                        If vueltas.ContainsKey(d) AndAlso vueltas(d) > 1 OrElse Application.OpenForms.Cast(Of Form).Last(Function(x) x.Modal) IsNot d Then Return
                        vueltas(d) = If(vueltas.ContainsKey(d), 2, 1)
                        ' The first answer is 99, more than the lot's 10, which is refused. The
                        ' second is the real quantity.
                        d.Controls.OfType(Of DataGridView).Single.Rows(0).Cells("colCantidad").Value = If(vueltas(d) = 1, "99", cantidad)
                        ' BeginInvoke queues the Accept click to run after this handler returns,
                        ' instead of clicking from inside it.
                        d.BeginInvoke(New Action(Sub() Campo(Of Button)(d, "btnAceptar").PerformClick()))
                    End Sub
        Try
            Using frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmAdmVencimientoProductos, False)
                frm.Show()
                Dim grilla = Control(Of DataGridView)(frm, "dgvProductos")
                Pulsar(frm, "btnBuscar")
                Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, producto_lote).id = lote.id))
                ConDialogos(Sub() Pulsar(frm, "btnGenerarRemitoProveedor"),
                            Sub(d)
                                ' The provider dialog is answered by putting the provider in Tag
                                ' and setting DialogResult to OK. Every other dialog gets 3 units.
                                If TypeOf d Is modEntidad.DlgProveedor Then d.Tag = prov : d.DialogResult = DialogResult.OK Else sacar(d, "3")
                            End Sub)
                ' The lot is selected again before the stock removal.
                Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, producto_lote).id = lote.id))
                ConDialogos(Sub() Pulsar(frm, "btnBajaDeStock"),
                            Sub(d)
                                        ' The FrmIngresar prompt is answered with the first item
                                        ' of its combo, and the lot dialog gets 2 units.
                                        If TypeOf d Is modFunciones.FrmIngresar Then
                                    Campo(Of ComboBox)(d, "cbxDato").SelectedIndex = 0
                                    Campo(Of Button)(d, "btnAceptar").PerformClick()
                                Else
                                    sacar(d, "2")
                                End If
                            End Sub)
            End Using
        Finally
            usa.valor = antes : usa.Update(conn, Nothing)
        End Try
        lote.Fill(lote.id, conn)
        ' 10 units, minus 3 sent with the remito, minus 2 removed, leaves 5 in both the lot and
        ' the depot's stock.
        Assert.Equal(5D, lote.cantidad)
        Assert.Equal(5D, TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(conn, "producto_id", prod.id, "deposito_id", 5000).Single.cantidad)
        Dim remito = TablaDB.ClsEntidadAbstract.FillListBy(Of remito)(conn, "proveedor_id", prov.id).Single
        ' The provider's single remito has one line with the 3 units sent.
        Assert.Equal(3D, TablaDB.ClsEntidadAbstract.FillListBy(Of remito_linea)(conn, "remito_id", remito.id).Single.cantidad)
    End Sub
End Class
