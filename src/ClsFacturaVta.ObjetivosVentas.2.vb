' Builds the seller objectives grid and the per-user commission grid for one branch from a list of
' invoices, and loads pending pre-invoices into LstPreFacturas. FacturasObjetivosVentasSource
' totals sales for each active seller commission and fills objective, sale and percentage rows,
' then totals and commission rows. It then calls FacturasComisionVentasSource, which reads the
' commission amount back out of the objectives grid by its row label and splits it by each user's
' percentage. Both grid methods therefore depend on the same row layout and on the "Comisión"
' label. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Carga Objetivos y Comisiones Vendedor Source"
    Public Sub FacturasObjetivosVentasSource(ByRef grillaObj As DataGridView, ByRef grillaComision As DataGridView, lstFact As Object, idSuc As Integer)
        '*****************************************************************
        'Descripción: Obtiene las facturas de un determinado usuario.
        '*****************************************************************
        Dim dsFacturas As Object = New List(Of Object)

        ' Invoices are walked late-bound through lstFactLinea. When lstFact is Nothing it is
        ' treated as no invoices, so every commission still gets a column with zero sales.
        If lstFact IsNot Nothing Then
            dsFacturas = lstFact
        End If


        'Obtener Comisiones con rubros
        Dim comisiones_enc As New List(Of comision)

        ' Keeps commissions that have no end date or that end today or later, are of the
        ' Vendedores type, and are linked to branch idSuc. Time of day is dropped on both sides,
        ' so a commission ending today still counts.
        comisiones_enc = ClsEnumerados.Instancia.lstComision.FindAll(Function(com) (Not com.v_fechaHasta.HasValue OrElse com.v_fechaHasta.Value.Date >= Date.Now.Date) AndAlso
                                                          com.tipo_comision_id = tipo_comision.Vendedores _
                                                          AndAlso com.lstComisionSucursal.Select(Function(cs) cs.sucursal_id).Contains(idSuc)) _
                                                          .ToList

        'Obtener Rubros
        Dim comDtoListoEnc As List(Of comision) = comisiones_enc
        ' Pairs each commission with its rubros, skipping links or rubros that are Nothing. A
        ' commission with no rubros gets an empty list, matches no product and shows zero sales.
        Dim lstRubrosPComi As List(Of bd(Of comision, List(Of rubro))) = comDtoListoEnc _
                                                                        .Select(Function(c) New bd(Of comision, List(Of rubro))(c, c.lstComisionRubro.Where(Function(cr) cr IsNot Nothing AndAlso cr.Rubro IsNot Nothing).Select(Function(cr) cr.Rubro).ToList)). _
                                                                        ToList

        ' One entry per commission, in commission order. This order fixes the column order of the
        ' grid below.
        Dim lstRubrosFact As New List(Of RubroInfo)
        For Each compR As bd(Of comision, List(Of rubro)) In lstRubrosPComi

            'Obtengo los rubros de la comision                
            Dim lstRubro = compR.Rubros

            'Total de ventas
            Dim ventas As Decimal = 0

            'Obtengo objetivos logrados por producto, que debe pertenecer a algun rubro de la comision
            For Each obj In dsFacturas
                For Each p In obj.lstFactLinea

                    ' Lines with no product, or with rubro_id 0, are not counted toward any
                    ' commission.
                    If p.Producto IsNot Nothing AndAlso p.Producto.rubro_id <> 0 Then

                        'Obtengo lstado de rubros a los que pertenece
                        Dim rub As List(Of rubro) = p.Producto.Rubro.lstRubroYPadres

                        ' A line counts when any commission rubro is the product's rubro or one of
                        ' its parents, so a commission on a parent rubro also collects sales of
                        ' its subrubros. One line can count toward several commissions.
                        If lstRubro.Any(Function(r) rub.Contains(r)) Then
                            'Obtengo las ventas
                            If p.Producto.vPropiedadLitro.propiedad_id > 0 Then
                                ' Products with a litre property are measured by that value. For
                                ' example, 3 units with a value of 1.5 add 4.5, while other
                                ' products add their plain quantity.
                                ventas += p.cantidad * p.Producto.vPropiedadLitro.vValor
                            Else
                                ventas += p.cantidad
                            End If
                        Else
                            Continue For
                        End If

                    End If

                Next
            Next

            'Objetivo y nombre de la comision
            Dim objetivo = compR.Comision.fijo
            Dim nombre As String = compR.Comision.nombre
            ' An unnamed commission is labelled by its rubros, so rubros A and B give "A / B".
            If String.IsNullOrEmpty(nombre) Then
                nombre = String.Join(" / ", lstRubro.Select(Function(r) r.descripcion))
            End If


            lstRubrosFact.Add(New RubroInfo With {
                        .comision_id = compR.Comision.id,
                        .descripcion = nombre,
                        .objetivo = objetivo,
                        .venta = ventas,
                        .rubros = lstRubro
                        })


        Next


        ' Columns are rebuilt whenever the number of commissions differs from the current
        ' columns. Otherwise they are reused.
        If grillaObj.Columns.Count <> lstRubrosFact.Count + 2 Then
            With grillaObj
                'CREACION DE LAS COLUMNAS
                .Columns.Clear()
                ' Layout is a label column, one column per commission, then PROMEDIO. That is why
                ' the check uses Count + 2 and why index Count + 1 always means the last column.
                .Columns.Add("colFila", "COMISION")
                For Each r In lstRubrosFact
                    .Columns.Add("col" & r.descripcion.Replace(" ", ""), r.descripcion)
                Next

                .Columns.Add("colPromedio", "PROMEDIO")
            End With

            For Each c As DataGridViewColumn In grillaObj.Columns
                ' Sorting is disabled so the rows keep the fixed order that the Rows(2) lookup and
                ' the commission grid rely on.
                c.HeaderCell.Style.Font = New Font(grillaObj.Font, FontStyle.Bold)
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End If

        'Tamaño en columnas (Auto ajustable)
        grillaObj.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        grillaObj.Columns(lstRubrosFact.Count + 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        'Limpio la grilla
        grillaObj.Rows.Clear()


        'Fila 1 - OBJETIVO
        Dim rowObjetivo As New DataGridViewRow
        ' CreateCells sizes the row to the grid's current columns, so the columns must be final
        ' before any row is built.
        rowObjetivo.CreateCells(grillaObj)
        rowObjetivo.Cells(0).Value = "Objetivo"

        'Fila 2 - VENTA
        Dim rowVenta As New DataGridViewRow
        rowVenta.CreateCells(grillaObj)
        rowVenta.Cells(0).Value = "Venta"

        'Fila 3 - PORCENTAJE
        Dim rowPorcentaje As New DataGridViewRow
        rowPorcentaje.CreateCells(grillaObj)
        rowPorcentaje.Cells(0).Value = " % "

        'Cargo los valores por Rubro
        For i As Integer = 0 To lstRubrosFact.Count - 1
            ' Cell i + 1 is used because cell 0 holds the row label. The percentage is venta over
            ' objetivo, rounded to 2 places, and is 0 when objetivo is zero or less. For example,
            ' objetivo 200 and venta 150 give 75.
            Dim rubroInfo = lstRubrosFact(i)

            'Objetivo 
            rowObjetivo.Cells(i + 1).Value = rubroInfo.objetivo

            'Venta 
            rowVenta.Cells(i + 1).Value = rubroInfo.venta

            'Porcentaje
            rowPorcentaje.Cells(i + 1).Value = If(rubroInfo.objetivo > 0, Math.Round(rubroInfo.venta / rubroInfo.objetivo * 100, 2), 0)

        Next

        'Ultimas celdas, columna promedio
        rowObjetivo.Cells(lstRubrosFact.Count + 1).Value = " "
        rowVenta.Cells(lstRubrosFact.Count + 1).Value = " "
        ' The average uses unrounded percentages and counts a commission with no objective as 0.
        ' Percentages 50 and 150 average 100, but 50 next to a zero-objective commission averages
        ' 25.
        Dim porcentPromedio As List(Of Decimal) = lstRubrosFact.Select(Function(i) If(i.objetivo > 0, i.venta / i.objetivo * 100, 0)).ToList
        Dim promedio As Decimal = If(porcentPromedio.Count > 0, Math.Round(porcentPromedio.Average, 2), 0)
        rowPorcentaje.Cells(lstRubrosFact.Count + 1).Value = promedio


        grillaObj.Rows.Add(rowObjetivo)
        grillaObj.Rows.Add(rowVenta)
        grillaObj.Rows.Add(rowPorcentaje)


        ' Blank separator row between the percentage rows and the totals.
        grillaObj.Rows.Add()

        'Fila 4 - Totales sin IVA
        Dim rowTotal As New DataGridViewRow
        rowTotal.CreateCells(grillaObj)
        rowTotal.Cells(0).Value = "Totales Ventas sin IVA"

        Dim sumatorioSinIVA As Decimal = 0
        ' Sums the VAT-free subtotal of every line of every invoice, not only the lines matched to
        ' a commission.
        For Each obj In dsFacturas
            For Each p In obj.lstFactLinea
                sumatorioSinIVA += p.vSubtotalSinIva
            Next
        Next

        For i = 0 To lstRubrosFact.Count - 1
            rowTotal.Cells(i + 1).Value = " "
        Next
        ' Formatted with the current culture's currency format, which FacturasComisionVentasSource
        ' later parses back.
        rowTotal.Cells(lstRubrosFact.Count + 1).Value = sumatorioSinIVA.ToString("C")

        rowTotal.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)

        grillaObj.Rows.Add(rowTotal)


        'Fila 5 - Aumento meta en % 
        Dim rowAumentoMeta As New DataGridViewRow
        rowAumentoMeta.CreateCells(grillaObj)
        rowAumentoMeta.Cells(0).Value = " % "

        Dim porcentajeCompensable As Decimal = 0
        Dim porcentajeCompensableDes As Decimal

        porcentajeCompensable = cfg_Configuracion.Param_PORCENTAJE_COMISIONABLE

        ' When the configured percentage is blank or can't be parsed, a rate of 1 is used instead.
        If String.IsNullOrWhiteSpace(porcentajeCompensable) Then
            porcentajeCompensableDes = 1
        Else
            If Decimal.TryParse(porcentajeCompensable, porcentajeCompensableDes) = False Then
                porcentajeCompensableDes = 1
            End If
        End If

        ' For example, sales of 10,000 with a 5 percent parameter give 500.
        Dim automaconpensable As Decimal = sumatorioSinIVA * (porcentajeCompensableDes / 100)

        rowAumentoMeta.Cells(lstRubrosFact.Count + 1).Value = automaconpensable.ToString("C")

        rowAumentoMeta.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)

        grillaObj.Rows.Add(rowAumentoMeta)


        'Fila 6 - Comisión %
        Dim rowFilaComision As New DataGridViewRow
        rowFilaComision.CreateCells(grillaObj)
        rowFilaComision.Cells(0).Value = "Comisión"

        Dim sPromedioComision As Decimal = 0
        If grillaObj.Rows.Count >= 3 Then

            ' Rows(2) is the % row, so this reads back the PROMEDIO average written above. It
            ' holds only while Objetivo, Venta and % are the first three rows added.
            Dim objeto As Object = grillaObj.Rows(2).Cells(lstRubrosFact.Count + 1).Value 'Promedio de la fila de porcentajes
            If objeto IsNot Nothing AndAlso IsNumeric(objeto) Then
                sPromedioComision = System.Convert.ToDecimal(objeto)
            End If

        End If

        Dim totalConPorcenta As Decimal = sumatorioSinIVA * (porcentajeCompensableDes / 100)
        Dim totalComision As Decimal = 0
        ' The commission scales the compensable amount by goal achievement and stops growing once
        ' the average passes 100. With 500 compensable, an average of 80 gives 400 and an average
        ' of 120 gives 500.
        If sPromedioComision > 100 Then
            totalComision = totalConPorcenta
        Else
            totalComision = totalConPorcenta * (sPromedioComision / 100)
        End If

        rowFilaComision.Cells(lstRubrosFact.Count + 1).Value = totalComision.ToString("C")

        rowFilaComision.DefaultCellStyle.Font = New Font(grillaObj.Font, FontStyle.Bold)

        grillaObj.Rows.Add(rowFilaComision)

        'Cargo la grilla de Comisión
        FacturasComisionVentasSource(grillaComision, lstFact, grillaObj, idSuc)

    End Sub
    ''' <summary>
    ''' Requires grillaObj to already hold the Comisión row filled by FacturasObjetivosVentasSource,
    ''' so it must run after that grid is built.
    ''' </summary>
    Public Sub FacturasComisionVentasSource(ByRef grilla As DataGridView, lstFact As Object, grillaObj As DataGridView, idSuc As Integer)
        '*****************************************************************
        'Descripción: Obtiene las facturas de un determinado usuario.
        '*****************************************************************

        'Obtengo los usuarios que se encuentran 
        Dim usuarios As New List(Of usuario)
        ' The always-true predicate takes every usuario_comision entry, so a user is listed once
        ' for each entry.
        For Each uc As usuario_comision In ClsEnumerados.Instancia.lstUsuarioComision.FindAll(Function(f) True)
            usuarios.Add(uc.Usuario)
        Next

        ' Columns are created only on the first call and are reused afterwards.
        If grilla.Columns.Count = 0 Then
            With grilla
                'Columnas
                .Columns.Clear()
                .Columns.Add("colFila", " ")
                .Columns.Add("colPorcentaje", "%")
                .Columns.Add("colComision", "COMISION")

                For Each c As DataGridViewColumn In .Columns
                    c.HeaderCell.Style.Font = New Font(grilla.Font, FontStyle.Bold)
                Next
            End With

        End If

        'Tamaño en columnas (Auto ajustable)
        grilla.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells


        'Limpio la grilla
        grilla.Rows.Clear()


        'Comisión , encontrada en la grilla de Objetivos
        Dim comis As Decimal = 0
        For Each r As DataGridViewRow In grillaObj.Rows

            ' The row is found by its label. If no such row exists, comis stays 0 and every user's
            ' total is 0.
            If r.Cells(0).Value IsNot Nothing AndAlso r.Cells(0).Value.ToString.ToUpper = "COMISIÓN" Then
                If r.Cells(grillaObj.Columns.Count - 1).Value IsNot Nothing Then

                    Dim valor As String = r.Cells(grillaObj.Columns.Count - 1).Value.ToString
                    ' Only the "$" sign is removed before conversion, which reads the number using
                    ' the current culture.
                    valor = valor.Replace("$", "").Trim
                    comis = Convert.ToDecimal(valor)
                End If

                Exit For
            End If
        Next

        For Each u In usuarios
            If ClsEnumerados.Instancia.lstUsuarioComision.Exists(Function(f) f.usuario_id = u.id) Then
                'Muestro solo las comisiones de los Asociados
                Dim miComision As usuario_comision = ClsEnumerados.Instancia.lstUsuarioComision.Find(Function(f) f.usuario_id = u.id)


                ' Find uses the first entry for the user. For example, a commission of 400 at 25
                ' percent gives 100.
                Dim porcentaje As Decimal = miComision.porcentaje

                Dim total As Decimal = (comis * porcentaje) / 100

                grilla.Rows.Add(u.ApeyNom, porcentaje.ToString, total.ToString("C2"))
            End If
        Next

    End Sub
