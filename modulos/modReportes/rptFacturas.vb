Imports modEntities
Imports Telerik.Reporting

' The invoice, credit-note and voucher layouts: each shows the invoice it is given (see ReporteBase.CargarFactura).

Public Class rptFEPadre
    Inherits ReporteBase
    ''' <summary>
    ''' Reprinting gives the title "REIMPRESIÓN &lt;number&gt;". Otherwise the title is blank, and
    ''' CargarFactura's Trim leaves just the number.
    ''' </summary>
    Public Sub CargarDatos(f As factura, reimprimiendo As Boolean)
        CargarFactura(f, If(reimprimiendo, "REIMPRESIÓN", ""))
    End Sub
End Class

Public Class rptFacturaElectronica
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "")
    End Sub
End Class

Public Class rptFacturaPrueba
    Inherits ReporteBase
    ''' <summary>
    ''' A blank or whitespace title falls back to "COMPROBANTE DE PRUEBA".
    ''' </summary>
    Public Sub CargarDatos(f As factura, Optional tituloComprobante As String = "")
        CargarFactura(f, If(String.IsNullOrWhiteSpace(tituloComprobante), "COMPROBANTE DE PRUEBA", tituloComprobante))
    End Sub
End Class

Public Class rptFacturaPruebaSinGarantia
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura, tituloComprobante As String)
        CargarFactura(f, If(String.IsNullOrWhiteSpace(tituloComprobante), "COMPROBANTE DE PRUEBA", tituloComprobante))
    End Sub
End Class

Public Class rptFacturaPruebaConTalonRetiro
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura, tituloComprobante As String)
        CargarFactura(f, If(String.IsNullOrWhiteSpace(tituloComprobante), "COMPROBANTE DE PRUEBA", tituloComprobante))
        ' Adds the voucher number again as the stub parameter, after everything CargarFactura
        ' sets.
        Parametro("Talón de retiro", f.v_PrefijoTipoNro)
    End Sub
End Class

Public Class rptFacturaPruebaComanda
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "COMANDA DE PRUEBA")
    End Sub
End Class

Public Class rptFacturaEComanda
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "COMANDA")
    End Sub
End Class

Public Class rptComanda
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        ' With conPrecios False the report carries no payments, IVA or total, and its rows have
        ' only description and quantity.
        CargarFactura(f, "COMANDA", False)
        Parametro("Comanda", f.ticket_proforma)
    End Sub
End Class

Public Class rptComprobanteExpediciones
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "REMITO DE SALIDA")
    End Sub
End Class

Public Class rptFacturaVentaCopia
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "COPIA")
    End Sub
End Class

Public Class rptFacturaPreImpresoOyD
    Inherits ReporteBase
    ''' <summary>
    ''' The format text is used verbatim as the title prefix.
    ''' </summary>
    Public Sub CargarDatos(f As factura, formato As String)
        CargarFactura(f, formato)
    End Sub
End Class

Public Class rptFacturaPreImpresoZenriLin
    Inherits ReporteBase
    Public Sub CargarDatos(f As factura, titulo As String)
        CargarFactura(f, titulo)
    End Sub
End Class

Public Class rptFacturaNoConciliada
    Inherits ReporteBase
    ''' <summary>
    ''' The session must have a Sucursal, whose name is added after the invoice data.
    ''' </summary>
    Public Sub CargarDatos(sesion As ClsVariablesSesion, f As factura)
        CargarFactura(f, "")
        Parametro("Sucursal", sesion.Sucursal.nombre)
    End Sub
End Class

''' <summary>The delivery note of an invoice, or of a pre-invoice when no invoice is given; without values it lists only descriptions and quantities.</summary>
Public Class rptComprobanteVenta
    Inherits ReporteBase
    Private ReadOnly Sesion As ClsVariablesSesion

    ''' <summary>
    ''' The session is kept only for the Sucursal parameter that CargarDatos adds in both cases.
    ''' </summary>
    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    ''' <summary>
    ''' The invoice takes precedence, and pre is read only when f is Nothing, so pre must then be
    ''' set. sinValor is passed inverted as conPrecios.
    ''' </summary>
    Public Sub CargarDatos(f As factura, sinValor As Boolean, pre As prefactura)
        If f IsNot Nothing Then
            CargarFactura(f, "REMITO", Not sinValor)
        Else
            DocumentName = $"REMITO {pre.nro_prefactura}"
            Parametro("Fecha", pre.fecha)
            Parametro("Cliente", pre.Cliente.ApeyNom)
            If sinValor Then
                Filas({"Descripción", "Cantidad"}, pre.lst_PrefacturaLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad}))
            Else
                Parametro("Total", pre.v_Total)
                ' Each line amount is computed here as cantidad × precio, for example 3 × 12.50 =
                ' 37.50. The total is taken from pre.v_Total, not summed from the lines.
                Filas(ColumnasLinea, pre.lst_PrefacturaLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad, l.precio, l.cantidad * l.precio}))
            End If
        End If
        Parametro("Sucursal", Sesion.Sucursal.nombre)
    End Sub
End Class

''' <summary>The credit contract of an invoice or pre-invoice, with its guarantors.</summary>
Public Class rptContratoTalririoConfort
    Inherits ReporteBase

    Public Sub CargarDatos(f As factura)
        CargarFactura(f, "CONTRATO")
        AgregarGarantes(f.nplstGarantesContratoCtaCte)
    End Sub

    Public Sub CargarDatos(pre As prefactura)
        DocumentName = $"CONTRATO {pre.nro_prefactura}"
        Parametro("Fecha", pre.fecha)
        Parametro("Cliente", pre.Cliente.ApeyNom)
        Parametro("Total", pre.v_Total)
        Filas(ColumnasLinea, pre.lst_PrefacturaLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad, l.precio, l.cantidad * l.precio}))
        AgregarGarantes(pre.nplstGarantesContratoCtaCte)
    End Sub

    ''' <summary>
    ''' Only items of type entidad are used. Each one adds a "Garante" parameter showing the name
    ''' and, in parentheses, the document number.
    ''' </summary>
    Private Sub AgregarGarantes(garantes As IEnumerable)
        For Each g In garantes.OfType(Of entidad)()
            Parametro("Garante", $"{g.ApeyNom} ({g.nro_documento})")
        Next
    End Sub
