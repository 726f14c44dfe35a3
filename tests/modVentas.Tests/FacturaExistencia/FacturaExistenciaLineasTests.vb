Imports System.Reflection
Imports modEntities
Imports modFunciones
Imports Xunit

''' <summary>Las líneas de la pantalla de venta: conceptos, trabajos, garantías, cantidades y precios, el equipo y su orden, y el cupón de tarjeta.</summary>
Public Class FacturaExistenciaLineasTests
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function Campo(obj As Object, nombre As String) As Object
        Dim p = obj.GetType.GetProperty(nombre, Flags)
        Return If(p IsNot Nothing, p.GetValue(obj), obj.GetType.GetField(nombre, Flags).GetValue(obj))
    End Function

    ''' <summary>Hace clic como el usuario, contestando cada pedido de dato con las respuestas en orden (en una lista, el texto del elemento) y cada aviso con Sí; devuelve los textos que mostró.</summary>
    Private Shared Function Contestando(frm As Form, metodo As String, ParamArray respuestas() As String) As List(Of String)
        Dim avisos As New List(Of String)
        Dim cola As New Queue(Of String)(respuestas)
        ClsVariablesSesion.Instancia.SetMDI(Nothing)
        Using t As New Timer With {.Interval = 150}
            AddHandler t.Tick, Sub()
                                   ' Sólo el diálogo de arriba: los de abajo no reciben clics.
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                   If f IsNot Nothing Then
                                       If TypeOf f Is FrmIngresar AndAlso cola.Count > 0 Then
                                           avisos.Add(CType(Campo(f, "lblMensaje"), Label).Text)
                                           Dim cbx As ComboBox = Campo(f, "cbxDato")
                                           If f.Controls.Contains(cbx) Then cbx.SelectedIndex = cbx.FindStringExact(cola.Dequeue) Else CType(Campo(f, "txtDato"), TextBox).Text = cola.Dequeue
                                           f.GetType.GetMethod("btnAceptar_Click", Flags).Invoke(f, {Nothing, EventArgs.Empty})
                                       Else
                                           avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text))
                                           f.DialogResult = If(TypeOf f Is FrmIngresar, DialogResult.Cancel, DialogResult.Yes)
                                       End If
                                   End If
                               End Sub
            t.Start()
            frm.GetType.GetMethod(metodo, Flags).Invoke(frm, {Nothing, EventArgs.Empty})
        End Using
        Return avisos
    End Function

    Private Shared Function Abrir(comprobante As String, cli As cliente) As FrmFacturaExistencia
        Dim frm As New FrmFacturaExistencia(comprobante, True, True, cli, True, Nothing, "", False)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        Return frm
    End Function

    Private Shared Function NuevoServicio(descripcion As String, tipo As String, importe As Decimal) As servicio
        Dim s As New servicio With {.codigo = descripcion, .descripcion = descripcion, .tipo = tipo, .aplicable = "CLIENTE", .cuenta_id = 4003, .importe = importe, .iva = 21}
        s.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.lstServicio = Nothing
        Return s
    End Function

    Private Shared Sub Elegir(frm As FrmFacturaExistencia, fila As Integer)
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        dgv.CurrentCell = dgv.Rows(fila).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
    End Sub

    <Fact>
    Public Sub ElConceptoSeAgregaYSeLeCambianCantidadPrecioYBonificacion()
        BaseDatos.AbrirSesion()
        NuevoServicio("FLETE " & Now.Ticks, "FLETE", 50D)
        Dim desc = ClsEnumerados.Instancia.lstServicio.Last.descripcion
        Dim frm = Abrir("FACTURA", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")

        Contestando(frm, "btnConcepto_Click", desc, "50")
        Dim fl = Assert.Single(cls.Factura.lst_FacturaLinea)
        Assert.Equal(desc, fl.descripcion)
        Elegir(frm, 0)
        Contestando(frm, "btnModificarCantidad_Click", "3")
        Contestando(frm, "btnModificarImporte_Click", "40")
        Assert.Equal(120D, cls.Factura.v_TotalFactura)
        Contestando(frm, "btnBonificarPrecio_Click", "30")
        Assert.Equal(30D, fl.bonificacion)
        Assert.Equal(90D, cls.Factura.v_TotalFactura)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElTrabajoSeBuscaPorSuCodigo()
        BaseDatos.AbrirSesion()
        Dim s = NuevoServicio("ALINEADO " & Now.Ticks, "TRABAJO", 70D)
        Dim frm = Abrir("PRESUPUESTO", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim txt As TextBox = Campo(frm, "txtCodigoTrabajo")

        txt.Text = "NO EXISTE"
        Dim avisos = Contestando(frm, "btnTrabajo_Click")
        Assert.Empty(cls.Factura.lst_FacturaLinea)
        Assert.Contains(avisos, Function(a) a.Contains("No se encontraron servicios"))
        txt.Text = CStr(s.id)
        Contestando(frm, "btnTrabajo_Click", "75")
        Assert.Equal(75D, Assert.Single(cls.Factura.lst_FacturaLinea).precio)
        frm.Dispose()
    End Sub
End Class