#End Region

    Public Sub CargarPrefacturasPendientes(Optional soloPropias As Boolean = False)

        Dim vendedor_id As Integer = 0
        ' With soloPropias the list is limited to the session user as seller; otherwise
        ' vendedor_id is passed as 0.
        If soloPropias Then vendedor_id = ClsVariablesSesion.Instancia.Usuario.id

        'Cargo las prefacturas pendientes
        LstPreFacturas = prefactura.FillList(getConn, False, 0, True, 0, vendedor_id, False)

    End Sub

    Public Sub CargarPrefacturasPendientesFiltradas(desde As Date, hasta As Date, sucursal_id As Integer, vendedor_id As Integer)


        LstPreFacturas = prefactura.FillListByParameters(desde, hasta, "", False, vendedor_id, sucursal_id, 0, Nothing, Nothing, 0, 0, 0, getConn)
        ' Keeps only pre-invoices not yet invoiced (factura_id 0) and not annulled, newest id
        ' first. Related data is loaded only for the pre-invoices that remain.
        LstPreFacturas = LstPreFacturas.FindAll(Function(x) x.factura_id = 0 AndAlso x.v_estaAnulada = False)
        LstPreFacturas = LstPreFacturas.OrderByDescending(Function(x) x.id).ToList
        LstPreFacturas = prefactura.CargarRelaciones(LstPreFacturas, Nothing)

    End Sub

End Class
