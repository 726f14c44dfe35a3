Imports Xunit
Imports modFiscal
Imports modFiscal.wsfev1
Imports modEntities

''' <summary>The ARCA client of modFiscal against the stand-in server (stubs/arca), which the test starts on a free port.</summary>
Public Class ArcaTests
    Implements IDisposable

    ''' <summary>
    ''' The local server process that this instance starts, and kills in Dispose.
    ''' </summary>
    Private ReadOnly servidor As Process
    ''' <summary>
    ''' GetTempFileName creates the file. The constructor deletes it before the server starts, and
    ''' Dispose deletes it again.
    ''' </summary>
    Private ReadOnly datos As String = IO.Path.GetTempFileName

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own server and data file.
    ''' That is why UltimoAutorizado starts at 0 and why Pedido(1) is accepted first.
    ''' </summary>
    Public Sub New()
        Dim dir = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim exe As String = Nothing
        ' The search walks up from the test assembly's folder. TrimEnd drops a trailing separator,
        ' and GetDirectoryName returns Nothing at the root, which ends the loop.
        While dir IsNot Nothing AndAlso exe Is Nothing
            Dim c = IO.Path.Combine(dir, "stubs", "arca", "bin", "Debug", "net48", "arca.exe")
            If IO.File.Exists(c) Then exe = c
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Assert.True(exe IsNot Nothing, "Falta stubs/arca/bin/Debug/net48/arca.exe: dotnet build stubs/arca/arca.vbproj")
        IO.File.Delete(datos)
        ' Port 0 lets the system pick a free port. The listener is stopped right away so that the
        ' server can bind to that number.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim puerto = DirectCast(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' Under Mono the exe is run through "mono" with its quoted path first. Arguments then look
        ' like "…/arca.exe" 51234 "…/tmp.tmp", and without Mono just 51234 "…/tmp.tmp".
        Dim mono = Type.GetType("Mono.Runtime") IsNot Nothing
        servidor = Process.Start(New ProcessStartInfo(If(mono, "mono", exe), $"{If(mono, """" & exe & """ ", "")}{puerto} ""{datos}""") With {.UseShellExecute = False})
        ' Url and Cuit are shared settings, so they point every ClsFiscalElectronica at this
        ' server until Dispose clears them.
        AFIP_Fe_Param.Url = $"http://127.0.0.1:{puerto}/wsfev1/service.asmx"
        AFIP_Fe_Param.Cuit = 20123456786
        Dim fe As New ClsFiscalElectronica
        ' The loop polls HayConexion up to 100 times with 100 ms pauses, waiting about 10 s in
        ' all. If the server never answers, the constructor still returns and the tests fail on
        ' their first call.
        For i = 1 To 100
            If fe.HayConexion Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill runs only if the process is still alive. The shared settings are cleared so that
        ' later tests do not reach a closed port.
        If Not servidor.HasExited Then servidor.Kill()
        AFIP_Fe_Param.Url = Nothing
        AFIP_Fe_Param.Cuit = 0
        IO.File.Delete(datos)
    End Sub

    ''' <summary>
    ''' Pedido builds a request for point 3, type 6 with one detail numbered nro to nro, where total
    ''' 121 = net 100 + VAT 21.
    ''' </summary>
    Private Shared Function Pedido(nro As Long) As FECAERequest
        Return New FECAERequest With {.FeCabReq = New FECAECabRequest With {.PtoVta = 3, .CbteTipo = 6},
            .FeDetReq = {New FECAEDetRequest With {.CbteDesde = nro, .CbteHasta = nro, .CbteFch = Date.Today.ToString("yyyyMMdd"), .ImpTotal = 121, .ImpNeto = 100, .ImpIVA = 21}}}
    End Function

    <Fact>
    Public Sub UnSegundoComprobanteRecibeElNumeroSiguiente()
        Dim fe As New ClsFiscalElectronica
        Dim ultimo = fe.UltimoAutorizado(3, 6)
        Assert.Equal(0, ultimo)

        Dim r1 = fe.Solicitar(Pedido(ultimo + 1))
        Assert.Null(fe.Errmensaje)
        Dim cae1 = r1.FeDetResp.First.CAE
        ' The server answers with a 14-character CAE that expires ten days from today.
        Assert.Equal(14, cae1.Length)
        Assert.Equal(Date.Today.AddDays(10).ToString("yyyyMMdd"), r1.FeDetResp.First.CAEFchVto)

        ' Each authorised voucher moves the last number for point 3, type 6 up by one: 0, then 1,
        ' then 2.
        Assert.Equal(ultimo + 1, fe.UltimoAutorizado(3, 6))
        fe.Solicitar(Pedido(ultimo + 2))
        Assert.Null(fe.Errmensaje)
        Assert.Equal(ultimo + 2, fe.UltimoAutorizado(3, 6))
        ' Other types of the same point of sale keep their own numbering.
        Assert.Equal(0, fe.UltimoAutorizado(3, 1))

        ' Consultar returns the first voucher with the same CAE and the same total that Solicitar
        ' received.
        Dim consulta = fe.Consultar(3, 6, ultimo + 1)
        Assert.Equal(cae1, consulta.CodAutorizacion)
        Assert.Equal(121D, consulta.ImpTotal)
    End Sub

    <Fact>
    Public Sub UnNumeroQueNoEsElSiguienteSeRechaza()
        Dim fe As New ClsFiscalElectronica
        fe.Solicitar(Pedido(1))
        Assert.Null(fe.Errmensaje)

        ' The last number is 1, so the next one accepted is 2. Number 3 is rejected with result
        ' "R", and the observation names 2 as the next number.
        Dim r = fe.Solicitar(Pedido(3))
        Assert.Contains("10016", fe.Errmensaje)
        Assert.Equal("R", r.FeCabResp.Resultado)
        Assert.Contains("proximo: 2", CType(fe._objFECAEResponse.FeDetResp.First, FEDetResponse).Observaciones.First.Msg)
        ' The rejected request leaves the count at 1. Asking for voucher 3 then returns Nothing
        ' and sets Errmensaje.
        Assert.Equal(1, fe.UltimoAutorizado(3, 6))
        Assert.Null(fe.Consultar(3, 6, 3))
        Assert.Contains("602", fe.Errmensaje)
    End Sub

    ''' <summary>Una venta guardada como la guarda la pantalla de venta por cantidad (FrmFacturaClienteCantidad), en el punto de venta dado.</summary>
    Friend Shared Function VentaGuardada(ptoVtaId As Integer) As factura
        ' VentaGuardada builds one sale: a new client and product, 10 units of stock, one line of
        ' 1 × 121 with 21 VAT and a single 121 payment with forma_pago_id 1. It is persisted in
        ' one transaction and committed.
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "CLIENTE FE", .ApeyNom = "CLIENTE FE", .iva = "CONSUMIDOR FINAL", .nro_documento = "20111222"}
        cli.Insert(conn, Nothing)
        ' The bar code is 12 characters of a new Guid, so each call creates a distinct product.
        Dim prod As New producto With {.descripcion = "PRUEBA FE", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)
        Dim fac As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = ptoVtaId, .sucursal_id = 1,
                                     .usuario_id = 1, .entidad_id = cli.id, .fecha = ClsMain.FechaHoy, .vencimiento = ClsMain.FechaHoy}
        fac.lst_FacturaLinea = New List(Of factura_linea) From {
            New factura_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 1D, .precio = 121D, .iva = 21D, .deposito_id = 1}}
        fac.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 1, .importe = 121D}}
        ' The number joins the point of sale's vNro and ReturnLastNro padded to 8 digits with
        ' zeros. For the first sale on point 7000 the test expects 0003-00000001.
        fac.nro_factura = fac.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(fac.ReturnLastNro(1, "B", True, ptoVtaId), 8, "0", True)
        Dim cls As New modVentas.ClsFacturaVta With {.Factura = fac}
        cls.IniciarTrn()
        ' Nothing is committed until gettrn.Commit, so the sale is only visible to the later reads
        ' after that line.
        cls.PersistirFacturaVentaCantidad(False, False)
        cls.gettrn.Commit()
        Return fac
    End Function

    <Fact>
    Public Sub LaVentaElectronicaRecibeCAEYElNumeroSiguiente()
        ' Two sales on point 7000 are expected to get 0003-00000001 and 0003-00000002.
        Dim f1 = VentaGuardada(7000)
        Dim f2 = VentaGuardada(7000)
        Assert.Equal("0003-00000001", f1.nro_factura)
        Assert.Equal("0003-00000002", f2.nro_factura)
        Dim guardada As New factura
        guardada.Fill(f2.id, ClsVariablesSesion.Instancia.getConn)
        ' The CAE saved in the invoice's "fe_cae" extra must be the one the server reports for
        ' point 3, type 6, number 2.
        Assert.Equal(New ClsFiscalElectronica().Consultar(3, 6, 2).CodAutorizacion, guardada.getAdicional("fe_cae"))
    End Sub
End Class
