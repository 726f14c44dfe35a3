' Builds the data table behind an invoice grid, with one row per invoice showing its date,
' voucher, client, payment form, total, seller and the commission that applies.
' FacturasProductoRefinanciacionSource selects and fills the shared table field. For each invoice
' it calls getComision to pick a weekly commission rule and getValorComision to turn that rule's
' percentage into an amount. ColumnasFormasPago then adds one column per payment form to that same
' table and to the grid, so it depends on the table having been selected first. String equality
' tests here, such as the periodo and tipo checks, ignore letter case because of Option Compare
' Text.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntidad.ModEntidad
Imports modWebServices.WSFactElect
Imports modFunciones.FuncFecha
Imports modFunciones.FuncUtiles


Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Devuelve la tabla de facturas producto refinanciación 
    ''' </summary>
    Public Function FacturasProductoRefinanciacionSource(ByRef grilla As DataGridView, lstFact As Object) As DataTable
        ' lstFact is late-bound; when it is Nothing an empty list is used, so the loop adds no
        ' rows and an empty table with its columns is returned.
        Dim objFact As Object = New List(Of Object)
        If lstFact IsNot Nothing Then
            objFact = lstFact
        End If

        Dim nombreGrilla As String = grilla.Name
        ' One DataTable per grid name is cached in listaTablas and assigned to the class field
        ' table, which CrearColumnasFijas and ColumnasFormasPago then work on; calling this for
        ' another grid switches which table they touch.
        table = listaTablas.Find(Function(x) x.TableName = nombreGrilla)
        If table Is Nothing Then
            table = New DataTable
            table.TableName = nombreGrilla
            listaTablas.Add(table)
        End If

        ' Columns are created only when a table is first built, so a reused table keeps both the
        ' fixed columns and any vFormaPago_ columns added earlier by ColumnasFormasPago.
        If table.Columns.Count = 0 Then
            CrearColumnasFijas()
        End If

        ' Only rows are cleared, so earlier data is dropped on each call while the column layout
        ' is kept.
        table.Rows.Clear()

        Dim fila As DataRow

        Dim objForm As New Form
        Dim pb As New ProgressBar
        Dim lbl As New Label

        ' The form returned by FormularioProgreso is the one shown and closed; the bar's maximum
        ' is the invoice count, so with 120 invoices the label ends at "Cargando: 120 de 120".
        objForm = FormularioProgreso(pb, lbl)
        pb.Maximum = objFact.Count
        objForm.Show()
        Try

        ' Each item is read late-bound, so every property used here must exist on the objects in
        ' lstFact; amounts are stored as two-decimal currency text in the current culture because
        ' every column is String.
        For Each itemFact In objFact
            fila = table.NewRow
            fila("factura_id") = itemFact.id
            fila("forma_pago_id") = itemFact.forma_pago_id
            fila("vFecha") = itemFact.vFecha
            fila("vComprobante") = itemFact.vComprobante
            fila("vCliente") = itemFact.vCliente
            fila("vFormaPago") = itemFact.vDetalleFormaPago
            fila("v_TotalFactura") = String.Format("{0:C2}", itemFact.v_TotalFactura)
            fila("vVendedor") = itemFact.vVendedor
            ' getComision reloads the invoice from the database for every row, so load time grows
            ' with the number of invoices.
            Dim objComision = getComision(itemFact)
            Dim porcComision As String = ""
            ' When no rule applies, getComision returns an empty comision with id 0, which leaves
            ' the percentage blank while the value column still shows a formatted zero.
            If objComision IsNot Nothing AndAlso objComision.id > 0 Then
                porcComision = objComision.porcentaje & "%"
            End If
            fila("vPorcComision") = porcComision
            fila("vValorComision") = String.Format("{0:C2}", getValorComision(itemFact, objComision))
            table.Rows.Add(fila)

            pb.Value += 1
            lbl.Text = "Cargando: " & pb.Value & " de " & pb.Maximum
            ' DoEvents lets the progress form repaint while the loop runs on the UI thread.
            Application.DoEvents()
        Next
        Finally
            ' Finally closes the progress form even when a row fails, and the exception still
            ' reaches the caller.
            objForm.Close()
        End Try
        Return table
    End Function

    ''' <summary>
    ''' Adds the fixed String columns to the current table; these names must match the ones written
    ''' in FacturasProductoRefinanciacionSource, or the row assignments fail.
    ''' </summary>
    Private Sub CrearColumnasFijas()
        table.Columns.Add("factura_id", GetType(String))
        table.Columns.Add("forma_pago_id", GetType(String))
        table.Columns.Add("pago_nombre", GetType(String))
        table.Columns.Add("vFecha", GetType(String))
        table.Columns.Add("vComprobante", GetType(String))
        table.Columns.Add("vCliente", GetType(String))
        table.Columns.Add("vFormaPago", GetType(String))
        table.Columns.Add("v_TotalFactura", GetType(String))
        table.Columns.Add("vVendedor", GetType(String))
        table.Columns.Add("vPorcComision", GetType(String))
        table.Columns.Add("vValorComision", GetType(String))
    End Sub

    Public Sub ColumnasFormasPago(ByRef grilla As DataGridView, ByRef r As DataRow, f As Object)
        ' Spaces in the payment form name become underscores in the column names, so "Tarjeta
        ' Credito" gives data column vFormaPago_Tarjeta_Credito and grid column
        ' colFormaPago_Tarjeta_Credito, while the header keeps the original text.
        Dim formaPago = CStr(f.pago_nombre.Replace(" ", "_"))
        ' The data column and the grid column are created together only when the data column is
        ' missing; later calls for the same payment form just show the column and fill the cell.
        If Not table.Columns.Contains("vFormaPago_" & formaPago) Then
            table.Columns.Add("vFormaPago_" & formaPago, GetType(String))
            Dim col As New DataGridViewColumn
            With col
                .DataPropertyName = "vFormaPago_" & formaPago
                .Name = "colFormaPago_" & formaPago
                .HeaderText = f.pago_nombre
                ' Reuses the cell template of the grid's second column and the grid's default
                ' style, so the grid needs at least two columns.
                .CellTemplate = grilla.Columns(1).CellTemplate
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                .DefaultCellStyle = grilla.DefaultCellStyle
                .SortMode = DataGridViewColumnSortMode.Automatic
            End With
            ' Inserting at Count - 4 places each new payment column before the last four grid
            ' columns, which requires the grid to have at least four.
            grilla.Columns.Insert(grilla.Columns.Count - 4, col)
        End If
        grilla.Columns("colFormaPago_" & formaPago).Visible = True
        ' Writes the payment amount into the given row as two-decimal currency text; rows that
        ' never get this call keep the column empty.
        r("vFormaPago_" & formaPago) = String.Format("{0:C2}", f.vImporte)
    End Sub

    ''' <summary>
    ''' Devuelva la comision que le corresponde al vendedor relacionado a la factura
    ''' </summary>
    Private Function getComision(f As Object) As modEntities.comision
        ' val tracks whether the current rule's latest filter check passed, and compVend holds
        ' either the candidate rule or an empty comision with id 0.
        Dim val As Boolean = True
        Dim compVend As New modEntities.comision
        Dim factDb As New modEntities.factura
        ' The rule is matched against the invoice reloaded through the session connection, not
        ' against the passed object, so branch, lines, client and payments all come from factDb.
        factDb.FillByfactura(f.id, modEntities.ClsVariablesSesion.Instancia.getConn)
        ' factDb.id is used as a Boolean, so an invoice id of 0 skips matching and the empty
        ' comision is returned.
        If factDb IsNot Nothing AndAlso factDb.id Then
            ' Only SEMANAL rules are checked, in lstComision order; the first rule that passes
            ' wins, because the next iteration exits once compVend has a non-zero id.
            For Each i In modEntities.ClsEnumerados.Instancia.lstComision.FindAll(Function(x) x.periodo = "SEMANAL").ToList
                If compVend Is Nothing OrElse compVend.id = Nothing Then
                    With i
                        ' Rules of type ORDEN BENEFICIO are taken at once, without checking any
                        ' filter.
                        If .tipo = "ORDEN BENEFICIO" Then
                            compVend = i
                        Else
                            ' Other rules start from an empty comision and become compVend only
                            ' through a filter that matches, so such a rule is chosen only when at
                            ' least one of its lists is non-empty and every non-empty list matches
                            ' the invoice.
                            compVend = New modEntities.comision
                            val = True
                            If .lstComisionSucursal.Any Then
                                ' A branch list rejects the rule unless the invoice's sucursal_id
                                ' appears in it.
                                If .lstComisionSucursal.Exists(Function(x) x.sucursal_id = factDb.sucursal_id) Then
                                    compVend = i
                                    val = True
                                Else
                                    compVend = New modEntities.comision
                                    Continue For
                                End If
                            End If
                            If .lstComisionRubro.Any Then
                                ' A filter list matches if any of its entries is found on the
                                ' invoice. With marcas 3 and 7 listed and a line of marca 7, k=3
                                ' sets val False, then k=7 sets it back to True and exits. If no
                                ' entry matches, val stays False and the rule is skipped. Here
                                ' rubro is reached through each line's product, brand and
                                ' category.
                                For Each k In .lstComisionRubro
                                    If factDb.lst_FacturaLinea.Exists(Function(x) x.producto.marca.categoria.rubro_id = k.rubro_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionMarca.Any Then
                                For Each k In .lstComisionMarca
                                    If factDb.lst_FacturaLinea.Exists(Function(x) x.producto.marca_id = k.marca_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionProducto.Any Then
                                For Each k In .lstComisionProducto
                                    If factDb.lst_FacturaLinea.Exists(Function(x) x.producto_id = k.producto_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionServicio.Any Then
                                For Each k In .lstComisionServicio
                                    If factDb.lst_FacturaLinea.Exists(Function(x) x.servicio_id = k.servicio_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionClienteCategoria.Any Then
                                For Each k In .lstComisionClienteCategoria
                                    ' Client categories come from the invoice's client rather than
                                    ' from its lines.
                                    If factDb.Cliente.lst_ClienteClienteCat.Exists(Function(x) x.cliente_categoria_id = k.cliente_categoria_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionFormaPago.Any Then
                                For Each k In .lstComisionFormaPago
                                    ' Payment forms are matched against the invoice's payments.
                                    If factDb.lst_Pago.Exists(Function(x) x.forma_pago_id = k.forma_pago_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            If .lstComisionListaPrecio.Any Then
                                For Each k In .lstComisionListaPrecio
                                    If factDb.lst_FacturaLinea.Exists(Function(x) x.precio_id = k.precio_id) Then
                                        compVend = i
                                        val = True
                                        Exit For
                                    Else
                                        compVend = New modEntities.comision
                                        val = False
                                    End If
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If
                            ' Only conditions of type FACTURACION are checked; the rule passes if
                            ' one of them passes all its own checks, since a failing condition
                            ' continues to the next one and a passing one exits through val1.
                            If .lstComision_ComisionCondicion.FindAll(Function(x) x.Comision_condicion.tipo = "FACTURACION").ToList.Any Then
                                For Each c In .lstComision_ComisionCondicion.FindAll(Function(x) x.Comision_condicion.tipo = "FACTURACION").ToList
                                    Dim val1 As Boolean = True
                                    If c.Comision_condicion.cuotas > 0 Then
                                        ' For an instalment condition, each payment's
                                        ' current-account and card instalment counts are compared
                                        ' when they are non-zero. An equal count passes at once,
                                        ' while a different one marks a failure that a later
                                        ' payment can still override. Payments with no instalments
                                        ' leave val unchanged.
                                        For Each z In factDb.lst_Pago
                                            If z.PagoCtaCte.cuotas > 0 Then
                                                If z.PagoCtaCte.cuotas = c.Comision_condicion.cuotas Then
                                                    compVend = i
                                                    val = True
                                                    val1 = True
                                                    Exit For
                                                Else
                                                    compVend = New modEntities.comision
                                                    val = False
                                                    val1 = False
                                                End If
                                            End If
                                            If z.PagoTarjeta.cuotas > 0 Then
                                                If z.PagoTarjeta.cuotas = c.Comision_condicion.cuotas Then
                                                    compVend = i
                                                    val = True
                                                    val1 = True
                                                    Exit For
                                                Else
                                                    compVend = New modEntities.comision
                                                    val = False
                                                    val1 = False
                                                End If
                                            End If
                                        Next
                                        If val = False Then
                                            ' This Continue For moves on to the next condition c,
                                            ' not the next rule; the rule itself is skipped after
                                            ' the loop if val is still False.
                                            Continue For
                                        End If
                                    End If
                                    ' For numeric limits Nothing means 0, so a limit of 0 counts
                                    ' as absent. With limite_inf 1000 and limite_sup 5000, a total
                                    ' of 3000 passes both, while 6000 fails the upper bound and
                                    ' the next condition is tried.
                                    If c.Comision_condicion.limite_inf <> Nothing Then
                                        If factDb.v_TotalFactura >= c.Comision_condicion.limite_inf Then
                                            compVend = i
                                            val = True
                                            val1 = True
                                        Else
                                            compVend = New modEntities.comision
                                            val = False
                                            val1 = False
                                        End If
                                        If val = False Then
                                            Continue For
                                        End If
                                    End If
                                    If c.Comision_condicion.limite_sup <> Nothing Then
                                        If factDb.v_TotalFactura <= c.Comision_condicion.limite_sup Then
                                            compVend = i
                                            val = True
                                            val1 = True
                                        Else
                                            compVend = New modEntities.comision
                                            val = False
                                            val1 = False
                                        End If
                                        If val = False Then
                                            Continue For
                                        End If
                                    End If
                                    If val1 Then Exit For
                                Next
                                If val = False Then
                                    Continue For
                                End If
                            End If

                        End If
                    End With
                Else
                    ' Stops as soon as a rule has been chosen, leaving later rules unchecked.
                    Exit For
                End If
            Next
        End If

        ' Returns the chosen rule, or a comision with id 0 when no rule matched.
        Return compVend
    End Function

    ''' <summary>
    ''' Devuelve la comision realizada en una determinada factura
    ''' </summary>
    ''' <returns>Decimal</returns>
    Private Function getValorComision(f As Object, com As modEntities.comision) As Decimal
        ' Nothing for a Decimal is 0, so without a rule the result is 0.
        Dim val As Decimal = Nothing
        'Cargo la comision que le corresponde al vededor
        If com IsNot Nothing AndAlso com.id <> Nothing Then
            ' The branch depends on the invoice's own tipo_factura, not on the rule's tipo, and
            ' the comparison ignores case.
            If f.tipo_factura = "ORDEN BENEFICIO" Then
                Dim vNeto As Decimal = 0
                ' For ORDEN BENEFICIO invoices the base is the sum of v_SubtotalReal over lines
                ' whose EstadoFila is not "D"; lstFactLinea must be a List(Of factura_linea) for
                ' the cast to work.
                For Each detFact In CType(f.lstFactLinea, List(Of modEntities.factura_linea)).FindAll(Function(x) x.EstadoFila <> "D")
                    vNeto += detFact.v_SubtotalReal
                Next
                val = (com.porcentaje * vNeto) / 100
            Else
                ' Otherwise the base is the invoice total, so a 5 percent rule on a total of 20000
                ' yields 1000.
                val = (com.porcentaje * f.v_TotalFactura) / 100
            End If
        End If
        Return val
    End Function

End Class