End Class

Public Class rptOrdenBeneficio
    Inherits ReporteBase
    Public Sub CargarDatos(ordenBeneficio As factura)
        CargarFactura(ordenBeneficio, "ORDEN DE BENEFICIO")
    End Sub
End Class

Public Class rptOrdenBeneficioV2
    Inherits ReporteBase

    ''' <summary>True when the parameter "FORMATO ORDEN BENEFICIO" asks for this layout.</summary>
    Public Shared Function UsarFormato(ordenBeneficio As factura) As Boolean
        ' Reads the parameter with "V1" as the default and returns True only when its value equals
        ' "V2".
        Return modEntities.parametro.GetValor("FORMATO ORDEN BENEFICIO", "V1", "Formato del reporte de orden de beneficio: V1 o V2.") = "V2"
    End Function

    Public Sub CargarDatos(ordenBeneficio As factura)
        CargarFactura(ordenBeneficio, "ORDEN DE BENEFICIO")
    End Sub
End Class

Public Class rptFacturaNono
    Inherits ReporteBase
    Public Sub CargarDatos(facturas As List(Of factura))
        ' No copies are passed, so the rows have no "Copia" column.
        CargarFacturas(facturas, "FACTURAS")
    End Sub
End Class

Public Class rptFacturaPellaria
    Inherits ReporteBase
    Public Sub CargarDatos(facturas As List(Of factura))
        CargarFacturas(facturas, "FACTURAS")
    End Sub
End Class

Public Class rptFacturaPreImpresoOyDBelvitix
    Inherits ReporteBase
    Private ReadOnly Sesion As ClsVariablesSesion

    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    Public Sub CargarDatos(facturas As List(Of factura))
        CargarFacturas(facturas, "FACTURAS")
        Parametro("Sucursal", Sesion.Sucursal.nombre)
    End Sub
End Class

''' <summary>Orders or invoices printed twice (original and duplicate) when asked.</summary>
Public Class rptPedidoDuplicado
    Inherits ReporteBase

    Public Sub CargarDatos(pedidos As List(Of pedido), facturas As List(Of factura), Optional conDuplicado As Boolean = True, Optional reimprimiendo As Boolean = False)
        ' With a duplicate, every line is listed under "ORIGINAL" and again under "DUPLICADO", and
        ' the Copia column is kept. Two invoices of 3 lines each give 12 rows. Without one, the
        ' single blank copy drops that column.
        Dim copias = If(conDuplicado, {"ORIGINAL", "DUPLICADO"}, {""})
        ' Invoices take precedence; the orders are used only when facturas is Nothing.
        If facturas IsNot Nothing Then
            CargarFacturas(facturas, If(reimprimiendo, "FACTURAS (REIMPRESIÓN)", "FACTURAS"), copias)
        Else
            CargarPedidos(pedidos, copias)
        End If
    End Sub
End Class

''' <summary>A voucher as a book of reports, the form in which it is mailed as one PDF.</summary>
Public Class rptComprobanteConAdjuntos
    Public Shared Function Armar(comprobante As Report, f As factura) As ReportBook
        ' The book takes the voucher's name, which DocumentoToPDFBytes uses as the file name when
        ' none is given.
        Dim libro As New ReportBook With {.DocumentName = comprobante.DocumentName}
        libro.Reports.Add(comprobante)
        Return libro
    End Function
End Class
