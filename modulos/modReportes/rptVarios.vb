Imports modEntities

' The other reports the sales module opens: orders, contracts, banknotes, members, help text, commissions and delivery notes.

Public Class rptPedidoCliente
    Inherits ReporteBase
    Public Sub CargarDatos(pedidos As List(Of pedido))
        CargarPedidos(pedidos)
    End Sub
End Class

Public Class rptContrato
    Inherits ReporteBase
    Public Sub CargarDatos(c As contrato)
        DocumentName = $"CONTRATO {c.numero}"
        Parametro("Cliente", c.Cliente.ApeyNom)
        Parametro("Inicio", c.fecha_inicio)
        If Not String.IsNullOrWhiteSpace(c.observacion) Then Parametro("Observación", c.observacion)
        Filas({"Servicio", "Cantidad"}, c.lstContratoServicio.Select(Function(s) New Object() {s.descripcion, s.cantidad}))
    End Sub
End Class

Public Class rptContratoSyribex
    Inherits rptContrato
End Class

''' <summary>The banknotes taken or given in the payments of an invoice (the two trailing values, which the callers pass as Nothing, are not shown).</summary>
Public Class rptBilletes
    Inherits ReporteBase
    Private ReadOnly Sesion As ClsVariablesSesion

    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    Public Sub CargarDatos(billetes As List(Of billete), f As factura, Optional adicional1 As Object = Nothing, Optional adicional2 As Object = Nothing)
        DocumentName = $"BILLETES {f.v_PrefijoTipoNro}"
        Parametro("Cliente", f.Cliente.ApeyNom)
        Parametro("Sucursal", Sesion.Sucursal.nombre)
        DataSource = billetes
    End Sub
End Class

Public Class rptSolicitudAltaSocio
    Inherits ReporteBase
    Public Sub CargarDatos(socio As cliente)
        DocumentName = $"SOLICITUD DE ALTA DE SOCIO {socio.ApeyNom}"
        Parametro("Socio", socio.ApeyNom)
        Parametro("CUIL", socio.cuil)
        Parametro("Legajo", socio.legajo)
    End Sub
End Class

''' <summary>A help text given as HTML, shown as plain lines.</summary>
Public Class rptHtml
    Inherits ReporteBase
    Public Sub CargarDatos(html As String)
        DocumentName = "Ayuda"
        Dim texto = Text.RegularExpressions.Regex.Replace(html, "<\s*(br|/p|/div|/li|/h\d)\s*/?>", vbLf, Text.RegularExpressions.RegexOptions.IgnoreCase)
        texto = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Replace(texto, "<[^>]+>", ""))
        Filas({"Texto"}, texto.Split(ChrW(10)).Select(Function(l) l.Trim()).Where(Function(l) l <> "").Select(Function(l) New Object() {l}))
    End Sub
End Class

''' <summary>The sales commissions grid, one row per grid row with the grid's columns.</summary>
Public Class rptComisionesDeVentas
    Inherits ReporteBase
    Public Sub CargarDatos(datos As List(Of Dictionary(Of String, String)))
        DocumentName = "COMISIONES DE VENTAS"
        Dim columnas = datos.SelectMany(Function(d) d.Keys).Distinct().ToArray()
        Filas(columnas, datos.Select(Function(d) columnas.Select(Function(c) CObj(If(d.ContainsKey(c), d(c), ""))).ToArray()))
    End Sub
End Class

''' <summary>The delivery note of a pre-invoice as one line: description, packages, declared value and carrier.</summary>
Public Class rptRemitoDistrBelvitix
    Inherits ReporteBase
    Public Sub CargarDatos(pre As prefactura, observacion As String, descripcion As String, cantidad As Integer, valorDeclarado As Decimal, transporte As String)
        DocumentName = $"REMITO {pre.nro_prefactura}"
        Parametro("Cliente", pre.Cliente.ApeyNom)
        Parametro("Transporte", transporte)
        Parametro("Valor declarado", valorDeclarado)
        If Not String.IsNullOrWhiteSpace(observacion) Then Parametro("Observación", observacion)
        Filas({"Descripción", "Bultos"}, {New Object() {descripcion, cantidad}})
    End Sub
End Class
