Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Las promociones de pronto consumo desde su pantalla: el alta con su campaña, y el cambio y la baja de sus líneas.</summary>
Public Class PromocionProntoConsumoTests
    Private Const Privado = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Sub Clic(frm As Form, metodo As String)
        frm.GetType.GetMethod(metodo, Privado).Invoke(frm, {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Function Campo(Of T)(frm As Form, nombre As String) As T
        Return DirectCast(frm.GetType.GetField(nombre, Privado).GetValue(frm), T)
    End Function

    ''' <summary>Hace la acción contestando cada diálogo que se abre: llenar los propios, y "Sí" o cerrar los avisos.</summary>
    Private Shared Sub ConDialogos(accion As Action, llenar As Action(Of Form))
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       If d.GetType.Assembly.GetName.Name <> "System.Windows.Forms" Then
                                           llenar(d)
                                       Else
                                           Dim si = d.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes")
                                           If si IsNot Nothing Then si.PerformClick() Else d.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
    End Sub

    Private Shared Sub Elegir(grilla As DataGridView, fila As DataGridViewRow)
        grilla.CurrentCell = fila.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
    End Sub

    <Fact>
    Public Sub CreaLaPromocionYCambiaYQuitaSuLinea()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PRONTO " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim frm As New modVentas.FrmPromocionProntoConsumo
        frm.Show()
        ConDialogos(Sub() Clic(frm, "btnAgregar_Click"), Sub(d)
                                                            Campo(Of TextBox)(d, "txtDescripcion").Text = desc
                                                            Clic(d, "btnAceptar_Click")
                                                        End Sub)
        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(conn, "descripcion", desc).Single
        Assert.Equal("PRONTO CONSUMO", prom.tipo)
        Assert.Equal("PROMOCIONES PARA PRONTO CONSUMO", prom.Marketing.descripcion)

        ' The line of a product near its expiry, as the stock screens leave it.
        Dim prod As New producto With {.descripcion = "LECHE", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .producto_id = prod.id, .descripcion = "LECHE", .tipo = "PORCENTAJE", .descuento = 20D}
        lin.Insert(conn, Nothing)
        Clic(frm, "btnBuscar_Click")
        Dim grilla = DirectCast(frm.Controls.Find("dgvPromociones", True).Single, DataGridView)
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Dim lineas = DirectCast(frm.Controls.Find("dgvPromocionLinea", True).Single, DataGridView)
        Elegir(lineas, lineas.Rows(0))

        ConDialogos(Sub() Clic(frm, "btnModificarLinea_Click"), Sub(d)
                                                                   Campo(Of ComboBox)(d, "cbxLista").SelectedItem = "IMPORTE"
                                                                   Campo(Of TextBox)(d, "txtDato").Text = "150"
                                                                   Clic(d, "btnAceptar_Click")
                                                               End Sub)
        lin.Fill(lin.id, conn)
        Assert.Equal("IMPORTE", lin.tipo)
        Assert.Equal(150D, lin.descuento)

        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Elegir(lineas, lineas.Rows(0))
        ConDialogos(Sub() Clic(frm, "btnEliminarLinea_Click"), Nothing)
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of promocion_linea)(conn, "promocion_id", prom.id))
        frm.Close()
    End Sub
End Class
