Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Las facturas de cliente del menú: por líneas y por cantidades, cobradas y guardadas.</summary>
Public Class FacturaClienteTests
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private Shared ReadOnly _azar As New Random

    Private Shared Function Campo(obj As Object, nombre As String) As Object
        Dim p = obj.GetType.GetProperty(nombre, Flags)
        Return If(p IsNot Nothing, p.GetValue(obj), obj.GetType.GetField(nombre, Flags).GetValue(obj))
    End Function

    Private Shared Sub Llamar(frm As Form, metodo As String)
        frm.GetType.GetMethod(metodo, Flags).Invoke(frm, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Muestra la pantalla en el punto de venta 1: el primero de la lista puede ser el fiscal que dejó otra prueba.</summary>
    Private Shared Sub Mostrar(frm As Form)
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
    End Sub

    Private Shared Function Cliente() As cliente
        Dim cli As New cliente With {.nombre = "FACTURA", .ApeyNom = "CLIENTE FACTURADO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Return cli
    End Function

    Private Shared Sub AgregarLinea(fac As factura, precio As Decimal)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS RUBRO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO FACTURA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim p As New producto With {.cod_bar = "FC" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO CLIENTE", .precio_vta = precio, .rubro_id = r.id}
        p.Insert(conn, Nothing)
        fac.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = fac, .moneda_id = 1, .Producto = p, .producto_id = p.id, .descripcion = p.descripcion,
                                                         .cod_bar = p.cod_bar, .deposito_id = 1, .cantidad = 3, .precio = precio, .iva = 21})
    End Sub

    Private Shared Sub Pagar(fac As factura)
        fac.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = fac, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                        .forma_pago_id = 1, .importe = fac.v_TotalFactura})
    End Sub

    <Fact>
    Public Sub FacturarAlClienteGuardaLaFacturaConSuNumero()
        BaseDatos.AbrirSesion()
        Dim cli = Cliente()
        Dim frm As New FrmFacturaCliente(cli, True)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarLinea(cls.Factura, 25D)
        Pagar(cls.Factura)
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)

        Dim guardar = Sub() frm.btnGuardar_Click(Nothing, EventArgs.Empty)
        FacturaExistenciaTests.Respondiendo(guardar)
        Assert.Equal(0, cls.Factura.id)
        Assert.StartsWith("Verifique que el cliente tenga cargado el CUIT", CType(Campo(frm, "erpError"), ErrorProvider).GetError(Campo(frm, "chkConsumidorFinal")))

        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' Guardada la factura, la descripción de compra va a la impresora: sin impresora instalada, Mono lo rechaza.
        Dim avisos As List(Of String) = Nothing
        Dim sinImpresora = Record.Exception(Sub() avisos = FacturaExistenciaTests.Respondiendo(guardar))
        If sinImpresora IsNot Nothing Then Assert.IsType(Of Drawing.Printing.InvalidPrinterException)(sinImpresora)
        Assert.True(cls.Factura.id > 0)
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(cli.id, guardada.entidad_id)
        Assert.StartsWith(Campo(frm, "cbxPtoVta").Text & "-", guardada.nro_factura)
    End Sub

    <Fact>
    Public Sub FacturarPorCantidadesSoloConLaDiferenciaEnCero()
        BaseDatos.AbrirSesion()
        Dim cli = Cliente()
        Dim frm As New FrmFacturaClienteCantidad(cli, "VENTA", True, ClsVariablesSesion.Instancia)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarLinea(cls.Factura, 40D)

        FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnGuardar_Click"))
        Assert.Equal(0, cls.Factura.id)

        Pagar(cls.Factura)
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnGuardar_Click"))
        Assert.True(cls.Factura.id > 0)
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        Assert.Equal(cli.id, guardada.entidad_id)
        Assert.Equal(3D, Assert.Single(guardada.lst_FacturaLinea).cantidad)
    End Sub
End Class
