Imports modEntities

''' <summary>The Epson ticket printer of a point of sale (brand EPSON_TICKET); without one, the branch's first.</summary>
Public Class ClsFiscalEPSONTICKET
    Public Property PtoVta As pto_vta
    Private _impresora As FiscalPrinterLib.EPSON

    Public Sub New()
        Me.New(ClsEnumerados.Instancia.lstPtoVtaSucursal.FirstOrDefault(Function(pv) pv.vEsFiscal AndAlso pv.PtoVtaFiscal.marca.ToUpper = "EPSON_TICKET"))
    End Sub

    Public Sub New(ptoVta As pto_vta)
        Me.PtoVta = ptoVta
    End Sub

    Private ReadOnly Property Impresora As FiscalPrinterLib.EPSON
        Get
            If PtoVta Is Nothing Then Throw New Exception("La sucursal no tiene impresora fiscal EPSON_TICKET.")
            If _impresora Is Nothing Then _impresora = ClsFiscal.ImpresoraEpson(PtoVta)
            Return _impresora
        End Get
    End Property

    Public Function ControlarSiTieneFiscal() As Boolean
        Try
            Return Impresora.Conectada
        Catch
            Return False
        End Try
    End Function

    Public Sub InicializarFinalizar(iniciar As Boolean)
        If iniciar Then Impresora.Abrir() Else Impresora.Cerrar()
    End Sub

    Public Function HoraIgualAlSistema() As Boolean
        Return Impresora.FechaHora.Date = ClsMain.FechaHora.Date
    End Function

    ''' <summary>Last number of the letter and kind of voucher (VENTA, NOTA DE CREDITO, NOTA DE DEBITO); for "LOTE", the last Z closing.</summary>
    Public Function BuscarUltimoNroGenerado(tipo As String, tipo_factura As String) As Integer
        Select Case UCase(tipo_factura)
            Case "LOTE" : Return Impresora.UltimoCierreZ
            Case "NOTA DE CREDITO" : Return Impresora.UltimoNumero("M", UCase(tipo))
            Case "NOTA DE DEBITO" : Return Impresora.UltimoNumero("D", UCase(tipo))
            Case Else : Return Impresora.UltimoNumero("T", UCase(tipo))
        End Select
    End Function

    ''' <summary>Prints the invoice or note with its quantities, prices and payments.</summary>
    Public Sub GenerarDocumentoFiscalCantidad(factura As factura)
        ClsFiscal.Imprimir(factura, "")
    End Sub

    Public Sub CierreZ()
        Impresora.CierreZ()
    End Sub
End Class
