Imports Xunit
Imports modEntities

''' <summary>Los buscadores de productos como los abren las pantallas de presupuesto: el producto elegido vuelve a la pantalla.</summary>
Public Class DlgProductoTests

    ''' <summary>Un producto nuevo con ese precio y una descripción que sólo él tiene.</summary>
    Friend Shared Function NuevoProducto(precio As Decimal) As producto
        ' The GUID fragments make the description and barcode unique, so a search by part of the
        ' description returns only this product.
        Dim prod As New producto With {.descripcion = "BUSCADO " & Guid.NewGuid.ToString("N").Substring(0, 10).ToUpper, .precio_vta = precio,
                                       .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Return prod
    End Function

    ''' <summary>Contesta el buscador eligiendo la fila del objeto con ese id; la cantidad que pide la pantalla, 2.</summary>
    Friend Shared Sub ElegirEnBuscador(d As Form, id As Integer)
        ' FrmIngresar is answered as a quantity prompt. The form's result is read from Tag, so Tag
        ' is set to 2 before closing with OK.
        If TypeOf d Is modFunciones.FrmIngresar Then
            d.Tag = 2D : d.DialogResult = DialogResult.OK
        ElseIf TypeOf d Is modStock.DlgBuscar Then
            ' Filas is read through Campo, outside the dialog's public members. Each row's id is
            ' read by late binding, so the same helper serves products, jobs and existences alike.
            Dim filas = Campo(Of List(Of Object))(d, "Filas")
            Dim i = filas.FindIndex(Function(o) CInt(CallByName(o, "id", CallType.Get)) = id)
            ' An id that is not listed leaves the dialog unanswered.
            If i < 0 Then Return
            Dim grilla = d.Controls.OfType(Of DataGridView).Single
            ' Making a cell of row i current selects that row, which the accept button then
            ' returns.
            grilla.CurrentCell = grilla.Rows(i).Cells(0)
            CType(d.AcceptButton, Button).PerformClick()
        End If
    End Sub

    <Fact>
    Public Sub ElProductoElegidoSeAgregaAlPresupuestoDelCliente()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "PRODUCTO", .ApeyNom = "CLIENTE PRODUCTO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim prod = NuevoProducto(50D)
        ' Sin cliente no se busca.
        Using frm As New FrmPresupuesto
            frm.Show()
            ' Responder collects the messages shown during the click. One of them must ask for a
            ' client.
            Dim avisos = Respuestas.Responder(Sub() Clic(frm, "btnBuscarProductos_Click"))
            Assert.Contains(avisos, Function(m) m.Contains("Seleccione Cliente"))
        End Using
        Using frm As New FrmPresupuesto(cli)
            frm.Show()
            ' The first two characters are dropped, so the search matches on a fragment.
            Control(Of TextBox)(frm, "txtProducto").Text = prod.descripcion.Substring(2)
            ConDialogos(Sub() Clic(frm, "btnBuscarProductos_Click"), Sub(d) ElegirEnBuscador(d, prod.id))
            ' Single fails if the search added no line or more than one.
            Dim linea = Campo(Of ClsPresupuesto)(frm, "Cls").Presupuesto.lstPresupuestoLinea.Single
            Assert.Equal(prod.id, linea.producto_id)
            Assert.Equal(2D, linea.cantidad)
            Assert.Equal(50D, linea.precio)
        End Using
    End Sub

    <Fact>
    Public Sub LaExistenciaElegidaLlenaLaLineaYElPrecioCeroSeRechaza()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "EXISTENCIA", .ApeyNom = "CLIENTE EXISTENCIA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim prod = NuevoProducto(80D)
        ' The product priced 0 checks that a free item is not accepted into the line.
        Dim gratis = NuevoProducto(0D)
        For Each p In {prod, gratis}
            ' Each product gets 5 units in deposit 1, so each has exactly one producto_cantidad
            ' row for the Single lookup below.
            producto_cantidad.ActualizarStkCantidad(ClsVariablesSesion.Instancia.getConn, Nothing, p.id, 5D, 1)
        Next
        ' This older form's search lists existences, so the row is chosen by producto_cantidad id,
        ' not by product id.
        Dim existencia = Function(p As producto) TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(Nothing, "producto_id", p.id).Single.id
        Using frm As New frmPresupuestoOld(cli, ClsVariablesSesion.Instancia)
            frm.Show()
            Control(Of TextBox)(frm, "txtProducto").Text = gratis.descripcion
            ConDialogos(Sub() Clic(frm, "btnBuscarProducto_Click"), Sub(d) ElegirEnBuscador(d, existencia(gratis)))
            ' Choosing the zero-priced existence leaves the price box empty.
            Assert.Equal("", Control(Of TextBox)(frm, "txtPrecio").Text)

            Control(Of TextBox)(frm, "txtProducto").Text = prod.descripcion
            ConDialogos(Sub() Clic(frm, "btnBuscarProducto_Click"), Sub(d) ElegirEnBuscador(d, existencia(prod)))
            Assert.Equal(prod.id, Campo(Of ClsPresupuesto)(frm, "Cls").ProductoCantidad.Producto.id)
            ' The quantity is 1 here, not the 2 that ElegirEnBuscador gives to a quantity prompt.
            Assert.Equal(1D, CDec(Control(Of TextBox)(frm, "txtCantidad").Text))
            Assert.Equal(80D, CDec(Control(Of TextBox)(frm, "txtPrecio").Text))
            Assert.True(Control(Of Button)(frm, "btnAgregar").Enabled)
        End Using
    End Sub
End Class
