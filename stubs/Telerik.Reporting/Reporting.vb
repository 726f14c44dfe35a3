' Stand-in for Telerik Reporting (a report renderer that can't be had): a report holds a title (DocumentName), its parameters and its data rows, and lays them out as plain text lines.
Imports System.Globalization
Imports System.Reflection

Namespace Telerik.Reporting

    ''' <summary>A document that can be shown, printed or rendered: one report or a book of reports.</summary>
    Public Interface IReportDocument
        ReadOnly Property DocumentName As String
        Function ReportesDelDocumento() As List(Of Report)
    End Interface

    Public Enum ReportParameterType
        [String]
        [Integer]
        Float
        DateTime
        [Boolean]
    End Enum

    Public Class ReportParameter
        Public Property Name As String
        Public Property Type As ReportParameterType
        Public Property Value As Object
        Public Property Visible As Boolean = True

        Public Sub New(name As String, type As ReportParameterType, value As Object)
            Me.Name = name
            Me.Type = type
            Me.Value = value
        End Sub
    End Class

    Public Class ReportParameterCollection
        Inherits ObjectModel.Collection(Of ReportParameter)

        Public Overloads Sub Add(name As String, type As ReportParameterType, value As Object)
            Add(New ReportParameter(name, type, value))
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As ReportParameter
            Get
                Return Me.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class PageSettings
        Public Property PaperKind As Printing.PaperKind = Printing.PaperKind.A4
        Public Property PaperSize As Drawing.SizeU
        Public Property Landscape As Boolean
    End Class

    Public Class Report
        Implements IReportDocument

        Private _documentName As String

        Public Sub New()
            Name = Me.GetType().Name
        End Sub

        Public Property Name As String
        Public Property DataSource As Object
        Public ReadOnly Property ReportParameters As New ReportParameterCollection
        Public ReadOnly Property PageSettings As New PageSettings

        ''' <summary>The report's title; the rendered file takes its name from it.</summary>
        Public Property DocumentName As String Implements IReportDocument.DocumentName
            Get
                Return If(String.IsNullOrEmpty(_documentName), Name, _documentName)
            End Get
            Set(value As String)
                _documentName = value
            End Set
        End Property

        ''' <summary>
        ''' Telerik Reporting's IReportDocument has no such member; the stub adds it so that a
        ''' single report and a book can both be walked as a list of reports, and a single report
        ''' gives a list holding only itself.
        ''' </summary>
        Public Function ReportesDelDocumento() As List(Of Report) Implements IReportDocument.ReportesDelDocumento
            Return New List(Of Report) From {Me}
        End Function

        ''' <summary>The data rows as a table: a DataTable as is, a list by the public properties of its items, one object as one row.</summary>
        Public Function TablaDeDatos() As DataTable
            ' Telerik Reporting has no such method; here a DataTable passes through untouched,
            ' while any other source is flattened to text columns, one for each readable public
            ' property of a simple type, so nested objects and collections are dropped.
            If TypeOf DataSource Is DataTable Then Return DirectCast(DataSource, DataTable)
            Dim tabla As New DataTable(DocumentName)
            If DataSource Is Nothing Then Return tabla
            Dim items As IEnumerable = If(TypeOf DataSource Is IEnumerable AndAlso Not TypeOf DataSource Is String,
                                          DirectCast(DataSource, IEnumerable), New Object() {DataSource})
            For Each item In items
                If item Is Nothing Then Continue For
                If EsValorSimple(item.GetType()) Then
                    If tabla.Columns.Count = 0 Then tabla.Columns.Add("Valor")
                    tabla.Rows.Add(Formatear(item))
                    Continue For
                End If
                Dim props = item.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).
                    Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso EsValorSimple(p.PropertyType)).ToList()
                Dim fila = tabla.NewRow()
                For Each p In props
                    If Not tabla.Columns.Contains(p.Name) Then tabla.Columns.Add(p.Name)
                    fila(p.Name) = Formatear(p.GetValue(item, Nothing))
                Next
                tabla.Rows.Add(fila)
            Next
            Return tabla
        End Function

        ''' <summary>The report as text lines: title, parameters, then the rows in aligned columns.</summary>
        Public Function Renglones() As List(Of String)
            ' Rendering here gives plain text lines in place of Telerik's paged output formats
            ' such as PDF; the title line comes from DocumentName, which falls back to Name.
            Dim lineas As New List(Of String) From {DocumentName, ""}
            For Each p In ReportParameters.Where(Function(x) x.Visible)
                lineas.Add($"{p.Name}: {Formatear(p.Value)}")
            Next
            Dim tabla = TablaDeDatos()
            If tabla.Columns.Count = 0 Then Return lineas
            lineas.Add("")
            Dim anchos = tabla.Columns.Cast(Of DataColumn).Select(
                Function(c) Math.Min(40, Math.Max(c.ColumnName.Length, tabla.Rows.Cast(Of DataRow).Select(Function(r) Formatear(r(c)).Length).DefaultIfEmpty(0).Max()))).ToArray()
            Dim armar = Function(valores As IEnumerable(Of String)) String.Join(" | ", valores.Select(Function(v, i) Recortar(v, anchos(i)).PadRight(anchos(i)))).TrimEnd()
            lineas.Add(armar(tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            lineas.Add(New String("-"c, anchos.Sum() + 3 * (anchos.Length - 1)))
            For Each r As DataRow In tabla.Rows
                lineas.Add(armar(r.ItemArray.Select(Function(v) Formatear(v))))
            Next
            Return lineas
        End Function

        Private Shared Function Recortar(texto As String, ancho As Integer) As String
            Return If(texto.Length > ancho, texto.Substring(0, ancho), texto)
        End Function

        Private Shared Function EsValorSimple(t As Type) As Boolean
            t = If(Nullable.GetUnderlyingType(t), t)
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date)
        End Function

        Public Shared Function Formatear(valor As Object) As String
            If valor Is Nothing OrElse TypeOf valor Is DBNull Then Return ""
            If TypeOf valor Is Date Then
                Dim f = DirectCast(valor, Date)
                Return If(f.TimeOfDay = TimeSpan.Zero, f.ToString("dd/MM/yyyy"), f.ToString("dd/MM/yyyy HH:mm"))
            End If
            If TypeOf valor Is Decimal OrElse TypeOf valor Is Double OrElse TypeOf valor Is Single Then
                Return Convert.ToDecimal(valor).ToString("N2", CultureInfo.CurrentCulture)
            End If
            Return Convert.ToString(valor, CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>Several reports shown, printed and rendered one after the other.</summary>
    Public Class ReportBook
        Implements IReportDocument

        Public ReadOnly Property Reports As New List(Of Report)
        Public Property DocumentName As String Implements IReportDocument.DocumentName
            Get
                Return If(String.IsNullOrEmpty(_documentName), If(Reports.FirstOrDefault()?.DocumentName, "ReportBook"), _documentName)
            End Get
            Set(value As String)
                _documentName = value
            End Set
        End Property
        Private _documentName As String

        Public Function ReportesDelDocumento() As List(Of Report) Implements IReportDocument.ReportesDelDocumento
            Return Reports.ToList()
        End Function
    End Class

    Public MustInherit Class ReportSource
    End Class

    Public Class InstanceReportSource
        Inherits ReportSource
        Public Property ReportDocument As IReportDocument
    End Class

End Namespace
