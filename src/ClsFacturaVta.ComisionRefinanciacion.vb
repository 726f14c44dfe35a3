' Builds the grid data for a commission report on invoices, one row per invoice, with the weekly
' commission rule that applies to each invoice, its percentage and the computed amount.
' FacturasProductoRefinanciacionSource keeps one DataTable per grid in listaTablas and stores it
' in the shared field table. For each invoice it calls getComision to choose a rule and
' getValorComision to price it. ColumnasFormasPago writes into that same table field, so it
' expects FacturasProductoRefinanciacionSource to have run for the same grid first. Option Compare
' Text makes every "=" and "<>" string test here case-insensitive, including "SEMANAL", "ORDEN
' BENEFICIO", "FACTURACION" and "D".
Option Compare Text
Imports MySql.Data.MySqlClient
Imports modEntities.ClsEnumerados
Imports modFunciones.FuncAcciones
Imports modFunciones.clsFunc
Imports modFunciones.FuncUtiles
Imports modFunciones.msgBox
Imports modLogistica.modLogistica
Imports modTarjeta.modTarjeta
Imports modTesoreria.modTesoreria
Imports modVentas.modVentas
Imports modEntities
Imports System.Windows.Forms
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Rebuilds the rows of the grid's table from the late-bound invoice list and shows a progress
    ''' form meanwhile. It returns the same DataTable instance on every call for a given grid.
    ''' </summary>
    Public Function FacturasProductoRefinanciacionSource(ByRef grilla As DataGridView, lstFact As Object) As DataTable
        ' A Nothing list becomes an empty list, so the loop does nothing and the progress bar
        ' maximum is 0.
        Dim lst As Object = New List(Of Object)
        If lstFact IsNot Nothing Then
            lst = lstFact
        End If
        Dim grd_nom = grilla.Name
        ' The lookup is keyed by the grid's Name, so each grid keeps its own table, and any
        ' payment-method columns added to it, across calls.
        table = listaTablas.Find(Function(x) x.TableName = grd_nom)
        If table Is Nothing Then
            table = New DataTable
            table.TableName = grd_nom
            listaTablas.Add(table)
        End If
        ' Fixed columns are created only when the table is new. Later calls keep every column,
        ' including the vFormaPago_ ones added by ColumnasFormasPago.
        If table.Columns.Count = 0 Then
            ' Agrega las columnas fijas
            CrearColumnasFijas()
        End If
        ' Old rows are dropped so each call starts from an empty row set.
        table.Rows.Clear()
        Dim row As DataRow
        Dim frmprogreso = New Form
        Dim pbBarra = New ProgressBar
        Dim lblTitulo = New Label
        ' The Form created above is replaced by the one FormularioProgreso returns. pbBarra and
        ' lblTitulo are passed in so this loop can update them.
        frmprogreso = FormularioProgreso(pbBarra, lblTitulo)
        ' Each invoice adds 1 to the bar, so Value ends exactly at Maximum.
        pbBarra.Maximum = lst.Count
        frmprogreso.Show()
        ' The Finally closes the progress form even when reading a row throws. The exception still
        ' reaches the caller, and rows added before the failure stay in the table.
        Try
        '''' columnas para calculo de comision
        For Each l In lst
            row = table.NewRow()
            ' Members are read late-bound, so an invoice object lacking any of these properties
            ' fails at run time here.
            row("factura_id") = l.id
            row("forma_pago_id") = l.forma_pago_id
            row("vFecha") = l.vFecha
            row("vComprobante") = l.vComprobante
            row("vCliente") = l.vCliente
            row("vFormaPago") = l.vDetalleFormaPago

            ' Stored as currency text using the current culture, so sorting this column is
            ' textual, not numeric.
            row("v_TotalFactura") = String.Format("{0:C2}", l.v_TotalFactura)
            row("vVendedor") = l.vVendedor
            ''Start comision
            Dim oCom = getComision(l)
            Dim porc = ""
            ' A percentage is shown only for a real rule (id > 0); for example, porcentaje 5 shows
            ' "5%". With no rule the cell stays empty.
            If oCom IsNot Nothing AndAlso oCom.id > 0 Then
                porc = oCom.porcentaje & "%"
            End If
            row("vPorcComision") = porc
            ' With no rule the amount is 0 and still formatted as currency.
            row("vValorComision") = String.Format("{0:C2}", getValorComision(l, oCom))
            table.Rows.Add(row)
            pbBarra.Value += 1
            '''' cargando text de barra proceso
            lblTitulo.Text = "Cargando: " & pbBarra.Value & " de " & pbBarra.Maximum
            ' Lets the progress form repaint between rows. It also processes other pending UI
            ' input while the loop is still running.
            Application.DoEvents()
        Next
        Finally
            frmprogreso.Close()
        End Try

        Return table
    End Function
    ''' <summary>
    ''' Every column is String, and these names must match the keys used when filling rows.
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
    ''' <summary>
    ''' Adds, the first time a payment method is seen, a table column and a matching grid column,
    ''' then writes that method's amount into row r. The object f must expose pago_nombre and
    ''' vImporte, and r must belong to the shared table.
    ''' </summary>
    Public Sub ColumnasFormasPago(ByRef grilla As DataGridView, ByRef r As DataRow, f As Object)
        '' Manejo de las columnas de formas de pago
        Dim columnNombre As String = f.pago_nombre.Replace(" ", "_")
        Dim nomCol = "vFormaPago_" & columnNombre
        If Not table.Columns.Contains(nomCol) Then
            table.Columns.Add(nomCol, GetType(String))
            ' Configura los datos de la columna
            Dim columnaFormaPago As New DataGridViewColumn
            columnaFormaPago.DataPropertyName = nomCol
            columnaFormaPago.Name = "colFormaPago_" & columnNombre
            columnaFormaPago.HeaderText = f.pago_nombre
            ' Copies the cell template from the grid's second column, so the grid needs at least
            ' two columns.
            columnaFormaPago.CellTemplate = grilla.Columns(1).CellTemplate
            columnaFormaPago.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            columnaFormaPago.DefaultCellStyle = grilla.DefaultCellStyle
            columnaFormaPago.SortMode = DataGridViewColumnSortMode.Automatic
            ' For example, with 10 grid columns the new one goes at index 6, just before the last
            ' four. Each later method lands after the earlier ones.
            Dim pos = grilla.Columns.Count - 4 'total factura + vendedor + porcentaje + valor comision
            grilla.Columns.Insert(pos, columnaFormaPago)
        End If
        ' Made visible on every call, even when the column already existed.
        grilla.Columns(("colFormaPago_" & columnNombre)).Visible = True
        ' Calling again for the same row and method overwrites the earlier amount.
        r(nomCol) = String.Format("{0:C2}", f.vImporte)
    End Sub
    ''' <summary>
    ''' Loads the invoice by f.id and walks the weekly rules in list order, returning the first rule
    ''' that passes all its filters, or an empty comision (id 0). An empty filter list is skipped; a
    ''' non-empty one needs at least one matching entry. All non-empty lists must pass.
    ''' </summary>
    Private Function getComision(f As Object) As comision
        Dim manejaComision = True
        Dim oCom = New comision
        Dim factura = New factura
        factura.FillByfactura(f.id, ClsVariablesSesion.Instancia.getConn)
        ' A zero id after loading means the invoice was not found, and the empty comision is
        ' returned.
        If factura IsNot Nothing AndAlso factura.id <> 0 Then
            '''''''seccion para calculo de comision'''''
            For Each c In ClsEnumerados.Instancia.lstComision.FindAll(Function(x) x.periodo = "SEMANAL").ToList
                ' The stop test runs at the start of the next pass, so a rule accepted on the last
                ' pass is still returned when the loop ends.
                If oCom IsNot Nothing AndAlso oCom.id <> 0 Then
                    Exit For
                Else
                    With c
                        Select Case .tipo
                            ' These rules are taken with no filtering, and the next pass exits. An
                            ' "ORDEN BENEFICIO" rule therefore wins over every rule after it, for
                            ' any invoice.
                            Case "ORDEN BENEFICIO"
                                oCom = c
                                Continue For
                            Case Else
                                ' Resets the choice so a rule is kept only if one of its filters
                                ' sets oCom again.
                                oCom = New comision
                                manejaComision = True

                                If .lstComisionSucursal.Any Then
                                    ' The invoice's branch must be among the rule's branches;
                                    ' otherwise the loop moves to the next rule.
                                    If .lstComisionSucursal.Exists(Function(x) x.sucursal_id = factura.sucursal_id) Then
                                        '' viene bien la sucursal
                                        oCom = c
                                        manejaComision = True
                                    Else
                                        oCom = New comision
                                        Continue For
                                    End If
                                End If
                                If .lstComisionRubro.Any Then
                                    For Each com In .lstComisionRubro
                                        ' For example, with rubros {3, 7} and an invoice line
                                        ' whose product has rubro 7, the second entry matches and
                                        ' the scan stops.
                                        If factura.lst_FacturaLinea.Exists(Function(x) x.producto.rubro_id = com.rubro_id) Then
                                            '' viene bien el rubro de algun producto de las lineas
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    ' This Continue For sits outside the inner loop, so it moves
                                    ' the outer loop to the next rule.
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionMarca.Any Then
                                    For Each com In .lstComisionMarca
                                        If factura.lst_FacturaLinea.Exists(Function(x) x.producto.marca_id = com.marca_id) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionProducto.Any Then
                                    For Each com In .lstComisionProducto
                                        If factura.lst_FacturaLinea.Exists(Function(x) x.producto_id = com.producto_id) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionServicio.Any Then
                                    For Each com In .lstComisionServicio
                                        If factura.lst_FacturaLinea.Exists(Function(x) x.servicio_id = com.servicio_id) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionClienteCategoria.Any Then
                                    For Each com In .lstComisionClienteCategoria
                                        ' Matches when the invoice's client has any category
                                        ' listed by the rule.
                                        If factura.Cliente.lst_ClienteClienteCat.Exists(Function(x) x.cliente_categoria_id = com.cliente_categoria_id) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionFormaPago.Any Then
                                    For Each com In .lstComisionFormaPago
                                        ' Checks the forms of payment recorded on the invoice, not
                                        ' those of its lines.
                                        If factura.lst_Pago.Exists(Function(x) x.forma_pago_id = com.forma_pago_id) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                If .lstComisionListaPrecio.Any Then
                                    For Each com In .lstComisionListaPrecio
                                        ' Matches when any line's product has a price in the
                                        ' listed price list. It does not check which list priced
                                        ' the invoice.
                                        If factura.lst_FacturaLinea.Exists(Function(x) x.producto.prod_precio.Exists(Function(y) y.lista_precio_id = com.lista_precio_id)) Then
                                            '' viene bien 
                                            oCom = c
                                            manejaComision = True
                                            Exit For
                                        Else
                                            oCom = New comision
                                            manejaComision = False
                                        End If
                                    Next
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                                'Condiciones que revisan la factura 
                                If .lstComision_ComisionCondicion.FindAll(Function(x) x.Comision_condicion.tipo = "FACTURACION").ToList.Any Then
                                    For Each com_cond In .lstComision_ComisionCondicion.FindAll(Function(x) x.Comision_condicion.tipo = "FACTURACION").ToList
                                        Dim flag As Boolean = True
                                        ' The installment count must equal that of some payment,
                                        ' either a current-account one or a card one. A payment
                                        ' with zero installments on both is ignored.
                                        If com_cond.Comision_condicion.cuotas > 0 Then
                                            '''' para los de refinanciacion
                                            oCom = New comision
                                            manejaComision = False
                                            flag = False
                                            For Each p In factura.lst_Pago
                                                If p.PagoCtaCte.cuotas > 0 Then
                                                    ''verificacion de pago ctacte
                                                    If p.PagoCtaCte.cuotas = com_cond.Comision_condicion.cuotas Then
                                                        oCom = c
                                                        manejaComision = True
                                                        flag = True
                                                        Exit For
                                                    Else
                                                        oCom = New comision
                                                        manejaComision = False
                                                        flag = False
                                                    End If
                                                End If
                                                If p.PagoTarjeta.cuotas > 0 Then
                                                    ''verificacion de cuotas tarjeta
                                                    If p.PagoTarjeta.cuotas = com_cond.Comision_condicion.cuotas Then
                                                        oCom = c
                                                        manejaComision = True
                                                        flag = True
                                                        Exit For
                                                    Else
                                                        oCom = New comision
                                                        manejaComision = False
                                                        flag = False
                                                    End If
                                                End If
                                            Next
                                            If Not manejaComision Then
                                                ' This Continue For is inside the condition loop, so
                                                ' a failed installment check moves on to the next
                                                ' condition, not the next rule.
                                                Continue For
                                            End If
                                        End If
                                        ' For example, with limite_inf 1000, a total of 1500
                                        ' passes and a total of 800 moves on to the next
                                        ' condition.
                                        If com_cond.Comision_condicion.limite_inf <> 0 Then
                                            If factura.v_TotalFactura >= com_cond.Comision_condicion.limite_inf Then
                                                oCom = c
                                                manejaComision = True
                                                flag = True
                                            Else
                                                oCom = New comision
                                                manejaComision = False
                                                flag = False
                                            End If
                                            If Not manejaComision Then
                                                Continue For
                                            End If
                                        End If

                                        ' The bounds are inclusive: with limite_inf 1000 and
                                        ' limite_sup 5000, totals from 1000 through 5000 pass.
                                        If com_cond.Comision_condicion.limite_sup <> 0 Then
                                            If factura.v_TotalFactura <= com_cond.Comision_condicion.limite_sup Then
                                                oCom = c
                                                manejaComision = True
                                                flag = True
                                            Else
                                                oCom = New comision
                                                manejaComision = False
                                                flag = False
                                            End If
                                            If Not manejaComision Then
                                                Continue For
                                            End If
                                        End If
                                        ' A passing condition ends the scan. A condition with all
                                        ' three values at zero also ends it, leaving oCom as the
                                        ' earlier filters set it.
                                        If flag Then
                                            Exit For
                                        End If
                                    Next
                                    ' Reached when the last condition checked failed, so the rule
                                    ' is dropped and the next one is tried.
                                    If Not manejaComision Then
                                        Continue For
                                    End If
                                End If
                        End Select
                    End With
                End If
            Next
        End If
        ' Returns the rule that matched, or a comision with id 0 when no rule did.
        Return oCom
    End Function
    ''' <summary>
    ''' Computes the commission amount as a percentage of a base taken from the invoice. It returns
    ''' 0 when no rule was found.
    ''' </summary>
    Private Function getValorComision(f As Object, com As comision) As Decimal
        Dim valor As Decimal = 0
        If com IsNot Nothing AndAlso com.id <> 0 Then
            ' "ORDEN BENEFICIO" invoices use the sum of real line subtotals as their base; all
            ' others use the invoice total.
            If f.tipo_factura = "ORDEN BENEFICIO" Then
                Dim t_sub_real As Decimal = 0
                ' lstFactLinea must be a List(Of factura_linea), or the CType throws. Lines whose
                ' EstadoFila is "D", or "d" under text comparison, are left out.
                For Each linea In CType(f.lstFactLinea, List(Of factura_linea)).FindAll(Function(x) x.EstadoFila <> "D")
                    t_sub_real += linea.v_SubtotalReal
                Next
                valor = com.porcentaje * t_sub_real / 100
            Else
                ' For example, 5% of a total of 1000 gives 50.
                valor = com.porcentaje * f.v_TotalFactura / 100
            End If
        End If
        Return valor
    End Function

End Class
