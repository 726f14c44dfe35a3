' Holds the product search state for a form. The FindProductos overloads fill lstProducto from the
' database, and the other methods read that list to build grid data, confirmation text and
' persisted price changes. ProductoCalculosSource keeps one DataTable per grid name, adds a column
' for each calculation type it meets and shows the matching grid column, so it must run after a
' FindProductos call. PersistirPreciosActualizados finds each selected grid row in lstProducto by
' producto_id, archives and replaces stored calculations, then pushes price and utility to stock
' rows through ClsMain's connection and transaction. Option Compare Text makes string comparisons
' with = and <> case-insensitive.
Option Compare Text

Imports modEntities

Public Class ClsProducto
    Inherits ClsMain
    Private Property _Producto As producto
    ''' <summary>
    ''' Never returns Nothing, because the first read creates an empty producto.
    ''' PersistirPreciosActualizados overwrites it with each product it processes, and
    ''' ActualizarProductosStock reads its id.
    ''' </summary>
    Public Property Producto As producto
        Get
            If _Producto Is Nothing Then
                _Producto = New producto()
            End If
            Return _Producto
        End Get
        Set(value As producto)
            _Producto = value
        End Set
    End Property

    Private _lstProducto As List(Of producto)
    ''' <summary>
    ''' Holds the result of the last FindProductos call. After it is set to Nothing, a read gives a
    ''' fresh empty list. ArmarMensajeActualizacion and PersistirPreciosActualizados look up
    ''' producto_id only in this list.
    ''' </summary>
    Public Property lstProducto As List(Of modEntities.producto)
        Get
            If _lstProducto Is Nothing Then
                _lstProducto = New List(Of producto)
            End If
            Return _lstProducto
        End Get
        Set(value As List(Of producto))
            _lstProducto = value
        End Set
    End Property

    Private _lstRubro As List(Of rubro)
    ''' <summary>
    ''' The getter always returns the shared list from ClsEnumerados, so a value passed to the
    ''' setter is stored in _lstRubro but never read back through this property.
    ''' </summary>
    Public Property lstRubro As List(Of rubro)
        Get
            Return ClsEnumerados.Instancia.lst_Rubro
        End Get
        Set(value As List(Of rubro))
            _lstRubro = value
        End Set
    End Property

    Private _treeRubros As List(Of rubro)
    ''' <summary>
    ''' Built on the first read and then cached. The argument only shapes that first build, and
    ''' later reads return the same list whatever is passed.
    ''' </summary>
    Default Public ReadOnly Property TreeRubros(Optional ByVal incluirItemTodos As Boolean = False) As List(Of rubro)
        Get
            If _treeRubros Is Nothing Then
                _treeRubros = New List(Of rubro)
                _treeRubros = GetArbolRubros(0, "", incluirItemTodos)
            End If
            Return _treeRubros
        End Get
    End Property
    Public Function GetArbolRubros(ByVal Id As Integer, ByVal Separador As String, Optional ByVal incluirItemTodos As Boolean = False) As List(Of rubro)
        Dim lista_total As New List(Of rubro)
        If incluirItemTodos Then
            Dim rub As New rubro
            rub.DescripcionModif = "(TODOS)"
            lista_total.Add(rub)
        End If
        For Each RubChild As rubro In (From x In lstRubro Where x.rubro_padre_id = Id Select x).ToList
            RubChild.DescripcionModif = Separador & RubChild.descripcion
            lista_total.Add(RubChild)
            lista_total.AddRange(GetArbolRubros(RubChild.id, RubChild.DescripcionModif & " -> ", False))
        Next
        Return lista_total
    End Function

    ''' <summary>
    ''' Filters only by description text and parent category id. Clearing the list first means that
    ''' if the fill throws, lstProducto reads as empty rather than holding old results.
    ''' </summary>
    Public Sub FindProductos(ByVal RubroId As Integer, ByVal Mark As String)
        Me.lstProducto = Nothing
        Me.lstProducto = modEntities.producto.FillListByFilter(Me.getConn, _desc:=Mark,
                                                               _CodPadre:=RubroId)
    End Sub
    Public Sub FindProductos(ByVal desc As String, ByVal cod As String, ByVal CodProv As String, ByVal Rubro As rubro, ByVal lstProdNotIn As List(Of producto))
        Dim lst_in As String = ""
        Dim lst_rubro_in As String = ""
        ' Builds a comma-separated id list and passes it as idNotIn to exclude those products. For
        ' example, products 4 and 9 give "4,9" once the trailing comma is removed.
        If Not lstProdNotIn Is Nothing AndAlso lstProdNotIn.Count > 0 Then
            For Each Prod As producto In lstProdNotIn
                lst_in += Prod.id & ","
            Next
            If lst_in <> "" Then
                lst_in = lst_in.Remove(lst_in.Length - 1, 1)
            End If
        End If

        ' A top-level category (parent 0) searches across its child category ids with parent code
        ' 0. A subcategory filters by its own id instead. Rubro is dereferenced here, so it cannot
        ' be Nothing.
        If Rubro.rubro_padre_id = 0 Then
            Me.lstProducto = modEntities.producto.FillListByFilter(Me.getConn, _desc:=desc, _codInterno:=cod, cod_prov:=CodProv, _CodPadre:=0, idNotIn:=lst_in, RubrosIN:=Rubro.v_lstIdRubroHijos)
        Else
            Me.lstProducto = modEntities.producto.FillListByFilter(Me.getConn, _desc:=desc, _codInterno:=cod, cod_prov:=CodProv, _CodPadre:=Rubro.id, idNotIn:=lst_in)
        End If

    End Sub

    ''' <summary>
    ''' With IncluirRubrosHijos, the parent filter is 0 and the category is matched through its
    ''' child-id list. Without it, the category's own id is the parent code and RubrosIn stays
    ''' empty. With no Rubro, the filter is 0 and RubrosIn is empty.
    ''' </summary>
    Public Sub FindProductos(Optional ByVal desc As String = "", Optional ByVal cod As String = "", Optional ByVal CodProv As String = "",
                             Optional ByVal Rubro As rubro = Nothing, Optional ByVal IncluirRubrosHijos As Boolean = True)
        Dim RubroId As Integer = 0
        Dim RubrosIn As String = ""
        If Not Rubro Is Nothing Then
            RubroId = Rubro.id
            If IncluirRubrosHijos Then
                RubrosIn = Rubro.v_lstIdRubroHijos
            End If
        End If
        Me.lstProducto = modEntities.producto.FillListByFilter(Me.getConn, _desc:=desc, _codInterno:=cod, cod_prov:=CodProv, _CodPadre:=IIf(IncluirRubrosHijos, 0, RubroId), RubrosIN:=RubrosIn)
    End Sub


    ''' <summary>
    ''' Colors rows whose vPrecioActual is 0 light green, for both the normal and the selected back
    ''' color, so they stay marked while selected.
    ''' </summary>
    Public Sub PintarGrillaPrecioCero(ByVal dgv As DataGridView)
        For Each row As DataGridViewRow In dgv.Rows
            If row.Cells("vPrecioActual").Value = 0 Then
                row.DefaultCellStyle.BackColor = Color.LightGreen
                row.DefaultCellStyle.SelectionBackColor = Color.LightGreen
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lists DescMarc for each selected row, found in lstProducto by producto_id; First throws if
    ''' an id is not in the list. After 50 names the rest are summarized, so 73 rows give 50 names
    ''' followed by "y 23 mas... ".
    ''' </summary>
    Public Function ArmarMensajeActualizacion(ByVal filas As DataGridViewSelectedRowCollection, ByVal tipo As String, ByVal porcentaje As String, ByVal tipocalculo As String) As String
        Dim mensaje As String = ""
        Dim contador As Integer = 0
        For Each DataRowIterator As DataGridViewRow In filas
            contador += 1
            Dim Prod As producto = (From pr As producto In lstProducto Where pr.id = DataRowIterator.Cells("producto_id").Value).First()
            Dim Texto As String = Prod.DescMarc
            mensaje += Texto & ControlChars.NewLine
            If contador = 50 AndAlso filas.Count > 50 Then
                mensaje += "y " & filas.Count - 50 & " mas... "
                Exit For
            End If
        Next
        Return "¿Está seguro que desea " & tipo & " un " & porcentaje & " % a la/el " & tipocalculo & " de los siguientes " & filas.Count & " productos seleccionados?" & ControlChars.NewLine & mensaje
    End Function
    ''' <summary>
    ''' For each selected row, sets Producto to the matching list entry before persisting. This
    ''' order is needed because ActualizarProductosStock reads Producto.id rather than its argument.
    ''' </summary>
    Public Sub PersistirPreciosActualizados(ByVal filas As DataGridViewSelectedRowCollection, ByVal porcInc As Decimal, ByVal tipo As String, ByVal tipoCalculo As Integer)
        For Each DataRowIterator As DataGridViewRow In filas
            Producto = (From pr As producto In lstProducto Where pr.id = DataRowIterator.Cells("producto_id").Value).First()
            ActualizarProductosCalculos(Producto)
            ActualizarProductosStock(Producto)
        Next
    End Sub

    ''' <summary>
    ''' Compares the summed importe of the in-memory calculations with the sum reloaded from the
    ''' database. Only when they differ does it archive and delete each stored row and insert the
    ''' in-memory rows. Equal totals skip the write even if the items differ, for example stored
    ''' 100+50 against new 120+30.
    ''' </summary>
    Private Sub ActualizarProductosCalculos(ByVal Prod As producto)
        Dim lst As New List(Of producto_calculo)
        lst = producto_calculo.FillListByProductoEmpresaSesion(Prod.id, Me.getConn)

        Dim TotalGuardado As Decimal = Prod.lstProductoCalculo.Sum(Function(pc) pc.importe)
        Dim TotalNuevo As Decimal = lst.Sum(Function(pc) pc.importe)
        If TotalGuardado <> TotalNuevo Then
            For Each ItemGuardado As producto_calculo In lst
                Dim ItemGuardadoHistorico As New producto_calculo_historico
                With ItemGuardadoHistorico
                    .producto_id = ItemGuardado.producto_id
                    .tipo_producto_calculo_id = ItemGuardado.tipo_producto_calculo_id
                    .importe = ItemGuardado.importe
                    .moneda_id = ItemGuardado.moneda_id
                End With
                ' The history insert comes before the delete, so each stored value is archived
                ' before it is removed.
                ItemGuardadoHistorico.Insert(Me.getConn, Me.gettrn)
                ItemGuardado.Delete(Me.getConn, Me.gettrn)
            Next

            For Each calc As producto_calculo In Prod.lstProductoCalculo
                calc.Insert(Me.getConn, Me.gettrn)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads the stock rows for the product in Producto. If there are any, it updates them with the
    ''' sale price labelled "PRECIO VTA" and the utility, both computed from Prod's calculations.
    ''' </summary>
    Private Sub ActualizarProductosStock(ByVal Prod As producto)
        Dim lst As New List(Of modEntities.producto_stk)
        lst = modEntities.producto_stk.FillListToActualizarPrecio(0, "", Me.getConn, Producto.id)
        If lst.Count > 0 Then
            producto_stk.UpdatePrecioUtilidad(lst, Prod.ObtenerPrecioVta(Prod.lstProductoCalculo, "PRECIO VTA"), Prod.ObtenerUtilidad(Prod.lstProductoCalculo), Me.getConn, Me.gettrn)
        End If
    End Sub

    ''' <summary>
    ''' table is the working table shared by CrearColumnasFijas and ColumnasCalculos. listaTablas
    ''' keeps one table per grid name, so calculation columns added for one grid persist across
    ''' calls.
    ''' </summary>
    Dim table As New DataTable
    Dim listaTablas As New List(Of DataTable)
    ''' <summary>
    ''' Reuses or creates the table named after the grid, adds the fixed columns the first time,
    ''' clears the rows and hides every calculation column. It then adds one row per product, and
    ''' ColumnasCalculos re-shows only the columns that the listed products use. Table columns from
    ''' earlier searches remain even when unused.
    ''' </summary>
    Public Function ProductoCalculosSource(ByRef grilla As DataGridView, Optional ByVal pendiente As Boolean = False) As DataTable
        Dim NombreGrilla As String = grilla.Name
        table = listaTablas.Find(Function(x) x.TableName = NombreGrilla)
        If table Is Nothing Then
            table = New DataTable
            table.TableName = NombreGrilla
            listaTablas.Add(table)
        End If
        If table.Columns.Count = 0 Then
            CrearColumnasFijas()
        End If
        table.Rows.Clear()

        QuitarColumnasCalculos(grilla)

        For Each prod As producto In lstProducto
            Dim r As DataRow
            r = table.NewRow
            r.Item("descripcion") = prod.descripcion
            r.Item("StringRubro") = prod.StringRubro
            r.Item("marca") = prod.marca
            r.Item("producto_id") = prod.id
            r.Item("cod_bar") = prod.cod_bar
            ' Zero placeholders, which ColumnasCalculos overwrites with the computed prices.
            r.Item("vPrecioActual") = 0
            r.Item("vPrecioModificado") = 0
            ColumnasCalculos(grilla, r, prod)
            table.Rows.Add(r)
        Next

        Return table
    End Function
    Private Sub CrearColumnasFijas()
        ' PintarGrillaPrecioCero and the selection methods read vPrecioActual and producto_id back
        ' from grid cells by these names.
        table.Columns.Add("vCantidadStock", GetType(Integer))
        table.Columns.Add("descripcion", GetType(String))
        table.Columns.Add("proveedor", GetType(String))
        table.Columns.Add("StringRubro", GetType(String))
        table.Columns.Add("marca", GetType(String))
        table.Columns.Add("vPrecioActual", GetType(Decimal))
        table.Columns.Add("vPrecioModificado", GetType(Decimal))
        table.Columns.Add("producto_id", GetType(Integer))
        table.Columns.Add("cod_bar", GetType(String))
    End Sub
    Public Sub QuitarColumnasCalculos(ByRef grilla As DataGridView)
        For Each col As DataGridViewColumn In grilla.Columns
            ' Hides every column whose name contains colCalculo_, which covers all columns that
            ' ColumnasCalculos adds.
            If col.Name.Contains("colCalculo_") Then
                col.Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' The first time a calculation type's description is seen in the current table, adds a string
    ''' column vCalculo_&lt;desc&gt; and a matching grid column. It then shows that grid column and
    ''' writes the formatted importe. Cost and amount-type calculations use currency format, and the
    ''' others use number format.
    ''' </summary>
    Public Sub ColumnasCalculos(ByRef grilla As DataGridView, ByRef r As DataRow, ByVal Prod As producto)
        For Each calc As producto_calculo In Prod.lstProductoCalculo
            Dim vDesc As String = calc.Tipo_producto_calculo.vDescripcionCompletaColumna

            If Not table.Columns.Contains("vCalculo_" & vDesc) Then
                table.Columns.Add("vCalculo_" & vDesc, GetType(String))
                'Agrego Columnas
                Dim col As New DataGridViewColumn
                With col
                    .DataPropertyName = "vCalculo_" & vDesc
                    ' Appending the grid name keeps grid column names distinct per grid. The table
                    ' column omits it because each grid has its own table.
                    .Name = "colCalculo_" & vDesc & grilla.Name
                    .HeaderText = calc.Tipo_producto_calculo.vDescripcionCompleta
                    ' Borrows the cell template of the grid's second column, so the grid must
                    ' already have at least two columns.
                    .CellTemplate = grilla.Columns(1).CellTemplate
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                    .DefaultCellStyle = grilla.DefaultCellStyle
                    If calc.Tipo_producto_calculo.tipo.ToLower = "costo bruto" Then
                    End If
                End With
                ' Inserted before the last grid column, which therefore stays at the end.
                grilla.Columns.Insert(grilla.Columns.Count - 1, col)
            End If

            grilla.Columns("colCalculo_" & vDesc & grilla.Name).Visible = True

            If calc.Tipo_producto_calculo.tipo.ToLower = "costo bruto" Then
                r("vCalculo_" & vDesc) = String.Format("{0:c}", calc.importe)
            ElseIf calc.Tipo_producto_calculo.formacalculo.ToLower = "importe" Then
                r("vCalculo_" & vDesc) = String.Format("{0:c}", calc.importe)
            Else
                r("vCalculo_" & vDesc) = String.Format("{0:n}", calc.importe)
            End If
        Next


        ' Both prices are recalculated for every product row, replacing the zero placeholders.
        r("vPrecioActual") = Prod.ObtenerPrecioActual(Prod)
        r("vPrecioModificado") = Prod.ObtenerPrecioVta(Prod.lstProductoCalculo)
    End Sub
    ''' <summary>
    ''' Prefills an input dialog with the sale price, which is client-specific when a client is
    ''' given. A price the user enters below the parameter-based limits is refused with a message,
    ''' and the original price is returned; the original is also returned on cancel. For example,
    ''' with a price of 200 and the parameters at 5 and 10, 190 or more is accepted, and 180 up to
    ''' 190 needs the APLICAR_PORC_02 permission.
    ''' </summary>
    Public Function ModificarPrecio(ByVal Cliente As modEntities.cliente, ByVal Prod As modEntities.producto) As String
        Dim Precio As Decimal
        If Not Cliente Is Nothing Then
            Precio = Prod.ObtenerPrecioVtaCliente(Prod.lstProductoCalculo, Cliente)
        Else
            Precio = Prod.ObtenerPrecioVta(Prod.lstProductoCalculo)
        End If

        Dim porc As String = modEntities.parametro.GetValor("PORC_01_MODIFICACION_PRECIO", 5, "Valor del porcentaje que permite modificar el precio para abajo sin permisos")
        Dim limiteSinAut As Decimal = Precio * (1 - porc / 100)

        Dim porc2 As String = modEntities.parametro.GetValor("PORC_02_PRECIO_MENOR_CON_AUTORIZACION", 10, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
        Dim limiteConAut As Decimal = Precio * (1 - porc2 / 100)

        Dim porc3 As Integer = modEntities.parametro.GetValor("PORC_03_PRECIO_PARA_LICITACION", 50, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
        Dim limiteConAutLicitacion As Decimal = Precio * (1 - porc3 / 100)

        Dim frmInt As New modFunciones.FrmIngresar("Ingresar el precio.", "Precio", Precio, "D"c)
        If frmInt.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim NuevoPrecio As Decimal = frmInt.Tag
            ' A change of at most 1 either way is accepted without checking the limits.
            If NuevoPrecio - Precio >= -1 AndAlso NuevoPrecio - Precio <= 1 Then
                Return NuevoPrecio
            Else
                If NuevoPrecio >= limiteSinAut Then
                    Return NuevoPrecio
                ElseIf NuevoPrecio >= limiteConAut And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02") Then
                    Return NuevoPrecio
                ElseIf NuevoPrecio >= limiteConAut And modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", True) Then
                    Return NuevoPrecio
                Else
                    MessageBox.Show("El Precio no puede ser menor al " & porc & "% del precio de venta cargado en el sistema, o bien no esta autorizado para el porcentaje que desaea descontar.")
                    Return Precio
                End If
            End If
        Else
            Return Precio
        End If
    End Function

End Class
