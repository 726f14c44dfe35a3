' Builds a sales-objective grid and a per-user commission grid from a set of invoices, and loads
' pending pre-invoices into LstPreFacturas. FacturasObjetivosVentasSource sums the sales that fall
' under each commission's categories and compares them with that commission's fixed target. It
' averages the achievement percentages and turns the pre-VAT subtotal into a commission amount. It
' then calls FacturasComisionVentasSource, which reads that amount back from the objectives grid's
' Comisión row and splits it among the branch's users. The commission grid therefore depends on
' the objectives grid being filled first, with the exact label and currency text written there.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Invoices are late-bound Objects that must expose lstFactLinea; a Nothing lstFact is treated
    ''' as no invoices, so every sale, subtotal and commission comes out 0.
    ''' </summary>
    Public Sub FacturasObjetivosVentasSource(ByRef grillaObj As DataGridView, ByRef grillaComision As DataGridView, lstFact As Object, idSuc As Integer)
        Dim lstFacturas As Object = New List(Of Object)
        If lstFact IsNot Nothing Then lstFacturas = lstFact
        Dim lstComisiones As New List(Of comision)
        Dim lstComisionesSucursales As New List(Of comision_sucursal)
        Dim lstRubros As New List(Of rubro)
        Dim lstComisionesCondiciones As New List(Of comision_condicion)
        Dim lstUsuarioCom As New List(Of usuario_comision)

        ' Keeps commissions that belong to the branch or are visible in every branch, and that
        ' either apply to every category or have a non-null category set.
        lstComisiones = modEntities.ClsEnumerados.Instancia.lstComision.FindAll(
            Function(x) (x.sucursal_id = idSuc Or x.visibleTodasSuc = True) AndAlso
                        (x.visibleTodasCats = True Or (
                            x.categorias IsNot Nothing))).ToList

        ' Pairs each commission with its categories, dropping null links and links whose Rubro is
        ' not loaded; a commission left with no categories gets an empty list and sums no sales.
        Dim lstRubrosAll As List(Of bd(Of comision, List(Of rubro))) = lstComisiones.Select(Function(c) New bd(Of comision, List(Of rubro))(c,
                                                                                                c.lstComisionRubro.
                                                                                                    Where(Function(cr) cr IsNot Nothing AndAlso cr.Rubro IsNot Nothing).
                                                                                                    Select(Function(cr) cr.Rubro).
                                                                                                    ToList)).
                                                                                                    ToList

        Dim lstRubrosInfo As New List(Of RubroInfo)
        For Each lr In lstRubrosAll
            Dim lstRub As List(Of rubro) = lr.Rubros
            Dim ventaFilaActual As Decimal = 0
            For Each fact In lstFacturas
                For Each fl In fact.lstFactLinea
                    ' Lines without a product, or whose product has rubro_id 0, never count toward
                    ' any commission.
                    If fl.Producto IsNot Nothing AndAlso fl.Producto.rubro_id <> 0 Then
                        Dim lstRubroYPadres As List(Of rubro) = fl.Producto.Rubro.lstRubroYPadres
                        ' A line counts when its product's category or any ancestor matches one of
                        ' the commission's categories, so a commission on a parent category also
                        ' covers its subcategories; one line can count toward several commissions.
                        If lstRub.Any(
                                        Function(ri)
                                            Return lstRubroYPadres.Any(Function(rYp) rYp.id = ri.id)
                                        End Function) Then

                            'si es un producto que se mide por litro (vPropiedadLitro) usar eso y no la cantidad
                            If fl.Producto.vPropiedadLitro.propiedad_id > 0 Then
                                ' Example: 3 units of a product whose litre property value is 4
                                ' add 12 to the sale, not 3.
                                ventaFilaActual += (fl.cantidad * fl.Producto.vPropiedadLitro.vValor)
                            Else
                                ventaFilaActual += fl.cantidad
                            End If
                        End If
                    End If
                Next
            Next

            ' The commission's fixed value serves as the sales target for its column.
            Dim objPorc As Decimal = lr.Comision.fijo
            Dim nombreRubro As String = lr.Comision.nombre

            If String.IsNullOrEmpty(nombreRubro) Then
                ' Example: an unnamed commission on categories A and B is labelled "A / B".
                nombreRubro = String.Join(" / ", lr.Rubros.Select(Function(r) r.descripcion))
            End If

            lstRubrosInfo.Add(New RubroInfo With {.comision_id = lr.Comision.id, .descripcion = nombreRubro, .objetivo = objPorc, .venta = ventaFilaActual, .rubros = lr.Rubros})

        Next


        ' Columns are rebuilt whenever their number does not match the commissions, since cells
        ' are indexed up to lstRubrosInfo.Count + 1.
        If grillaObj.Columns.Count <> lstRubrosInfo.Count + 2 Then
            With grillaObj
                .Columns.Clear()
                .Columns.Add("colFila", "COMISION")
                For Each riCol In lstRubrosInfo
                    .Columns.Add("col" & riCol.descripcion.Replace(" ", ""), riCol.descripcion)
                Next
                .Columns.Add("colPromedio", "PROMEDIO")
            End With


            For Each colHead As DataGridViewColumn In grillaObj.Columns
                colHead.HeaderCell.Style.Font = New Font(grillaObj.Font, FontStyle.Bold)
                colHead.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End If

        ' Column 0 holds the row labels and column Count + 1 holds the average and totals.
        grillaObj.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        grillaObj.Columns(lstRubrosInfo.Count + 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        grillaObj.Rows.Clear()

        'OBJETIVO
        Dim filaOBJE As New DataGridViewRow
        ' CreateCells sizes the row to the grid's current columns, which is why the columns must
        ' match before this point.
        filaOBJE.CreateCells(grillaObj)
        filaOBJE.Cells(0).Value = "Objetivo"

        'VENTA
        Dim filaVENTA As New DataGridViewRow
        filaVENTA.CreateCells(grillaObj)
        filaVENTA.Cells(0).Value = "Venta"

        'PORCENTAJE
        Dim filaPORC As New DataGridViewRow
        filaPORC.CreateCells(grillaObj)
        filaPORC.Cells(0).Value = " % "

        For i As Integer = 0 To lstRubrosInfo.Count - 1


            Dim ri = lstRubrosInfo(i)
            filaOBJE.Cells(i + 1).Value = ri.objetivo
            filaVENTA.Cells(i + 1).Value = ri.venta


            ' Example: a sale of 150 against a target of 200 shows 75; a target of 0 or less shows
            ' 0 instead of dividing.
            filaPORC.Cells(i + 1).Value = If(ri.objetivo > 0, Math.Round(((ri.venta / ri.objetivo) * 100), 2), 0)

        Next

        filaOBJE.Cells(lstRubrosInfo.Count + 1).Value = " "
        filaVENTA.Cells(lstRubrosInfo.Count + 1).Value = " "

        ' The average uses unrounded percentages, and zero-target commissions count as 0, so 75
        ' and 0 average to 37.5; with no commissions the result is 0.
        Dim lstPorcentajes = lstRubrosInfo.Select(Function(i) If(i.objetivo > 0, ((i.venta / i.objetivo) * 100), 0)).ToList
        Dim promTotales As Decimal = If(lstPorcentajes.Count > 0, Math.Round(lstPorcentajes.Average, 2), 0)

        filaPORC.Cells(lstRubrosInfo.Count + 1).Value = promTotales

        grillaObj.Rows.Add(filaOBJE)
        grillaObj.Rows.Add(filaVENTA)
        grillaObj.Rows.Add(filaPORC)

        ' The blank spacer row keeps the % row at index 2, where it is read back further down.
        grillaObj.Rows.Add()

        Dim filaTOTALES As New DataGridViewRow
        filaTOTALES.CreateCells(grillaObj)
        filaTOTALES.Cells(0).Value = "Totales Ventas sin IVA"

        ' The subtotal covers every line of every invoice, whatever its category.
        Dim subtotales As Decimal = 0
        For Each fact In lstFacturas
            For Each fl In fact.lstFactLinea
                subtotales += fl.vSubtotalSinIva
            Next
        Next

        For i As Integer = 0 To lstRubrosInfo.Count - 1
            filaTOTALES.Cells(i + 1).Value = " "
        Next
        filaTOTALES.Cells(lstRubrosInfo.Count + 1).Value = subtotales.ToString("C")


        filaTOTALES.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)
        grillaObj.Rows.Add(filaTOTALES)

        Dim filaPorcente As New DataGridViewRow
        filaPorcente.CreateCells(grillaObj)
        filaPorcente.Cells(0).Value = " % "
        Dim porcComision As Decimal = 0
        ' The configured value is checked as text; when it is not a parsable decimal the
        ' commissionable rate falls back to 1 percent.
        porcComision = cfg_Configuracion.Param_PORCENTAJE_COMISIONABLE
        Dim PorcentajeComisionable As Decimal
        If String.IsNullOrWhiteSpace(porcComision) OrElse Not Decimal.TryParse(porcComision, PorcentajeComisionable) Then
            PorcentajeComisionable = 1
        End If

        ' Example: a subtotal of 10,000 at 5 percent gives 500 as the net amount eligible for
        ' commission.
        Dim neto_comisionar_sin_iva As Decimal = subtotales * (PorcentajeComisionable / 100)
        filaPorcente.Cells(lstRubrosInfo.Count + 1).Value = neto_comisionar_sin_iva.ToString("C")

        filaPorcente.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)
        grillaObj.Rows.Add(filaPorcente)

        Dim filaComision As New DataGridViewRow
        filaComision.CreateCells(grillaObj)
        filaComision.Cells(0).Value = "Comisión"

        Dim porc As Decimal = 0

        ' Row 2 is the % row, so porc is the rounded average achievement from the last column.
        If grillaObj.Rows.Count >= 3 Then
            Dim valor = grillaObj.Rows(2).Cells(lstRubrosInfo.Count + 1).Value
            If valor IsNot Nothing AndAlso IsNumeric(valor) Then
                porc = Convert.ToDecimal(valor)
            End If
        End If


        Dim valorReferencia = subtotales * (PorcentajeComisionable / 100)
        Dim comisionCalculada As Decimal
        ' Achievement above 100 percent is capped at the full reference amount. Example: with a
        ' reference of 500, 80 percent gives 400, while 100 or 130 percent give 500.
        If porc > 100 Then
            comisionCalculada = valorReferencia
        Else
            comisionCalculada = valorReferencia * (porc / 100)
        End If

        filaComision.Cells(lstRubrosInfo.Count + 1).Value = comisionCalculada.ToString("C")

        filaComision.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)
        grillaObj.Rows.Add(filaComision)

        ' This call has to come after the Comisión row is added, because the second grid takes its
        ' amount from that row.
        FacturasComisionVentasSource(grillaComision, lstFact, grillaObj, idSuc)

    End Sub

    ''' <summary>A commission with its categories.</summary>
    Class bd(Of TComision, TRubros)
        Public Property Comision As TComision
        Public Property Rubros As TRubros
        Public Sub New(comision As TComision, rubros As TRubros)
            Me.Comision = comision
            Me.Rubros = rubros
        End Sub
    End Class

    Public Sub FacturasComisionVentasSource(ByRef grilla As DataGridView, lstFact As Object, grillaObj As DataGridView, idSuc As Integer)

        Dim lstUsuarios As New List(Of usuario)

        ' Collects each user with a commission entry for the branch once, deduplicated by id.
        For Each uc In ClsEnumerados.Instancia.lstUsuarioComision.FindAll(Function(x) (x.sucursal_id = idSuc))
            If Not lstUsuarios.Exists(Function(u) u IsNot Nothing AndAlso u.id = uc.usuario_id) Then lstUsuarios.Add(uc.Usuario)
        Next

        ' Columns are built only when the grid has none; an existing grid is assumed to already
        ' have the three columns.
        If grilla.Columns.Count = 0 Then
            With grilla

                .Columns.Clear()
                .Columns.Add("colFila", " ")
                .Columns.Add("colPorcentaje", "%")
                .Columns.Add("colComision", "COMISION")

                For Each chead As DataGridViewColumn In .Columns
                    chead.HeaderCell.Style.Font = New Font(grilla.Font, FontStyle.Bold)
                Next

            End With
        End If

        grilla.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        grilla.Rows.Clear()

        Dim valComision As Decimal = 0

        For Each r As DataGridViewRow In grillaObj.Rows
            ' Matches the label written as "Comisión" after upper-casing; Option Compare Text
            ' makes this comparison case-insensitive in any case.
            If r.Cells(0).Value IsNot Nothing AndAlso r.Cells(0).Value.ToString.ToUpper = "COMISIÓN" Then

                ' When the amount cell is empty, valComision stays 0 and every user gets 0.
                If r.Cells(grillaObj.Columns.Count - 1).Value Is Nothing Then
                    Exit For
                End If

                ' The amount was written with the "C" format, so the "$" is stripped and the rest
                ' is parsed with the current culture.
                valComision = Convert.ToDecimal(r.Cells(grillaObj.Columns.Count - 1).Value.ToString.Replace("$", "").Trim)
                Exit For
            End If
        Next

        For Each us In lstUsuarios
            If ClsEnumerados.Instancia.lstUsuarioComision.Exists(Function(uc) uc.usuario_id = us.id AndAlso uc.sucursal_id = idSuc) Then
                ' Uses the user's first commission entry for the branch. Example: a commission of
                ' 400 at 25 percent gives that user 100.
                Dim porc As Decimal = ClsEnumerados.Instancia.lstUsuarioComision.Find(Function(uc) uc.usuario_id = us.id AndAlso uc.sucursal_id = idSuc).porcentaje
                Dim comi As Decimal = (valComision * porc) / 100
                grilla.Rows.Add({us.ApeyNom, porc.ToString, comi.ToString("C2")})

            End If
        Next

    End Sub

    Public Sub CargarPrefacturasPendientes(Optional soloPropias As Boolean = False)

        Dim idVendedor = 0

        ' The seller id stays 0 unless only the session user's own pre-invoices are requested.
        If soloPropias Then
            idVendedor = ClsVariablesSesion.Instancia.Usuario.id
        End If

        LstPreFacturas = prefactura.FillList(getConn, False, 0, True, 0, idVendedor, False)

    End Sub

    Public Sub CargarPrefacturasPendientesFiltradas(ByVal desde As Date, ByVal hasta As Date, ByVal sucursal_id As Integer, ByVal vendedor_id As Integer)

        LstPreFacturas = prefactura.FillListByParameters(desde, hasta, "", False, vendedor_id, sucursal_id, 0, Nothing, Nothing, 0, 0, 0, getConn)
        ' Keeps only pre-invoices not yet linked to an invoice (factura_id 0) and not annulled.
        LstPreFacturas = LstPreFacturas.FindAll(Function(x) x.factura_id = 0 AndAlso x.v_estaAnulada = False)

        ' Highest ids first.
        LstPreFacturas = LstPreFacturas.OrderByDescending(Function(x) x.id).ToList()

        ' Relations are loaded after filtering, so only the retained pre-invoices get them.
        LstPreFacturas = prefactura.CargarRelaciones(LstPreFacturas, Nothing)

    End Sub
End Class
