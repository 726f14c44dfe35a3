Imports modEntities
Imports Telerik.Reporting

''' <summary>
''' Base of the module's reports: each report keeps the data it is given as its title (DocumentName),
''' its parameters (header and totals) and its rows (DataSource), which the viewer shows and the
''' renderer prints or saves as PDF.
''' </summary>
Public MustInherit Class ReporteBase
    Inherits Report

    Protected Shared ReadOnly ColumnasLinea As String() = {"Descripción", "Cantidad", "Precio", "Importe"}

    Protected Sub Parametro(nombre As String, valor As Object)
        Dim tipo = If(TypeOf valor Is Date, ReportParameterType.DateTime,
                   If(TypeOf valor Is Decimal OrElse TypeOf valor Is Double, ReportParameterType.Float,
                   If(TypeOf valor Is Integer OrElse TypeOf valor Is Long, ReportParameterType.Integer,
                   If(TypeOf valor Is Boolean, ReportParameterType.Boolean, ReportParameterType.String))))
        ReportParameters.Add(nombre, tipo, valor)
    End Sub

    Protected Sub Filas(columnas As String(), filas As IEnumerable(Of Object()))
        Dim tabla As New DataTable(DocumentName)
        For Each c In columnas
            tabla.Columns.Add(c, GetType(Object))
        Next
        For Each f In filas
            tabla.Rows.Add(f)
        Next
        DataSource = tabla
    End Sub

    ''' <summary>One invoice: number, date, customer, payments, totals and lines.</summary>
    Protected Sub CargarFactura(f As factura, titulo As String, Optional conPrecios As Boolean = True)
        DocumentName = $"{titulo} {f.v_PrefijoTipoNro}".Trim()
        Parametro("Fecha", f.fecha)
        Parametro("Cliente", f.Cliente.ApeyNom)
        If Not String.IsNullOrWhiteSpace(f.observacion) Then Parametro("Observación", f.observacion)
        If Not String.IsNullOrWhiteSpace(f.v_CAE) Then
            Parametro("CAE", f.v_CAE)
            Parametro("Vto. CAE", f.getAdicional("fe_cae_vto"))
        End If
        If conPrecios Then
            For Each p In f.lst_Pago
                Parametro($"Pago {p.NombreFormaPago}", p.importe)
            Next
            Parametro("IVA", f.v_TotalIva)
            Parametro("Total", f.v_TotalFactura)
            Filas(ColumnasLinea, f.lst_FacturaLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad, l.precio, l.v_Subtotal}))
        Else
            Filas({"Descripción", "Cantidad"}, f.lst_FacturaLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad}))
        End If
    End Sub

    ''' <summary>Several invoices in one report: a total per invoice, and the lines of all with their voucher (and copy, when more than one).</summary>
    Protected Sub CargarFacturas(facturas As List(Of factura), titulo As String, Optional copias As String() = Nothing)
        DocumentName = titulo
        For Each f In facturas
            Parametro($"Total {f.v_PrefijoTipoNro}", f.v_TotalFactura)
        Next
        If copias Is Nothing Then copias = {""}
        Dim saltar = If(copias.Length > 1, 0, 1)
        Filas({"Copia", "Comprobante", "Fecha", "Cliente"}.Concat(ColumnasLinea).Skip(saltar).ToArray(),
              From c In copias From f In facturas From l In f.lst_FacturaLinea
              Select New Object() {c, f.v_PrefijoTipoNro, f.fecha, f.Cliente.ApeyNom, l.descripcion, l.cantidad, l.precio, l.v_Subtotal}.Skip(saltar).ToArray())
    End Sub

    ''' <summary>Orders: customer per order, and the lines of all with their order (and copy, when more than one).</summary>
    Protected Sub CargarPedidos(pedidos As List(Of pedido), Optional copias As String() = Nothing)
        DocumentName = "PEDIDOS"
        For Each p In pedidos
            Parametro($"Pedido {p.nro}", p.ClienteSucursal.Cliente.ApeyNom)
            If Not String.IsNullOrWhiteSpace(p.observaciones) Then Parametro($"Observaciones {p.nro}", p.observaciones)
        Next
        If copias Is Nothing Then copias = {""}
        Dim saltar = If(copias.Length > 1, 0, 1)
        Filas({"Copia", "Pedido"}.Concat(ColumnasLinea).Skip(saltar).ToArray(),
              From c In copias From p In pedidos From l In p.lst_Pedido_linea
              Select New Object() {c, p.nro, l.descripcion, l.cantidad, l.precio, l.v_SubTotal}.Skip(saltar).ToArray())
    End Sub

    ''' <summary>A quote: number, customer, total and lines.</summary>
    Protected Sub CargarPresupuesto(p As presupuesto, titulo As String)
        DocumentName = $"{titulo} {p.nro_presupuesto}"
        Parametro("Cliente", p.Cliente.ApeyNom)
        If Not String.IsNullOrWhiteSpace(p.observaciones) Then Parametro("Observaciones", p.observaciones)
        Parametro("Total", p.vPrecioTotal)
        Filas(ColumnasLinea, p.lstPresupuestoLinea.Select(Function(l) New Object() {l.descripcion, l.cantidad, l.precio, l.vTotalLinea}))
    End Sub

End Class
