' Stand-in for the Epson fiscal ticket printer (driven by console commands with a text answer): accepts the
' tickets and credit notes, numbers them per letter in a Dispositivo folder, records the Z closings.
Imports System.Text

Namespace FiscalPrinterLib

    Public Class EPSON
        Private ReadOnly _disp As Dispositivo
        Private _enSesion As Boolean
        Private _tipoAbierto As String
        Private _texto As StringBuilder

        ''' <param name="nombre">Device name, e.g. EPSON_0003 for the point of sale it serves.</param>
        Public Sub New(nombre As String)
            _disp = New Dispositivo(nombre)
        End Sub

        Public Sub Abrir()
            _enSesion = True
        End Sub

        Public Sub Cerrar()
            _enSesion = False
            _tipoAbierto = Nothing
        End Sub

        Public ReadOnly Property Conectada As Boolean
            Get
                Return IO.Directory.Exists(_disp.Carpeta)
            End Get
        End Property

        Public ReadOnly Property FechaHora As Date
            Get
                Return Now
            End Get
        End Property

        ''' <param name="tipoDocumento">"T" ticket invoice, "M" credit note, "D" debit note.</param>
        ''' <param name="letra">A, B or C.</param>
        Public Sub AbrirComprobante(tipoDocumento As String, letra As String, cliente As String, documento As String, ivaComprador As String)
            If Not _enSesion Then Throw New InvalidOperationException("Impresora Epson: sin sesión abierta.")
            If _tipoAbierto IsNot Nothing Then Throw New InvalidOperationException("Impresora Epson: ya hay un comprobante abierto.")
            _tipoAbierto = tipoDocumento & letra
            _texto = New StringBuilder($"{tipoDocumento} {letra}{vbLf}Cliente: {cliente} {documento} IVA {ivaComprador}{vbLf}")
        End Sub

        Public Sub ImprimirItem(descripcion As String, cantidad As Decimal, precio As Decimal, iva As Decimal)
            If _tipoAbierto Is Nothing Then Throw New InvalidOperationException("Impresora Epson: no hay comprobante abierto.")
            _texto.AppendLine($"{descripcion} x {cantidad} a {precio:0.00} IVA {iva}%")
        End Sub

        Public Sub Pago(descripcion As String, monto As Decimal)
            If _tipoAbierto Is Nothing Then Throw New InvalidOperationException("Impresora Epson: no hay comprobante abierto.")
            _texto.AppendLine($"PAGO {descripcion} {monto:0.00}")
        End Sub

        ''' <summary>Closes the open document and returns its number.</summary>
        Public Function CerrarComprobante() As Integer
            If _tipoAbierto Is Nothing Then Throw New InvalidOperationException("Impresora Epson: no hay comprobante abierto.")
            Dim nro = _disp.Registrar(_tipoAbierto, _texto.ToString)
            _tipoAbierto = Nothing
            Return nro
        End Function

        Public Function UltimoNumero(tipoDocumento As String, letra As String) As Integer
            Return _disp.Ultimo(tipoDocumento & letra)
        End Function

        Public Function CierreZ() As Integer
            If _tipoAbierto IsNot Nothing Then Throw New InvalidOperationException("Impresora Epson: hay un comprobante abierto.")
            Return _disp.Registrar("Z", "Cierre Z")
        End Function

        Public ReadOnly Property UltimoCierreZ As Integer
            Get
                Return _disp.Ultimo("Z")
            End Get
        End Property
    End Class

End Namespace
