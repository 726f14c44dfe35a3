' Loads products by filter into lstProducto, builds an indented category list, and fills grid
' tables with each product's calculations and prices. It also writes price changes back.
' ProductoCalculosSource, ArmarMensajeActualizacion and PersistirPreciosActualizados each find
' products by matching a grid row's producto_id cell against lstProducto, so a FindProductos call
' must load the list first. Each grid gets its own DataTable, keyed by grid name, and that table
' gains calculation columns as products need them. Writes go through getConn and gettrn, and
' PersistirPreciosActualizados sets Producto for each row before ActualizarProductosStock reads
' its id.
Option Compare Text
Imports System.Windows.Forms
Imports System.Drawing
Imports modEntities

Public Class ClsProducto
    Inherits ClsMain

    ''' <summary>
    ''' Current product; the Producto getter creates an empty one on first read, so it never returns
    ''' Nothing.
    ''' </summary>
    Private WithEvents _Producto As modEntities.producto

    ''' <summary>
    ''' Variable de tipo modEntities.producto.
    ''' </summary>
    Public Property Producto() As modEntities.producto
        Get
            ' Lazy creation means callers can set fields on Producto without creating the entity
            ' first.
            If _Producto Is Nothing Then
                _Producto = New modEntities.producto
            End If
            Return _Producto
        End Get

        Set(ByVal Value As modEntities.producto)
            _Producto = Value
        End Set
    End Property


    ''' <summary>
    ''' Instancia la lista de productos por filtros.
    ''' </summary>
    Private _lstProducto As List(Of modEntities.producto)

    ''' <summary>
    ''' Lista de productos anteriormente buscados
    ''' </summary>
    Public Property lstProducto() As List(Of modEntities.producto)
        Get
            ' An empty list is returned instead of Nothing, so the lookups and loops over
            ' lstProducto run with no search loaded.
            If _lstProducto Is Nothing Then
                _lstProducto = New List(Of modEntities.producto)
            End If
            Return _lstProducto
        End Get
        Set(ByVal Value As List(Of modEntities.producto))
            _lstProducto = Value
        End Set
    End Property

    ''' <summary>
    ''' Instancia la lista de rubros.
    ''' </summary>
    Private _lstRubro As List(Of modEntities.rubro)

    ''' <summary>
    ''' Lista de rubros.
    ''' </summary>
    Public Property lstRubro() As List(Of modEntities.rubro)
        Get
            ' Reads the shared enumeration's category list, not _lstRubro, so GetArbolRubros
            ' always walks that list.
            Return modEntities.ClsEnumerados.Instancia.lst_Rubro
        End Get
        Set(ByVal Value As List(Of modEntities.rubro))
            _lstRubro = Value
        End Set
    End Property

    ''' <summary>
    ''' Instancia la lista de rubros en estructura de árbol
    ''' </summary>
    Private _treeRubros As List(Of modEntities.rubro)

    ''' <summary>
    ''' Lista de rubros en estructura de árbol
    ''' </summary>
    Public ReadOnly Property TreeRubros(Optional incluirItemTodos As Boolean = False) As List(Of modEntities.rubro)
        Get
            ' Built only on the first read and then cached, so later reads return the same list
            ' whatever incluirItemTodos is passed.
            If _treeRubros Is Nothing Then
                _treeRubros = New List(Of rubro)
                _treeRubros = GetArbolRubros(0, "", incluirItemTodos)
            End If
            Return _treeRubros
        End Get
    End Property

    ''' <summary>
    ''' Obtiene la estructura de rubros y subrubros en estructura de árbol
    ''' </summary>
    Public Function GetArbolRubros(ByVal Id As Integer, ByVal Separador As String, Optional incluirItemTodos As Boolean = False) As List(Of modEntities.rubro)
        ' Recursive depth-first walk: each category is followed at once by its whole subtree, and
        ' each level's label is its parent's label plus " -> ". For example, category 1 "A"
        ' (parent 0) with child 5 "B" (parent 1) gives "A" then "A -> B".
        Dim lstRubroRet As New List(Of rubro)
        If incluirItemTodos Then
            Dim r2 As New rubro
            r2.DescripcionModif = "(TODOS)"
            lstRubroRet.Add(r2)
        End If

        For Each r In (From x In lstRubro Where x.rubro_padre_id = Id Select x).ToList
            ' DescripcionModif is overwritten on the objects taken from lstRubro, so the label
            ' reflects the most recent walk.
            r.DescripcionModif = Separador & r.descripcion
            lstRubroRet.Add(r)
            lstRubroRet.AddRange(GetArbolRubros(r.id, r.DescripcionModif & " -> ", False))
        Next

        Return lstRubroRet
    End Function

    ''' <summary>
    ''' Limpia la lista de productos anteriormente buscados y completa la lista con los productos devueltos
    ''' </summary>
    Public Sub FindProductos(ByVal RubroId As Integer, ByVal Mark As String)
        ' Replaces the list with the filter result for the given mark and category, passing empty
        ' description and code filters.
        lstProducto = Nothing
        lstProducto = modEntities.producto.FillListByFilter(getConn, Mark, "", "", RubroId)
    End Sub

    Public Sub FindProductos(ByVal desc As String, ByVal cod As String, ByVal CodProv As String, ByVal Rubro As modEntities.rubro, ByVal lstProdNotIn As List(Of modEntities.producto))
        ' Builds a comma-separated id list of products to exclude. For example, ids 3 and 7 give
        ' "3,7 ," with the trailing comma then removed, leaving "3,7". An empty or Nothing list
        ' leaves "".
        Dim idProd As String = ""
        If lstProdNotIn IsNot Nothing AndAlso lstProdNotIn.Count > 0 Then
            For Each item In lstProdNotIn
                idProd += CStr(item.id) & ","
            Next
            If idProd <> "" Then
                idProd = idProd.Remove(idProd.Length - 1, 1)
            End If
        End If
        ' Rubro must not be Nothing here. A top-level category (parent id 0) is searched through
        ' its child-id list with category id 0, while a subcategory is searched by its own id.
        If Rubro.rubro_padre_id = 0 Then
            lstProducto = modEntities.producto.FillListByFilter(getConn, desc, cod, CodProv, 0, idProd, Nothing, Rubro.v_lstIdRubroHijos)
        Else
            lstProducto = modEntities.producto.FillListByFilter(getConn, desc, cod, CodProv, Rubro.id, idProd)
        End If
    End Sub

    ''' <summary>
    ''' Limpia la lista de productos anteriormente buscados y completa la lista con los productos devueltos
    ''' </summary>
    Public Sub FindProductos(Optional ByVal desc As String = "", Optional ByVal cod As String = "", Optional ByVal CodProv As String = "", Optional ByVal Rubro As modEntities.rubro = Nothing, Optional ByVal IncluirRubrosHijos As Boolean = True)
        ' With no Rubro, both the category id and the child-id list stay empty (0 and ""), so no
        ' category filter is sent.
        Dim rubroid As Integer = 0
        Dim v_lstIdRubroHijos As String = ""
        If Rubro IsNot Nothing Then
            rubroid = Rubro.id
            If IncluirRubrosHijos Then
                v_lstIdRubroHijos = Rubro.v_lstIdRubroHijos
            End If
        End If
        ' The category id is passed only when children are excluded. For Rubro id 4 with
        ' IncluirRubrosHijos False, the call gets 4 and ""; with True, it gets 0 and
        ' Rubro.v_lstIdRubroHijos.
        lstProducto = modEntities.producto.FillListByFilter(getConn, desc, cod, CodProv, CInt(IIf(IncluirRubrosHijos, 0, rubroid)), "", Nothing, v_lstIdRubroHijos)
    End Sub

    Public Sub PintarGrillaPrecioCero(dgv As DataGridView)
        For Each row As DataGridViewRow In dgv.Rows
            ' Highlights rows whose current price is zero. SelectionBackColor is set too, so the
            ' colour stays when the row is selected.
            If row.Cells("vPrecioActual").Value = 0 Then
                row.DefaultCellStyle.BackColor = Color.LightGreen
                row.DefaultCellStyle.SelectionBackColor = Color.LightGreen
            End If
        Next
    End Sub

    Public Function ArmarMensajeActualizacion(filas As DataGridViewSelectedRowCollection, tipo As String, porcentaje As String, tipocalculo As String) As String
        Dim cant = 0
        Dim mje As String = ""
        ' Lists at most 50 product names. For 120 selected rows, it lists 50 and then appends "y
        ' 70 mas... ".
        For Each fila As DataGridViewRow In filas
            cant += 1
            Dim DescMarc As String = ""
            ' First throws if the row's producto_id is not in lstProducto, so the grid must show
            ' products from the current search.
            DescMarc = (From pr In lstProducto Where pr.id = fila.Cells("producto_id").Value).First.DescMarc
            mje &= DescMarc & vbCrLf
            If cant = 50 Then
                mje &= "y " & filas.Count - 50 & " mas... "
                Exit For
            End If
        Next
        ' The question reports the full selection count, not the number of names listed.
        Return "¿Está seguro que desea " & tipo & " un " & porcentaje & " % a la/el " & tipocalculo & " de los siguientes " & filas.Count & " productos seleccionados?" & vbCrLf & mje
    End Function

    Public Sub PersistirPreciosActualizados(filas As DataGridViewSelectedRowCollection, porcInc As Decimal, tipo As String, tipoCalculo As Integer)
        For Each fila As DataGridViewRow In filas
            ' Assigning to Producto matters: ActualizarProductosStock reads Me.Producto.id, so it
            ' must point at this row's product.
            Producto = (From pr In lstProducto Where pr.id = fila.Cells("producto_id").Value).First
            ActualizarProductosCalculos(Producto)
            ActualizarProductosStock(Producto)
        Next
    End Sub

    Private Sub ActualizarProductosCalculos(Prod As producto)
        Dim lstPcAnt As New List(Of producto_calculo)
        ' Loads the stored calculation rows, which are compared with the in-memory
        ' Prod.lstProductoCalculo.
        lstPcAnt = modEntities.producto_calculo.FillListByProductoEmpresaSesion(Prod.id, getConn)
        ' The sums of importe are compared, and each new row is matched against the old rows by
        ' type, amount and currency, so changes that keep the total are also written.
        Dim sumpcnew = Aggregate pc In Prod.lstProductoCalculo Into Sum(pc.importe)
        Dim sumpcAnt = Aggregate pc In lstPcAnt Into Sum(pc.importe)
        Dim cambio As Boolean = lstPcAnt.Count <> Prod.lstProductoCalculo.Count OrElse Prod.lstProductoCalculo.Any(Function(n) Not lstPcAnt.Any(Function(a) a.tipo_producto_calculo_id = n.tipo_producto_calculo_id AndAlso a.importe = n.importe AndAlso a.moneda_id = n.moneda_id))
        ' When both lists are empty, the sums match and no row differs, so nothing is written.
        If sumpcnew <> sumpcAnt OrElse cambio Then
            ' Each stored row is copied to the history table before it is deleted, and then every
            ' current row is inserted. The stored set is fully replaced, not merged.
            For Each item In lstPcAnt
                Dim pch As New modEntities.producto_calculo_historico
                pch.producto_id = item.producto_id
                pch.tipo_producto_calculo_id = item.tipo_producto_calculo_id
                pch.importe = item.importe
                pch.moneda_id = item.moneda_id
                pch.Insert(getConn, gettrn)
                item.Delete(getConn, gettrn)
            Next
            For Each item In Prod.lstProductoCalculo
                item.Insert(getConn, gettrn)
            Next
        End If
    End Sub

    Private Sub ActualizarProductosStock(Prod As producto)
        Dim lstPs As New List(Of producto_stk)
        ' Loads the stock rows to reprice for the current product. It does nothing when none
        ' exist.
        lstPs = modEntities.producto_stk.FillListToActualizarPrecio(, , getConn, Me.Producto.id)
        If lstPs.Count > 0 Then
            ' Sale price comes from the "PRECIO VTA" calculation, and utility from the same
            ' calculation list.
            producto_stk.UpdatePrecioUtilidad(lstPs, Prod.ObtenerPrecioVta(Prod.lstProductoCalculo, "PRECIO VTA"), Prod.ObtenerUtilidad(Prod.lstProductoCalculo, True), getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Working table for the grid currently being filled. ColumnasCalculos adds columns to
    ''' whichever table this field holds.
    ''' </summary>
    Private table As New DataTable
    ''' <summary>
    ''' One DataTable per grid name, reused across calls so that calculation columns added earlier
    ''' are kept.
    ''' </summary>
    Private listaTablas As New List(Of DataTable)

    Public Function ProductoCalculosSource(ByRef grilla As DataGridView, Optional pendiente As Boolean = False) As DataTable
        Dim nombreGrilla As String = grilla.Name
        ' Finds this grid's table by name, or creates and registers one, so two grids never share
        ' columns.
        table = listaTablas.Find(Function(x) x.TableName = nombreGrilla)
        If table Is Nothing Then
            table = New DataTable
            table.TableName = nombreGrilla
            listaTablas.Add(table)
        End If
        ' Fixed columns are created only once per table. Rows are cleared on every call, so the
        ' result reflects only the current lstProducto.
        If table.Columns.Count = 0 Then CrearColumnasFijas()
        table.Rows.Clear()

        ' All calculation columns are hidden first, and ColumnasCalculos makes visible again only
        ' those used by the loaded products.
        QuitarColumnasCalculos(grilla)

        Dim r As DataRow
        For Each prodItem In lstProducto
            r = table.NewRow
            r("descripcion") = prodItem.descripcion
            r("StringRubro") = prodItem.StringRubro
            r("marca") = prodItem.marca
            r("producto_id") = prodItem.id
            r("cod_bar") = prodItem.cod_bar
            ' Price cells start at 0 and are overwritten at the end of ColumnasCalculos.
            ' vCantidadStock and proveedor are left unset.
            r("vPrecioActual") = 0
            r("vPrecioModificado") = 0
            ColumnasCalculos(grilla, r, prodItem)
            table.Rows.Add(r)
        Next
        Return table
    End Function

    Private Sub CrearColumnasFijas()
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
        For Each item_col As DataGridViewColumn In grilla.Columns
            If item_col.Name.Contains("colCalculo_") Then
                item_col.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each calculation the key is "vCalculo_" plus the type's column description. The table
    ''' column and grid column are created the first time a key appears. The grid column name also
    ''' gets the grid's name appended.
    ''' </summary>
    Public Sub ColumnasCalculos(ByRef grilla As DataGridView, ByRef r As DataRow, Prod As producto)
        For Each prod_calc In Prod.lstProductoCalculo
            Dim vDescripcionCompletaColumna = prod_calc.Tipo_producto_calculo.vDescripcionCompletaColumna
            If Not table.Columns.Contains("vCalculo_" + vDescripcionCompletaColumna) Then
                table.Columns.Add("vCalculo_" + vDescripcionCompletaColumna, GetType(String))

                Dim col As New DataGridViewColumn
                col.DataPropertyName = "vCalculo_" + vDescripcionCompletaColumna
                col.Name = "colCalculo_" + vDescripcionCompletaColumna + grilla.Name
                col.HeaderText = prod_calc.Tipo_producto_calculo.vDescripcionCompleta
                ' Copies the cell template and style from the grid's column at index 1, so the
                ' grid needs at least two columns.
                col.CellTemplate = grilla.Columns(1).CellTemplate
                col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                col.DefaultCellStyle = grilla.DefaultCellStyle

                If prod_calc.Tipo_producto_calculo.tipo.ToLower = "costo bruto" Then
                Else
                End If

                ' Inserting before the grid's last column keeps that last column at the end.
                grilla.Columns.Insert(grilla.Columns.Count - 1, col)
            End If
            grilla.Columns("colCalculo_" + vDescripcionCompletaColumna + grilla.Name).Visible = True
            ' "costo bruto" and amount-type ("importe") calculations are shown as currency
            ' ({0:c}); others use number format ({0:n}). Both formats follow the current culture.
            If prod_calc.Tipo_producto_calculo.tipo.ToLower = "costo bruto" Then
                r("vCalculo_" + vDescripcionCompletaColumna) = String.Format("{0:c}", prod_calc.importe)
            Else
                If prod_calc.Tipo_producto_calculo.formacalculo.ToLower = "importe" Then
                    r("vCalculo_" + vDescripcionCompletaColumna) = String.Format("{0:c}", prod_calc.importe)
                Else
                    r("vCalculo_" + vDescripcionCompletaColumna) = String.Format("{0:n}", prod_calc.importe)
                End If
            End If
        Next
        ' Fills the current price and the price computed from the product's calculation list,
        ' which PintarGrillaPrecioCero later checks for zero.
        r("vPrecioActual") = Prod.ObtenerPrecioActual(Prod)
        r("vPrecioModificado") = Prod.ObtenerPrecioVta(Prod.lstProductoCalculo)
    End Sub

    ''' <summary>
    ''' Asks for a new price starting from the client's or the general sale price. It returns the
    ''' accepted value, or the starting price when the entry is rejected or cancelled.
    ''' </summary>
    Public Function ModificarPrecio(Cliente As cliente, Prod As producto) As String
        Dim ret As String
        Dim precioact As Decimal
        If Cliente IsNot Nothing Then
            precioact = Prod.ObtenerPrecioVtaCliente(Prod.lstProductoCalculo, Cliente)
        Else
            precioact = Prod.ObtenerPrecioVta(Prod.lstProductoCalculo)
        End If
        ' Thresholds come from parameters (defaults 5, 10 and 50 percent). For a price of 200 with
        ' the defaults, precio01 is 190 and precio02 is 180.
        Dim porcPrecioBajo_01 As String = parametro.GetValor("PORC_01_MODIFICACION_PRECIO", 5, "Valor del porcentaje que permite modificar el precio para abajo sin permisos")
        Dim precio01 As Decimal = precioact * (1 - porcPrecioBajo_01 / 100)

        Dim porcPrecioBajo_02 As String = parametro.GetValor("PORC_02_PRECIO_MENOR_CON_AUTORIZACION", 10, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
        Dim precio02 As Decimal = precioact * (1 - porcPrecioBajo_02 / 100)

        Dim porcPrecioBajo_03 As Integer = parametro.GetValor("PORC_03_PRECIO_PARA_LICITACION", 50, "Valor del porcentaje que permite modificar el precio para abajo con permisos")
        Dim precio_licitacion As Decimal = precioact * (1 - porcPrecioBajo_03 / 100)

        Dim Ing As New modFunciones.FrmIngresar("Ingresar el precio.", "Precio", precioact)

        If Ing.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim p = CDec(Ing.Tag)
            Dim resultRest = CDec(Math.Abs(p - precioact))
            ' A change of at most 1 either way is always accepted, whatever the thresholds.
            If resultRest <= 1 Then
                ret = p
            Else
                ' With the example above, 195 is accepted directly. 185 needs the APLICAR_PORC_02
                ' permission, which is checked once with False and then with True. 170 shows the
                ' message and keeps 200.
                If p >= precio01 Then
                    ret = p
                ElseIf p >= precio02 And (modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", False)) Then
                    ret = p
                ElseIf p >= precio02 And (modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "APLICAR_PORC_02", True)) Then
                    ret = p
                Else
                    MessageBox.Show("El Precio no puede ser menor al " & porcPrecioBajo_01 & "% del precio de venta cargado en el sistema, o bien no esta autorizado para el porcentaje que desaea descontar.")
                    ret = precioact
                End If
            End If
        Else
            ret = precioact
        End If
        ' The input form is disposed on every path before the result is returned.
        Ing.Dispose()
        Return ret
    End Function

End Class
