Imports modEntities
Imports modFiscal.wsfev1
Imports Newtonsoft.Json

''' <summary>
''' Electronic invoices beyond authorizing them: their PDFs, the vouchers ARCA authorized compared with the
''' database, and the file of vouchers received ("Mis Comprobantes") loaded into a table.
''' </summary>
Public Class ClsFacturaElectronica
    Inherits ClsMain

    Public Property lstFe As New List(Of FECompConsResponse)
    Public Property table As New DataTable

    ''' <summary>Saves the PDF of each invoice in Documents\FacturasElectronicas.</summary>
    Public Sub GuardarPDF(lstFacturas As List(Of factura), ptoVta As pto_vta)
        Dim carpeta = IO.Directory.CreateDirectory(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "FacturasElectronicas")).FullName
        For Each f In lstFacturas
            Dim rpt As New modReportes.rptFacturaElectronica
            rpt.CargarDatos(f)
            modReportes.ClsReportes.DocumentoToPDF(rpt, carpeta, False, f.v_PrefijoTipoNro & ".pdf")
        Next
    End Sub

    ''' <summary>Asks ARCA each number of the point of sale and type; what it authorized goes to lstFe with its invoice of the database, if any.</summary>
    Public Sub ConsultarComprobantesEmitidosWSAfip(ptoVta As pto_vta, codigoComprobante As Integer, nros As List(Of Integer))
        lstFe = New List(Of FECompConsResponse)
        Dim fe As New ClsFiscalElectronica
        Dim nroPtoVta = CInt(Val(ptoVta.vNro))
        ' La letra del tipo de ARCA (1-5 A, 6-10 B, 11-13 C; los de crédito 201-213 igual): el número solo no basta.
        Dim letra = If(codigoComprobante Mod 200 <= 5, "A", If(codigoComprobante Mod 200 <= 10, "B", "C"))
        For Each nro In nros
            Dim r = fe.Consultar(nroPtoVta, codigoComprobante, nro)
            If r Is Nothing Then Continue For
            r.Factura = factura.FillListByComprobantes(New List(Of String) From {r.v_CbteDesde}, getConn, 0, "").FirstOrDefault(Function(x) x.tipo = letra)
            r.vClientes = If(r.Factura Is Nothing, r.DocNro.ToString, r.Factura.Cliente.AyN)
            lstFe.Add(r)
        Next
    End Sub

    Private Shared Sub DatosFE(f As factura, fe As FECompConsResponse, ptoVta As pto_vta)
        f.nro_factura = fe.v_CbteDesde
        f.fecha = fe.v_CbteFch
        f.pto_vta_id = ptoVta.id
        f.fe_response = JsonConvert.SerializeObject(fe)
        f.setAdicional("fe_cae", fe.CodAutorizacion)
        f.setAdicional("fe_cae_vto", fe.FchVto)
        f.setAdicional("fe_codigo_comprobante", fe.CbteTipo)
    End Sub

    ''' <summary>Stores a voucher that ARCA authorized and the database lacks, for the customer of its document, with one line for its total.</summary>
    Public Sub InsertarFacturaDeElectronica(fe As FECompConsResponse, ptoVta As pto_vta)
        Dim cli = TablaDB.ClsEntidadAbstract.FillListBy(Of cliente)(getConn, If(fe.DocTipo = 80, "cuil", "nro_documento"), fe.DocNro.ToString).FirstOrDefault
        If cli Is Nothing Then Throw New Exception($"No se encontró el cliente con documento {fe.DocNro}.")
        Dim codigo = fe.CbteTipo
        Dim f As New factura With {.tipo = If(codigo <= 5, "A", If(codigo <= 10, "B", "C")),
                                   .tipo_factura = If(codigo Mod 5 = 2, "NOTA DE DEBITO", If(codigo Mod 5 = 3, "NOTA DE CREDITO", "VENTA")),
                                   .entidad_id = cli.id, .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id,
                                   .usuario_id = ClsVariablesSesion.Instancia.Usuario.id, .conciliado = True}
        DatosFE(f, fe, ptoVta)
        f.vencimiento = f.fecha
        f.Insert(getConn, gettrn)
        Dim linea As New factura_linea With {.factura_id = f.id, .descripcion = "Comprobante " & fe.v_CbteDesde & " autorizado por ARCA", .cantidad = 1,
                                             .precio = fe.ImpTotal, .iva = If(fe.ImpNeto = 0, 0, Math.Round(fe.ImpIVA * 100 / fe.ImpNeto, 1))}
        linea.Insert(getConn, gettrn)
    End Sub

    ''' <summary>Gives an invoice of the database the number, date and authorization ARCA has for it.</summary>
    Public Sub ActualizarDatosFEEnFactura(f As factura, fe As FECompConsResponse, ptoVta As pto_vta)
        DatosFE(f, fe, ptoVta)
        f.Update(getConn, gettrn)
    End Sub

    ''' <summary>Loads the file of received vouchers (CSV separated by ; or Excel) the user chooses into table.</summary>
    Public Sub SeleccionarArchivo()
        Using dlg As New OpenFileDialog With {.Filter = "Comprobantes (*.csv;*.xlsx)|*.csv;*.xlsx", .Title = "Archivo de comprobantes recibidos"}
            If dlg.ShowDialog <> DialogResult.OK Then Return
            Dim filas As New List(Of String())
            If dlg.FileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
                Using pkg As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(dlg.FileName))
                    Dim hoja = pkg.Workbook.Worksheets(1)
                    For r = 1 To If(hoja.Dimension Is Nothing, 0, hoja.Dimension.End.Row)
                        filas.Add(Enumerable.Range(1, hoja.Dimension.End.Column).Select(Function(c) hoja.Cells(r, c).Text).ToArray)
                    Next
                End Using
            Else
                filas = IO.File.ReadAllLines(dlg.FileName).Select(Function(l) l.Split(";"c).Select(Function(c) c.Trim(""""c)).ToArray).ToList
            End If
            ' The header is the row that starts with "Fecha"; dots in its names become # (as the grid binds them).
            Dim inicio = filas.FindIndex(Function(f) f.Length > 0 AndAlso f(0).Trim = "Fecha")
            If inicio < 0 Then Throw New Exception("El archivo no tiene la fila de títulos (Fecha, Tipo, Punto de Venta...).")
            table = New DataTable
            For Each titulo In filas(inicio)
                table.Columns.Add(titulo.Trim.Replace(".", "#"))
            Next
            table.Columns.Add("Factura Cargada")
            table.Columns.Add("motivo")
            For Each f In filas.Skip(inicio + 1).Where(Function(x) x.Any(Function(c) c <> ""))
                table.Rows.Add(f.Take(table.Columns.Count - 2).Cast(Of Object).ToArray)
            Next
        End Using
    End Sub
End Class
