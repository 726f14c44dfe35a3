Imports System.IO
Imports System.Text
Imports System.Globalization
Imports OfficeOpenXml

''' <summary>Funciones de uso general: formatos, validaciones, fechas, barras de progreso, imágenes y exportación.</summary>
Public Module FuncUtiles

#Region "Clases de datos para combos"
    ''' <summary>Opción de un combo con valor Sí/No/Todos (id Nothing).</summary>
    Public Class datoBooleano
        Public Property id As Boolean?
        Public Property valor As String
        Public Sub New(id As Boolean?, valor As String)
            Me.id = id
            Me.valor = valor
        End Sub
    End Class

    ''' <summary>Par clave/texto.</summary>
    Public Class datoCadena
        Public Property id As String
        Public Property valor As String
        Public Sub New(id As String, valor As String)
            Me.id = id
            Me.valor = valor
        End Sub
    End Class
#End Region

#Region "Textos y números"
    ''' <summary>Completa el valor con el carácter hasta el largo indicado, a la izquierda (o a la derecha).</summary>
    Public Function CerosAIzq(valor As String, largo As Integer, Optional caracter As String = "0", Optional izquierda As Boolean = True) As String
        If valor Is Nothing Then valor = ""
        If String.IsNullOrEmpty(caracter) Then caracter = "0"
        Return If(izquierda, valor.PadLeft(largo, caracter(0)), valor.PadRight(largo, caracter(0)))
    End Function

    ''' <summary>
    ''' Filtro de KeyPress para cajas numéricas: devuelve la tecla si se acepta o Chr(0) si no.
    ''' Acepta dígitos, teclas de control, un signo menos al comienzo y, salvo soloEnteros, una coma
    ''' o punto decimal con hasta <paramref name="decimales"/> dígitos detrás.
    ''' </summary>
    Public Function contDecimal(sender As Object, caracter As Char, Optional soloEnteros As Boolean = False, Optional decimales As Integer = 2) As Char
        If Char.IsControl(caracter) Then Return caracter
        Dim txt As TextBoxBase = TryCast(sender, TextBoxBase)
        Dim texto As String = If(txt Is Nothing, "", txt.Text)
        Dim inicio As Integer = If(txt Is Nothing, texto.Length, txt.SelectionStart)
        Dim seleccion As Integer = If(txt Is Nothing, 0, txt.SelectionLength)
        Dim resto As String = texto.Remove(inicio, seleccion)
        Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If caracter = "-"c Then Return If(inicio = 0 AndAlso Not resto.Contains("-"), caracter, Chr(0))
        If caracter = "."c OrElse caracter = ","c Then
            If soloEnteros OrElse decimales <= 0 OrElse resto.Contains(sep) Then Return Chr(0)
            Return sep(0)
        End If
        If Not Char.IsDigit(caracter) Then Return Chr(0)
        Dim pos As Integer = resto.IndexOf(sep)
        If pos >= 0 AndAlso inicio > pos AndAlso resto.Length - pos - 1 >= decimales Then Return Chr(0)
        Return caracter
    End Function

    ''' <summary>CUIT/CUIL argentino: 11 dígitos (se ignoran guiones y espacios) con dígito verificador módulo 11.</summary>
    Public Function CuitValido(cuit As String) As Boolean
        Dim nro As String = If(cuit, "").Replace("-", "").Replace(" ", "").Trim
        If nro.Length <> 11 OrElse Not nro.All(Function(c) Char.IsDigit(c)) Then Return False
        Dim pesos() As Integer = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
        Dim suma As Integer = 0
        For i = 0 To 9
            suma += CInt(nro(i).ToString) * pesos(i)
        Next
        Dim dv As Integer = 11 - (suma Mod 11)
        If dv = 11 Then dv = 0
        If dv = 10 Then Return False
        Return dv = CInt(nro(10).ToString)
    End Function

    ''' <summary>Número de comprobante con punto de venta de 4 o 5 dígitos y número de 8: "0001-00054687".</summary>
    Public Function FacturaNroValido(nro As String) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(If(nro, "").Trim, "^\d{4,5}-\d{8}$")
    End Function

    ''' <summary>True si el texto contiene cada palabra de <paramref name="palabras"/>, sin distinguir mayúsculas.</summary>
    Public Function ContienePalabras(texto As String, palabras As String) As Boolean
        Dim t As String = If(texto, "").ToUpper
        Return If(palabras, "").ToUpper.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).All(Function(p) t.Contains(p))
    End Function

    ''' <summary>Quita del texto cada carácter de <paramref name="invalidos"/>.</summary>
    Public Function SinCaracteresInvalidos(texto As String, invalidos As String) As String
        Return New String(If(texto, "").Where(Function(c) Not invalidos.Contains(c)).ToArray)
    End Function

    ''' <summary>Reemplaza vocales acentuadas y eñes por su letra simple y quita lo que no sea letra, dígito o espacio.</summary>
    Public Function SinCaracteresEspeciales(texto As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(texto, "").Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(c) = UnicodeCategory.NonSpacingMark Then Continue For
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then sb.Append(c)
        Next
        Return sb.ToString.Normalize(NormalizationForm.FormC)
    End Function

    ''' <summary>Importe en letras: "mil doscientos treinta y cuatro con 50/100".</summary>
    Public Function Numero2Letras(numero As String) As String
        Dim valor As Decimal = Math.Round(Math.Abs(CDec(numero)), 2)
        Dim entero As Long = CLng(Math.Floor(valor))
        Dim centavos As Integer = CInt((valor - entero) * 100)
        Return $"{EnteroALetras(entero)} con {centavos:00}/100"
    End Function

    Private ReadOnly Unidades() As String = {"cero", "uno", "dos", "tres", "cuatro", "cinco", "seis", "siete", "ocho", "nueve", "diez",
        "once", "doce", "trece", "catorce", "quince", "dieciséis", "diecisiete", "dieciocho", "diecinueve", "veinte",
        "veintiuno", "veintidós", "veintitrés", "veinticuatro", "veinticinco", "veintiséis", "veintisiete", "veintiocho", "veintinueve"}
    Private ReadOnly Decenas() As String = {"", "", "", "treinta", "cuarenta", "cincuenta", "sesenta", "setenta", "ochenta", "noventa"}
    Private ReadOnly Centenas() As String = {"", "ciento", "doscientos", "trescientos", "cuatrocientos", "quinientos", "seiscientos", "setecientos", "ochocientos", "novecientos"}

    Private Function EnteroALetras(n As Long) As String
        If n < 30 Then Return Unidades(CInt(n))
        If n < 100 Then Return Decenas(CInt(n \ 10)) & If(n Mod 10 > 0, " y " & Unidades(CInt(n Mod 10)), "")
        If n = 100 Then Return "cien"
        If n < 1000 Then Return Centenas(CInt(n \ 100)) & If(n Mod 100 > 0, " " & EnteroALetras(n Mod 100), "")
        If n < 1000000 Then
            Dim miles As Long = n \ 1000
            Return If(miles = 1, "mil", EnteroALetras(miles) & " mil") & If(n Mod 1000 > 0, " " & EnteroALetras(n Mod 1000), "")
        End If
        Dim millones As Long = n \ 1000000
        Return If(millones = 1, "un millón", EnteroALetras(millones) & " millones") & If(n Mod 1000000 > 0, " " & EnteroALetras(n Mod 1000000), "")
    End Function

    ''' <summary>Importe de la primera cuota: absorbe la diferencia de redondeo de las demás.</summary>
    Public Function PrimerCuota(importe As Decimal, cuotas As Integer) As Decimal
        If cuotas <= 1 Then Return importe
        Return importe - Math.Round(importe / cuotas, 2) * (cuotas - 1)
    End Function
#End Region

#Region "Fechas"
    Public Function getPrimerDiaDelMes(fecha As Date) As Date
        Return New Date(fecha.Year, fecha.Month, 1)
    End Function

    Public Function getUltimoDiaDelMes(fecha As Date) As Date
        Return getPrimerDiaDelMes(fecha).AddMonths(1).AddDays(-1)
    End Function

    ''' <summary>La fecha a las 00:00:00.</summary>
    Public Function FechaHoraDesdeInicio(fecha As Date) As Date
        Return fecha.Date
    End Function

    ''' <summary>La fecha a las 23:59:59.</summary>
    Public Function FechaHoraHastaFin(fecha As Date) As Date
        Return fecha.Date.AddDays(1).AddSeconds(-1)
    End Function

    Public Function CalcularDuracion(desde As Date, hasta As Date) As TimeSpan
        Return hasta - desde
    End Function

    ''' <summary>Vencimiento con el formato configurado (por ejemplo "dd/MM/yyyy"); sin formato, la fecha corta.</summary>
    Public Function FormatoStringFechaVtoFactura(vencimiento As Date, formato As String) As String
        Return If(String.IsNullOrWhiteSpace(formato), vencimiento.ToShortDateString, vencimiento.ToString(formato))
    End Function
#End Region

#Region "Barras de progreso"
    ''' <summary>Muestra una ventana de espera con una barra continua y el mensaje; devuelve la ventana para cerrarla después.</summary>
    Public Function CargarBarraDeProgreso(Optional mensaje As String = "Procesando, aguarde por favor...") As Form
        Dim pb As New ProgressBar With {.Style = ProgressBarStyle.Marquee, .MarqueeAnimationSpeed = 30}
        Dim lbl As New Label With {.Text = mensaje}
        Dim frm As Form = FormularioProgreso(pb, lbl)
        frm.Show()
        frm.Refresh()
        Application.DoEvents()
        Return frm
    End Function

    Public Sub CerrarBarraDeProgreso(frm As Form)
        If frm IsNot Nothing AndAlso Not frm.IsDisposed Then
            frm.Close()
            frm.Dispose()
        End If
    End Sub

    ''' <summary>Arma (sin mostrar) una ventana que contiene la etiqueta y la barra que el llamador actualiza.</summary>
    Public Function FormularioProgreso(barra As ProgressBar, etiqueta As Label) As Form
        Dim frm As New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False,
            .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(420, 80), .TopMost = True,
            .ShowInTaskbar = False, .Text = "Procesando"}
        etiqueta.AutoSize = False
        etiqueta.SetBounds(10, 10, 400, 25)
        barra.SetBounds(10, 42, 400, 25)
        frm.Controls.Add(etiqueta)
        frm.Controls.Add(barra)
        Return frm
    End Function
#End Region

#Region "Controles"
    ''' <summary>Ensancha la lista desplegable del combo hasta el ancho de su texto más largo.</summary>
    Public Sub cbxAjustaAncho(cbx As ComboBox)
        Dim ancho As Integer = cbx.Width
        For Each item In cbx.Items
            ancho = Math.Max(ancho, TextRenderer.MeasureText(cbx.GetItemText(item), cbx.Font).Width + SystemInformation.VerticalScrollBarWidth)
        Next
        cbx.DropDownWidth = ancho
    End Sub

    ''' <summary>Lo mismo que cbxAjustaAncho para las listas desplegables con búsqueda.</summary>
    Public Sub cbxAjustaAnchoLista(cbx As Telerik.WinControls.UI.RadDropDownList)
        Dim ancho As Integer = cbx.Width
        For Each item In cbx.Items
            ancho = Math.Max(ancho, TextRenderer.MeasureText(item.Text, cbx.Font).Width + SystemInformation.VerticalScrollBarWidth)
        Next
        cbx.DropDownWidth = ancho
    End Sub

    ''' <summary>Elige la impresora con el diálogo de impresión; si se cancela devuelve la actual.</summary>
    Public Function ConfigurarImpresora(actual As String) As String
        Using dlg As New PrintDialog With {.UseEXDialog = True}
            If Printing.PrinterSettings.InstalledPrinters.Cast(Of String).Contains(actual) Then dlg.PrinterSettings.PrinterName = actual
            If dlg.ShowDialog = DialogResult.OK Then Return dlg.PrinterSettings.PrinterName
        End Using
        Return actual
    End Function
#End Region

#Region "Imágenes"
    Public Function Bytes2Image(bytes As Byte()) As Image
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return Nothing
        Using ms As New MemoryStream(bytes)
            Return New Bitmap(Image.FromStream(ms))
        End Using
    End Function

    Public Function Bytes2Icon(bytes As Byte()) As Icon
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return Nothing
        Using ms As New MemoryStream(bytes)
            Try
                Return New Icon(ms)
            Catch ex As ArgumentException
                ms.Position = 0
                Return Icon.FromHandle(New Bitmap(Image.FromStream(ms)).GetHicon)
            End Try
        End Using
    End Function

    ''' <summary>Une las imágenes una al lado de la otra, separadas por <paramref name="separacion"/> píxeles.</summary>
    Public Function UnirImagenes(imagenes As List(Of Image), separacion As Integer) As Image
        Dim lst = imagenes.Where(Function(i) i IsNot Nothing).ToList
        Dim ancho As Integer = Math.Max(1, lst.Sum(Function(i) i.Width) + separacion * Math.Max(0, lst.Count - 1))
        Dim alto As Integer = Math.Max(1, If(lst.Any, lst.Max(Function(i) i.Height), 1))
        Dim bmp As New Bitmap(ancho, alto)
        Using g = Graphics.FromImage(bmp)
            Dim x As Integer = 0
            For Each img In lst
                g.DrawImage(img, x, 0, img.Width, img.Height)
                x += img.Width + separacion
            Next
        End Using
        Return bmp
    End Function
#End Region

#Region "Archivos"
    ''' <summary>
    ''' Escribe el texto en ruta\[carpeta\]nombre+extensión, creando las carpetas que falten. Con
    ''' agregar, añade al final del archivo (el encabezado sólo va al crearlo); con abrir, lo abre al
    ''' terminar. Devuelve "" o el mensaje del error.
    ''' </summary>
    Public Function CrearArchivoTxt(crearCarpeta As Boolean, carpeta As String, ruta As String, texto As String, nombre As String,
                                    extension As String, codificacion As Encoding, abrir As Boolean, agregar As Boolean, encabezado As String) As String
        Try
            Dim dir As String = If(crearCarpeta AndAlso Not String.IsNullOrEmpty(carpeta), Path.Combine(ruta, carpeta), ruta)
            Directory.CreateDirectory(dir)
            If Not String.IsNullOrEmpty(extension) AndAlso Not nombre.EndsWith(extension, StringComparison.OrdinalIgnoreCase) Then nombre &= extension
            Dim archivo As String = Path.Combine(dir, nombre)
            Dim nuevo As Boolean = Not agregar OrElse Not File.Exists(archivo)
            Using sw As New StreamWriter(archivo, agregar, If(codificacion, Encoding.UTF8))
                If nuevo AndAlso Not String.IsNullOrEmpty(encabezado) Then sw.WriteLine(encabezado)
                sw.Write(texto)
            End Using
            If abrir Then Process.Start(archivo)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>Guarda el PDF en la carpeta con el nombre dado (agrega .pdf si falta) y lo abre si se pide.</summary>
    Public Function DescargarPDF(pdf As Byte(), carpeta As String, abrir As Boolean, nombre As String) As String
        Directory.CreateDirectory(carpeta)
        If Not nombre.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then nombre &= ".pdf"
        Dim archivo As String = Path.Combine(carpeta, nombre)
        File.WriteAllBytes(archivo, pdf)
        If abrir Then Process.Start(archivo)
        Return archivo
    End Function

    ''' <summary>Exporta las columnas visibles de la grilla a un libro de Excel que el usuario elige dónde guardar.</summary>
    Public Sub DataGridView2Excel(dgv As DataGridView)
        Using dlg As New SaveFileDialog With {.Filter = "Libro de Excel (*.xlsx)|*.xlsx", .FileName = If(dgv.FindForm?.Text, "Datos") & ".xlsx"}
            If dlg.ShowDialog <> DialogResult.OK Then Return
            Dim columnas = dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList
            Using paquete As New ExcelPackage
                Dim hoja = paquete.Workbook.Worksheets.Add("Datos")
                For c = 0 To columnas.Count - 1
                    hoja.Cells(1, c + 1).Value = columnas(c).HeaderText
                    hoja.Cells(1, c + 1).Style.Font.Bold = True
                Next
                Dim fila As Integer = 2
                For Each r As DataGridViewRow In dgv.Rows
                    If r.IsNewRow OrElse Not r.Visible Then Continue For
                    For c = 0 To columnas.Count - 1
                        Dim v = r.Cells(columnas(c).Index).Value
                        hoja.Cells(fila, c + 1).Value = If(TypeOf v Is Image OrElse TypeOf v Is Byte(), Nothing, v)
                        If TypeOf v Is Date Then hoja.Cells(fila, c + 1).Style.Numberformat.Format = "dd/MM/yyyy"
                    Next
                    fila += 1
                Next
                If hoja.Dimension IsNot Nothing Then hoja.Cells(hoja.Dimension.Address).AutoFitColumns()
                paquete.SaveAs(New FileInfo(dlg.FileName))
            End Using
        End Using
    End Sub
#End Region

End Module
