' Stand-in for the memory of a fiscal printer (Hasar through FiscalPrinterLib, Epson ticket): a folder per device
' holding the last number of each document type, every document printed and every Z closing.
Imports System.IO

Namespace FiscalPrinterLib

    ''' <summary>
    ''' One device: a folder under FISCALPRINTERLIB_DIR (or the user's local application data) named after the
    ''' device. contadores.txt keeps "TIPO=ultimo" lines, documentos.txt and cierres_z.txt keep what was printed.
    ''' </summary>
    Public Class Dispositivo
        Public ReadOnly Property Carpeta As String

        Public Sub New(nombre As String)
            Dim raiz = Environment.GetEnvironmentVariable("FISCALPRINTERLIB_DIR")
            If String.IsNullOrEmpty(raiz) Then raiz = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FiscalPrinterLib")
            Carpeta = Path.Combine(raiz, nombre)
            Directory.CreateDirectory(Carpeta)
        End Sub

        Private ReadOnly Property ArchivoContadores As String
            Get
                Return Path.Combine(Carpeta, "contadores.txt")
            End Get
        End Property

        Private Function LeerContadores() As Dictionary(Of String, Integer)
            Dim d As New Dictionary(Of String, Integer)
            If File.Exists(ArchivoContadores) Then
                For Each l In File.ReadAllLines(ArchivoContadores)
                    Dim p = l.Split("="c)
                    If p.Length = 2 Then d(p(0)) = CInt(p(1))
                Next
            End If
            Return d
        End Function

        ''' <summary>Last number given to the document type (0 when none).</summary>
        Public Function Ultimo(tipo As String) As Integer
            Dim d = LeerContadores()
            Return If(d.ContainsKey(tipo), d(tipo), 0)
        End Function

        ''' <summary>Gives the document the next number of its type and records it; returns the number.</summary>
        Public Function Registrar(tipo As String, texto As String) As Integer
            SyncLock GetType(Dispositivo)
                Dim d = LeerContadores()
                Dim nro = If(d.ContainsKey(tipo), d(tipo), 0) + 1
                d(tipo) = nro
                File.WriteAllLines(ArchivoContadores, d.Select(Function(kv) kv.Key & "=" & kv.Value).ToArray)
                Dim archivo = If(tipo = "Z", "cierres_z.txt", "documentos.txt")
                File.AppendAllText(Path.Combine(Carpeta, archivo), $"--- {tipo} {nro:00000000} {Now:yyyy-MM-dd HH:mm:ss}{vbLf}{texto}{vbLf}")
                Return nro
            End SyncLock
        End Function
    End Class

End Namespace
