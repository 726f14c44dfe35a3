Imports Xunit
Imports modEntities
Imports modFiscal
Imports modFiscal.wsfev1
Imports modVentas

''' <summary>La consulta de comprobantes emitidos de FrmFECompConsultar contra el servidor de ARCA de prueba (stubs/arca).</summary>
<Collection("BaseDatos")>
Public Class FrmFECompConsultarTests
    Implements IDisposable

    ''' <summary>
    ''' The stub service runs as a separate process for the life of each test instance, and Dispose
    ''' kills it.
    ''' </summary>
    Private ReadOnly servidor As Process
    Private ReadOnly datos As String = IO.Path.GetTempFileName

    Public Sub New()
        ' The search starts at the folder of the test assembly and climbs one parent at a time
        ' until the stub executable is found or the root is passed.
        Dim dir = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim exe As String = Nothing
        While dir IsNot Nothing AndAlso exe Is Nothing
            Dim c = IO.Path.Combine(dir, "stubs", "arca", "bin", "Debug", "net48", "arca.exe")
            If IO.File.Exists(c) Then exe = c
            ' The separator is trimmed so that GetDirectoryName returns the parent. At the root it
            ' returns Nothing, which ends the loop.
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        ' GetTempFileName creates the file. Deleting it keeps only a unique path, and the stub
        ' starts with no data file.
        IO.File.Delete(datos)
        ' Binding to port 0 lets the system choose a free port. The listener is stopped at once so
        ' the stub can bind to that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim puerto = DirectCast(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        servidor = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {puerto} ""{datos}""") With {.UseShellExecute = False})
        ' The fiscal service is pointed at the stub on that port, with the CUIT used for the
        ' requests.
        AFIP_Fe_Param.Url = $"http://127.0.0.1:{puerto}/wsfev1/service.asmx"
        AFIP_Fe_Param.Cuit = 20123456786
        Dim fe As New ClsFiscalElectronica
        ' This waits up to 100 × 100 ms (about ten seconds) for the stub to answer before the test
        ' goes on.
        For i = 1 To 100
            If fe.HayConexion Then Exit For
            Threading.Thread.Sleep(100)
        Next
        AbrirSesion()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not servidor.HasExited Then servidor.Kill()
        IO.File.Delete(datos)
        ' Clearing the URL keeps later tests from calling a server that no longer runs.
        AFIP_Fe_Param.Url = Nothing
    End Sub

    Private Shared Function Control(Of T As Control)(f As Form, nombre As String) As T
        ' The search includes nested controls, and First throws if no control has that name.
        Return DirectCast(f.Controls.Find(nombre, True).First, T)
    End Function

    <Fact>
    Public Sub MuestraLosComprobantesAutorizadosQueNoEstanEnLaBase()
        ' Abierta desde el menú y cerrada sin consultar (los números vacíos), se cierra.
        Dim principal = CType(ClsVariablesSesion.Instancia.GetMDI, FrmPrincipal)
        principal.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Consultar comprobantes electrónicos").PerformClick()
        ' Last is the consultation form the menu just opened as an MDI child.
        Dim abierta = principal.MdiChildren.OfType(Of FrmFECompConsultar).Last
        abierta.Close()
        Assert.True(abierta.IsDisposed)
        Dim fe As New ClsFiscalElectronica
        ' Vouchers 1 and 2 of type 11 at point of sale 1 are authorized straight through the
        ' service, so they exist at the stub but not in the database. Their totals are 100 net +
        ' 21 VAT = 121.
        For nro = 1 To 2
            fe.Solicitar(New FECAERequest With {.FeCabReq = New FECAECabRequest With {.PtoVta = 1, .CbteTipo = 11},
                .FeDetReq = {New FECAEDetRequest With {.CbteDesde = nro, .CbteHasta = nro, .DocTipo = 96, .DocNro = 30111222, .CbteFch = Date.Today.ToString("yyyyMMdd"), .ImpTotal = 121, .ImpNeto = 100, .ImpIVA = 21}}})
            Assert.Null(fe.Errmensaje)
        Next
        Using frm As New FrmFECompConsultar
            frm.Show()
            Dim tipo = Control(Of ComboBox)(frm, "cbxTipoComprobante")
            tipo.SelectedItem = DirectCast(tipo.DataSource, List(Of afip_tablas)).First(Function(x) x.codigo = "11")
            Control(Of TextBox)(frm, "txtNroDesde").Text = "1"
            ' The range 1 to 3 covers the two authorized vouchers plus a number that does not
            ' exist. Only 2 rows are expected, both counted as missing from the database.
            Control(Of TextBox)(frm, "txtNroHasta").Text = "3"
            Clic(frm, "btnConsultar")
            Dim dgv = Control(Of DataGridView)(frm, "dgvFacturas")
            Assert.Equal(2, dgv.RowCount)
            Assert.Equal("# No Registradas en la BD: 2", Control(Of Label)(frm, "lblCantNoBD").Text)
        End Using
    End Sub
End Class
