' Loads the medication orders due on a date from a SQL Server catalog and turns them into
' withdrawal lines picked from warehouse stock. It lets the user change or swap those lines, then
' bills the selected ones as one sale to the receiving sector and can print that invoice.
' BuscarIndicaciones fills lstTodasIndicaciones, which CargarComboSector turns into lstSectores.
' BuscarStockParaRetiro reads lstIndicaciones, which this class only reads, and builds
' lstPERetiros; ModificarCantidad and SeleccionarOtro then edit the line held in
' ProductoExistencia. CargarYPersistirFactura bills the selected lines into Factura, and
' ImprimirReporteComprobante reloads that invoice by its id. Each step depends on the list the one
' before it filled.
Option Compare Text
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFunciones
Imports modEstilos
Imports modFiscal
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class ClsIndicaciones
    Inherits ClsMain

    ''' <summary>
    ''' These three settings come from parametro.GetValor with a key, a default and a description,
    ''' and all SQL Server calls in this class build on them through connectionString.
    ''' </summary>
    Dim IpServer = parametro.GetValor("IP SERVIDOR SQLSERVER", "192.168.0.36", "Direccion ip del servidor SQLSERVER")
    Dim Usuario = parametro.GetValor("USUARIO SQLSERVER", "usuario_sql", "Usuario del servidor SQLSERVER")
    Dim Clave = parametro.GetValor("CLAVE SQLSERVER", "CAMBIAR_CLAVE", "Clave del servidor SQLSERVER")
    ''' <summary>
    ''' Only the server, user and password vary with the parameters; the catalog name is fixed in
    ''' the string.
    ''' </summary>
    Dim connectionString As String = $"Data Source={IpServer};Initial Catalog=iSource;Persist Security Info=True;User ID={Usuario};Password={Clave}"

    ''' <summary>
    ''' Every property below creates an empty instance the first time it is read, and again whenever
    ''' it holds Nothing. It therefore never reads as Nothing, even right after being set to
    ''' Nothing.
    ''' </summary>
    Private _Indicaciones As indicaciones
    Public Property Indicaciones() As indicaciones
        Get
            If _Indicaciones Is Nothing Then _Indicaciones = New indicaciones
            Return _Indicaciones
        End Get
        Set(ByVal value As indicaciones)
            _Indicaciones = value
        End Set
    End Property
    Private _ProductoExistencia As npProductoExistencia
    Public Property ProductoExistencia() As npProductoExistencia
        Get
            If _ProductoExistencia Is Nothing Then _ProductoExistencia = New npProductoExistencia
            Return _ProductoExistencia
        End Get
        Set(ByVal value As npProductoExistencia)
            _ProductoExistencia = value
        End Set
    End Property
    Private _Factura As factura
    Public Property Factura() As factura
        Get
            If _Factura Is Nothing Then _Factura = New factura
            Return _Factura
        End Get
        Set(ByVal value As factura)
            _Factura = value
        End Set
    End Property
    ''' <summary>
    ''' Holds every pending order for the searched date across all sectors, as loaded by
    ''' BuscarIndicaciones; CargarComboSector counts from it.
    ''' </summary>
    Private _lstTodasIndicaciones As List(Of indicaciones)
    Public Property lstTodasIndicaciones() As List(Of indicaciones)
        Get
            If _lstTodasIndicaciones Is Nothing Then _lstTodasIndicaciones = New List(Of indicaciones)
            Return _lstTodasIndicaciones
        End Get
        Set(ByVal value As List(Of indicaciones))
            _lstTodasIndicaciones = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the orders that stock search, the grouped grid and the quantity limits in
    ''' ModificarCantidad work from.
    ''' </summary>
    Private _lstIndicaciones As List(Of indicaciones)
    Public Property lstIndicaciones() As List(Of indicaciones)
        Get
            If _lstIndicaciones Is Nothing Then _lstIndicaciones = New List(Of indicaciones)
            Return _lstIndicaciones
        End Get
        Set(ByVal value As List(Of indicaciones))
            _lstIndicaciones = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the withdrawal lines built by BuscarStockParaRetiro; the seleccionada flag on each
    ''' line decides what is shown, limited and billed.
    ''' </summary>
    Private _lstPERetiros As List(Of npProductoExistencia)
    Public Property lstPERetiros() As List(Of npProductoExistencia)
        Get
            If _lstPERetiros Is Nothing Then _lstPERetiros = New List(Of npProductoExistencia)
            Return _lstPERetiros
        End Get
        Set(ByVal value As List(Of npProductoExistencia))
            _lstPERetiros = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by CargarComboSector with the order sectors plus the expedition clients.
    ''' </summary>
    Private _lstSectores As List(Of imSectores)
    Public Property lstSectores() As List(Of imSectores)
        Get
            If _lstSectores Is Nothing Then _lstSectores = New List(Of imSectores)
            Return _lstSectores
        End Get
        Set(ByVal value As List(Of imSectores))
            _lstSectores = value
        End Set
    End Property


    ''' <summary>
    ''' The query keeps only medication orders (type 'M') due on fecha that are not fully delivered.
    ''' The inner join to the vademecum on Troquel drops any order whose code has no vademecum
    ''' entry.
    ''' </summary>
    Sub BuscarIndicaciones(fecha As DateTime)
        Dim sqlQuery As String = "SELECT im.IdSector,im.Cantidad,im.CantidadIndicada,im.TipoUnidad,v.Nombre,v.Alias,im.Codigo FROM imInterIndMedicas im
                    JOIN imInterTipoIndicacion ti ON ti.Valor=im.TipoIndicacion
                    JOIN imVademecum v ON v.Troquel=im.Codigo
                    WHERE ti.Tipo='M' AND im.ParaFechaEntrega=@fecha AND im.cantidadEntregada < im.cantidad"
        Using Connection As New SqlClient.SqlConnection(connectionString)
            Connection.Open()
            Dim Command As New SqlClient.SqlCommand(sqlQuery, Connection)
            ' Typed as DateTime, so the match is exact on the full date-time value and not only on
            ' the day.
            Command.Parameters.Add("@fecha", SqlDbType.DateTime).Value = fecha

            Dim Adapter As New SqlClient.SqlDataAdapter(Command)

            Dim _table = New DataTable()
            Adapter.Fill(_table)

            Dim lst As New List(Of indicaciones)
            ' CStr and CInt throw on DBNull and CInt throws on a non-numeric Codigo, so one such
            ' row makes the whole load fail. The quantity kept is the full ordered Cantidad, not
            ' the amount still owed.
            lst = (From r In _table.Rows Select New indicaciones With {
                                                        .idSector = CStr(r("IdSector")),
                                                         .cantidad = CInt(r("Cantidad")),
                                                         .tipo_unidad = CStr(r("TipoUnidad")),
                                                         .descripcion = CStr(r("Nombre")),
                                                         .codigo = CInt(r("Codigo")),
                                                         .desc_alias = CStr(r("Alias"))
                                             }).ToList()
            ' Orders with zero or negative quantity are dropped. The list is replaced as a whole,
            ' so an earlier search's orders never linger.
            lstTodasIndicaciones = lst.FindAll(Function(x) x.cantidad > 0).ToList()

        End Using

    End Sub

    ''' <summary>
    ''' With a non-empty lstIndABuscar only those orders are reworked. Current lines whose vIdWeb
    ''' matches none of their codes are kept as they are, and the others are rebuilt. Without it,
    ''' all of lstIndicaciones is processed and lstPERetiros is fully replaced.
    ''' </summary>
    Sub BuscarStockParaRetiro(idDepSelecc As Integer, Optional lstIndABuscar As List(Of indicaciones) = Nothing)
        Dim lstResult As New List(Of npProductoExistencia)
        Dim laprimera As Boolean
        Dim lstInd As New List(Of indicaciones)

        If lstIndABuscar IsNot Nothing AndAlso lstIndABuscar.Any Then
            lstInd = lstIndABuscar
            lstResult = lstPERetiros.FindAll(Function(pe) Not lstInd.Exists(Function(x) x.codigo = pe.vIdWeb))
        Else
            lstInd = lstIndicaciones
        End If

        ' The default brand and category are loaded only when configured as nonzero; they are
        ' needed only to create products that the barcode search does not find.
        Dim idMarcaDft As Integer = cfg_Configuracion.Param_IMPORTAR_PRODUCTO_MARCA_DEFECTO
        Dim _marca As New marca
        Dim idRubDft As Integer = cfg_Configuracion.Param_IMPORTAR_PRODUCTO_RUBRO_DEFECTO
        Dim _rubro As New rubro
        If Not String.IsNullOrWhiteSpace(idMarcaDft) AndAlso idMarcaDft <> 0 Then
            _marca.FillByMarca(idMarcaDft, ClsVariablesSesion.Instancia.getConn)
        End If

        If Not String.IsNullOrWhiteSpace(idRubDft) AndAlso idRubDft <> 0 Then
            _rubro.FillByrubro(idRubDft, ClsVariablesSesion.Instancia.getConn)
        End If

        ' Orders are merged by code, so the demand is the total over all sectors: orders of 3 and
        ' 4 for one code give sumaCant 7. That single total is then drawn down across every
        ' product found for the code.
        For Each item In (From i In lstInd Group By i.codigo Into Group).ToList()
            Dim sumaCant As Integer = item.Group.Sum(Function(x) x.cantidad)
            Dim lstCodigoBarra As New List(Of String)
            lstCodigoBarra.Add(item.codigo)
            ' The order code is used as the barcode to find matching products.
            Dim prods As List(Of producto) = producto.FillListByCodBar(item.codigo, ClsVariablesSesion.Instancia.getConn)
            ' When no product exists, one is created inside its own transaction. Even when the
            ' creation succeeds, this code gets no withdrawal line in this call.
            If prods Is Nothing OrElse Not prods.Any Then
                'crear producto
                IniciarTrn()
                Try
                    Dim prodNuevo As New producto
                    With prodNuevo
                        .descripcion = item.Group.First.desc_alias
                        .detalles = ""
                        ' The new product is flagged as not stock-tracked.
                        .es_producto_stk = False
                        ' Creation needs both defaults: a zero brand or category rolls back the
                        ' transaction and skips the code entirely.
                        If Not String.IsNullOrWhiteSpace(idMarcaDft) AndAlso idMarcaDft <> 0 Then
                            .marca = _marca.descripcion
                            If Not String.IsNullOrWhiteSpace(idRubDft) AndAlso idRubDft <> 0 Then
                                .rubro_id = _rubro.id
                            Else
                                Me.gettrn.Rollback()
                                Continue For
                            End If
                        Else
                            Me.gettrn.Rollback()
                            Continue For

                        End If
                        .cod_bar = item.Group.First.codigo
                        .marca_id = _marca.id
                        .MarKa = Nothing
                        .magnitud = ""
                        .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End With
                    Me.gettrn.Commit()
                Catch ex As Exception
                    ' Any failure while inserting rolls the transaction back and rethrows, so the
                    ' whole search stops.
                    Me.gettrn.Rollback()
                    Throw
                End Try
            Else
                ' Stock is taken from the children of each found product, sorted so the child with
                ' the most stock is tried first.
                Dim lstProdsConHijos As New List(Of producto)
                For Each prod In prods
                    lstProdsConHijos = producto.FillListByPadreProducto(prod.id, ClsVariablesSesion.Instancia.getConn)
                    ' Reset for each found product. It turns False only after the first child
                    ' covers the demand, and then later children of the same product are skipped.
                    laprimera = True
                    If lstProdsConHijos IsNot Nothing Then
                        For Each p In lstProdsConHijos.OrderByDescending(Function(x) x.vCantidadEnStock).ToList()
                            'obtener stock de ese producto
                            If sumaCant > 0 Then
                                If laprimera Then
                                    ' probar que este producto tiene stock agrupado by producto
                                    'para eso tomo el producto id y el dep_id, asi siempre encuentra un producto, incl. si es composicion (SOLO LOS PADRES)
                                    Dim lstStock = getStockPCAgrupado(p.id, idDepSelecc)
                                    ' tieneStock is True when the grouped stock is below the
                                    ' demand. When stock covers the demand, rows are taken in
                                    ' order up to the demand and later children are skipped. When it
                                    ' falls short, rows are taken in order until the demand is
                                    ' used up.
                                    Dim tieneStock As Boolean = lstStock.Sum(Function(x) x.cantidad) < sumaCant
                                    If Not tieneStock Then
                                        'si no la tiene se cargan todos los que esten en el depósito seleccionado (normalmente seria el único pero por las dudas...)
                                        For Each psk In lstStock
                                            ' Example with demand 7 and stock rows of 5 and 4:
                                            ' their total of 9 is enough, so the first row gives 5
                                            ' and leaves 2, the second is cut to min(4,2)=2, and
                                            ' the demand reaches 0.
                                            If sumaCant > 0 AndAlso psk.cantidad > 0 Then
                                                ' The stock row object itself is reduced before it
                                                ' is wrapped, so the new line carries the capped
                                                ' quantity.
                                                psk.cantidad = Math.Min(psk.cantidad, sumaCant)
                                                lstResult.Add(New npProductoExistencia(psk))
                                                sumaCant -= psk.cantidad
                                                laprimera = False
                                            End If
                                        Next
                                    Else
                                        For Each psk In lstStock
                                            If sumaCant > 0 Then
                                                ' A row with no stock takes the whole remaining
                                                ' demand, so a line is created even when nothing is
                                                ' on hand. With demand 7 and rows of 3 and 0, the
                                                ' lines get 3 and 4. Positive rows are taken whole,
                                                ' since together they fall short.
                                                If psk.cantidad <= 0 Then psk.cantidad = sumaCant
                                                lstResult.Add(New npProductoExistencia(psk))
                                                sumaCant -= psk.cantidad
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Reached once an earlier child has covered the demand; the
                                    ' remaining children add nothing.
                                    Continue For
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' Every line, including those kept from the earlier list, is marked as coming from an
        ' order; ModificarCantidad only counts lines with this mark.
        For Each pe In lstResult
            pe.esIndicacion = 1
        Next
        lstPERetiros = lstResult

    End Sub

    ''' <summary>
    ''' Returns the stock rows of one product in one warehouse. The last filter argument passes the
    ''' negation of the allow-sale-without-stock setting; the other arguments are passed as they
    ''' stand.
    ''' </summary>
    Private Function getStockPCAgrupado(prodId As Integer, depId As Integer) As List(Of producto_cantidad)
        Dim lst As New List(Of producto_cantidad)
        Dim listProductos As New List(Of Integer)
        listProductos.Add(prodId)
        lst = producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, True, depId, True, False, "", listProductos, "", 0, Nothing, Not cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK)
        Return lst
    End Function

    ''' <summary>
    ''' Orders are merged by alias, not by code. Two sectors ordering 2 and 5 of one alias give a
    ''' single row with cantidad 7, and the other fields come from the first order. The merged
    ''' orders stay reachable through the row's lstIndicaciones.
    ''' </summary>
    Function getSourceIndicaciones() As BindingList(Of indicaciones)
        Dim AgrPorProductos = From l In lstIndicaciones Group By producto = l.desc_alias Into Group

        Dim agrup = (From p In AgrPorProductos Select New indicaciones With {
                                            .seleccionada = p.Group.First.seleccionada,
                                            .idSector = p.Group.First.idSector,
                                            .cantidad = p.Group.Sum(Function(x) x.cantidad),
                                            .tipo_unidad = p.Group.First.tipo_unidad,
                                             .descripcion = p.Group.First.descripcion,
                                             .codigo = p.Group.First.codigo,
                                             .desc_alias = p.Group.First.desc_alias,
                                             .stock = p.Group.Sum(Function(x) x.stock),
                                             .producto = p.Group.First.producto,
                                             .lstIndicaciones = p.Group.ToList()
                                             }).ToList()

        ' Sorting by alias after sorting by code is stable, so rows come out by alias, with equal
        ' aliases ordered by code.
        Dim lst = (From p In agrup Order By p.codigo).ToList()
        Dim lstRes As List(Of indicaciones) = (From l In lst Order By l.desc_alias).ToList()
        ' The grid rows are new objects, so editing their totals does not change lstIndicaciones.
        Return New BindingList(Of indicaciones)(lstRes)
    End Function
    ''' <summary>
    ''' Only selected lines are listed, by description and then by vIdWeb for equal descriptions.
    ''' The line objects are the same ones held in lstPERetiros, so edits made through the grid
    ''' change them.
    ''' </summary>
    Function getSourceRetiros() As BindingList(Of npProductoExistencia)
        Dim lst = lstPERetiros.FindAll(Function(p) p.seleccionada)
        Dim lstRes As List(Of npProductoExistencia) = lst.OrderBy(Function(x) x.vIdWeb).ToList.OrderBy(Function(x) x.vDescripcion).ToList()
        Return New BindingList(Of npProductoExistencia)(lstRes)
    End Function

    ''' <summary>
    ''' With no orders loaded nothing is queried, and lstSectores keeps whatever it held before.
    ''' </summary>
    Sub CargarComboSector()
        Dim lstSectores = (From i In lstTodasIndicaciones Select i.idSector).Distinct.Distinct.ToList()
        If lstSectores.Any Then
            Dim coma As String = ","
            ' Builds one placeholder per sector so the values are bound as parameters. Three
            ' sectors give "@sector0,@sector1,@sector2".
            Dim ids = String.Join(coma, (From idx In Enumerable.Range(0, lstSectores.Count) Select String.Format("@sector{0}", idx)))
            Dim sqlQuery As String = $"SELECT * FROM imSectores imS WHERE Valor IN ({ids})"
            Using Connection As New SqlClient.SqlConnection(connectionString)
                Connection.Open()
                Dim Command As New SqlClient.SqlCommand(sqlQuery, Connection)
                For idx As Integer = 0 To lstSectores.Count - 1
                    Command.Parameters.AddWithValue("@sector" & idx, lstSectores(idx))
                Next
                Dim Adapter As New SqlClient.SqlDataAdapter(Command)
                Dim _table = New DataTable()
                Adapter.Fill(_table)
                Dim lst As New List(Of imSectores)
                ' A NULL in any of these columns makes CStr throw and aborts the load.
                lst = (From r In _table.Rows Select New imSectores With {
                                                         .Valor = CStr(r("Valor")),
                                                         .ValorServicio = CStr(r("ValorServicio")),
                                                         .Descripcion = CStr(r("Descripcion")),
                                                         .ProtocoloN = CStr(r("ProtocoloN")),
                                                         .AmbInt = CStr(r("AmbInt"))
                 }).ToList()
                ' Each sector is labelled with the total ordered quantity for it; a sector with
                ' orders of 4 and 8 reads as its description followed by "(12 medicamentos)".
                For Each sect In lst
                    Dim lstIndPorSect = lstTodasIndicaciones.FindAll(Function(x) x.idSector = sect.Valor)
                    Dim cantTot = lstIndPorSect.Sum(Function(x) x.cantidad)

                    sect.cantIndicada = cantTot
                    sect.DescripcionCantidad = sect.Descripcion & " (" & sect.cantIndicada & " medicamentos)"

                Next
                ' Clients in the EXPEDICION category are offered as extra destinations, but only
                ' when no order sector already has their nombre or apellido as its Valor. These
                ' entries get no order count.
                Dim categ = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                If (categ IsNot Nothing AndAlso categ.id <> 0) Then
                    Dim lstClientes As New List(Of cliente)
                    lstClientes = cliente.FillListByCategoria(ClsVariablesSesion.Instancia.getConn, categ.id, False, Nothing)
                    If lstClientes IsNot Nothing AndAlso lstClientes.Any Then

                        Dim lstRes As New List(Of imSectores)
                        For Each cli In lstClientes
                            If Not lst.Exists(Function(x) x.Valor = cli.nombre Or x.Valor = cli.apellido) Then
                                lstRes.Add(New imSectores With {
                                               .Valor = If(Not String.IsNullOrWhiteSpace(cli.apellido), cli.apellido, cli.nombre),  'se sigue manejando con los apellidos, pero en realidad es razon social, asi que si esta vacio apellido, toma el Nombre
                                               .ValorServicio = "",
                                               .Descripcion = "",
                                               .DescripcionCantidad = cli.ApeyNom,
                                               .ProtocoloN = "",
                                               .AmbInt = ""})
                            End If
                        Next
                        lst.AddRange(lstRes)
                    End If

                End If
                ' Replaced only on this path, after the query succeeds.
                Me.lstSectores = lst
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Limits the new quantity for the current line by both the remaining order demand and the
    ''' stock in the first warehouse whose sector type contains "VENTA". First throws when no such
    ''' warehouse exists.
    ''' </summary>
    Sub ModificarCantidad()
        If ProductoExistencia IsNot Nothing Then
            Dim lstDeposito = ClsEnumerados.Instancia.lst_DepositoSucursal
            Dim lstDepVta = lstDeposito.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))
            Dim lstStockProd As List(Of producto_cantidad) = getStockPCAgrupado(ProductoExistencia.Producto.id, lstDepVta.First.id)
            Dim sumaStock As Decimal = lstStockProd.Sum(Function(x) x.cantidad)
            ' A child product is matched to orders through its parent's barcode and a parent
            ' through its own, since orders carry the parent's code.
            Dim lstPEs = lstIndicaciones.FindAll(Function(x) x.codigo = If(ProductoExistencia.Producto.padre_producto_id > 0, ProductoExistencia.Producto.PadreProducto.cod_bar, ProductoExistencia.Producto.cod_bar))
            Dim cantindi As Integer = lstPEs.Sum(Function(x) x.cantidad)
            ' The current line is included when it is selected, and margen removes it again.
            Dim actuales = lstPERetiros.FindAll(Function(x) x.producto_id = ProductoExistencia.producto_id AndAlso x.seleccionada AndAlso x.esIndicacion)
            Dim sumaActuales As Decimal = actuales.Sum(Function(p) p.cantidad)
            Dim margen = sumaActuales - ProductoExistencia.cantidad
            ' margen is the quantity on the other selected lines, so cantMax is the ordered
            ' demand left for this line. For example, an order of 10 with other lines at 3
            ' gives cantMax 7, and stock caps it further.
            Dim cantMax As Integer = cantindi - margen

            ' Stock caps the limit further: with cantMax 7 and a stock of 4, the user may enter at
            ' most 4.
            If cantMax > sumaStock Then
                cantMax = sumaStock
            End If
            'buscar los que tengo indicados y cuál es el menor qeu aparece en los que estan indicados con ese producto con codigo de barras.
            Dim frm = New FrmIngresar("Ingrese la cantidad para el Producto", "Cantidad", ProductoExistencia.cantidad, "I", cantMax, True, False)
            ' On OK the value returned in frm.Tag becomes the line's quantity.
            If (frm.ShowDialog() = DialogResult.OK) Then
                ProductoExistencia.cantidad = frm.Tag
            End If
        End If

    End Sub

    Sub SeleccionarOtro()
        If ProductoExistencia IsNot Nothing Then

            Dim lstDeposito = ClsEnumerados.Instancia.lst_DepositoSucursal
            Dim lstDepVta = lstDeposito.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))

            'agarro los productos relacionados al que está seleccionado y obtengo todo el stock de cada deposito
            ' primero si el que esta seleccionado es el padre....entonces muestro sólo el padre
            Dim mipadre = New producto
            ' Alternatives come only from the parent's children; a product with no parent is
            ' itself used as the parent.
            If ProductoExistencia.Producto.padre_producto_id > 0 Then mipadre = ProductoExistencia.Producto.PadreProducto Else mipadre = ProductoExistencia.Producto

            '3ro. EL PADRE en sí, debe traer TODO SU STOCK, porque lo usa para enternd de Sucursales
            Dim lstStockTotalProd As New List(Of producto_cantidad)
            ' Only the parent's children are searched, each in the first selling warehouse; the
            ' parent's own stock rows are not added.
            For Each hp In mipadre.lst_HijoProducto
                Dim lstStockProd = getStockPCAgrupado(hp.id, lstDepVta.First.id)
                If lstStockProd IsNot Nothing AndAlso lstStockProd.Any Then
                    lstStockTotalProd.AddRange(lstStockProd)
                End If
            Next

            ' Collects the stock rows behind every selected line so their amounts can be
            ' subtracted from what is offered.
            Dim lstPesTildados As New List(Of producto_cantidad)
            For Each peSel In lstPERetiros.FindAll(Function(pe) pe.seleccionada)
                lstPesTildados.Add(peSel.ProductoCantidad)
            Next

            'restarle las cantidades de lo que ya esta por retirar
            If lstStockTotalProd.Count > 0 AndAlso lstPesTildados IsNot Nothing Then
                ' Any stock row already picked by a selected line, with the same product and
                ' warehouse, is reduced by the picked amount and dropped when nothing is left.
                ' This includes the current line's own row when it is selected.
                For Each s In lstPesTildados
                    ' A stock row is matched on both product and warehouse; only the first
                    ' matching row is reduced.
                    Dim st = lstStockTotalProd.Find(Function(x) x.producto_id = s.producto_id And x.deposito_id = s.deposito_id)
                    If st IsNot Nothing Then
                        '4to. Satisfecha la demanda, descontarle a lo total disponible de ese Producto ese consumo
                        st.cantidad -= s.cantidad
                        ' With stock 5 and 5 already picked the row drops out, so fully used rows
                        ' are never offered.
                        If st.cantidad <= 0 Then lstStockTotalProd.Remove(st)
                    End If
                Next
            End If

            If lstStockTotalProd.Any Then
                ' Each grid row keeps the stock row in pc_model next to the shown quantity,
                ' barcode and description.
                Dim lstFinal = (From pc In lstStockTotalProd Select New With {.cantidad = pc.cantidad, .cod_bar = pc.v_cod_bar, .producto = pc.vProductoDescripcion, .pc_model = pc}).ToList
                Dim frm = New FrmGrillaConBuscador(lstFinal, "Productos encontrados", False, False)
                ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                If (frm.ShowDialog() = DialogResult.OK) Then
                    Dim nuevaPe As New npProductoExistencia
                    ' The new line is built from what the grid returns in frm.Tag. Its quantity is
                    ' capped at the current line's quantity, so a swap never raises it: 5 wanted
                    ' from a row of 8 stays 5, while a row of 3 gives 3.
                    nuevaPe = New npProductoExistencia(frm.Tag)
                    If nuevaPe.cantidad > Me.ProductoExistencia.cantidad Then nuevaPe.cantidad = Me.ProductoExistencia.cantidad
                    ' The current line is rewritten in place rather than replaced, so its position
                    ' and order mark in lstPERetiros are kept.
                    With ProductoExistencia
                        .cantidad = nuevaPe.cantidad
                        .deposito_id = nuevaPe.deposito_id
                        .Deposito = nuevaPe.Deposito
                        .producto_id = nuevaPe.producto_id
                        .Producto = nuevaPe.Producto
                        .ProductoCantidad = nuevaPe.ProductoCantidad
                        .seleccionada = True
                    End With
                End If
            Else
                ' Shown when no child has stock left after subtracting the selected lines.
                MessageBox.Show("No se encontraron otros Productos en Stock", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub


    Sub CargarYPersistirFactura(sectorCliente As imSectores, observ As String)
        ' Factura is reset first, so when no line is selected it stays an empty invoice and
        ' nothing is persisted.
        Me.Factura = New factura
        Dim lstPesTildados = lstPERetiros.Exists(Function(x) x.seleccionada)
        If lstPesTildados Then
            Dim oCtrlFV As New ClsFacturaVta
            oCtrlFV.Factura = Nothing
            With oCtrlFV.Factura
                .EstadoFila = "N"

                ' The first point of sale of the branch not marked as removed is used, and billing
                ' stops with an exception when there is none.
                Dim ptovta = ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.Find(Function(x) Not x.v_Baja)
                If ptovta Is Nothing Then Throw New Exception("No está configurado un Pto. Vta. para la Sucursal.")
                .conciliado = ptovta.conciliado
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .fecha = ClsVariablesSesion.Instancia.FechaHoy
                ' The destination reads as the sector value and its description, separated by a
                ' space.
                .vSectorDestino = sectorCliente.Valor & " " & sectorCliente.Descripcion
                .observacion = observ.Trim()


                Dim categ = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                'check cliente: existe un cliente con categoria de expedicion, que lleve este sector en su razon social 
                Dim clienteSector As entidad = entidad.FillByApeyNom(sectorCliente.Valor, If(categ Is Nothing, 0, categ.id))
                ' With no match, a client is created with the sector value as apellido, the
                ' description as nombre and consumer-final VAT. It takes the first profession and
                ' occupation listed, and only its new id and VAT condition are copied into
                ' clienteSector.
                If (clienteSector Is Nothing OrElse clienteSector.id = 0) Then
                    clienteSector = New entidad
                    Dim cli As New cliente
                    With cli
                        .apellido = sectorCliente.Valor
                        .nombre = sectorCliente.Descripcion
                        .iva = "CONSUMIDOR FINAL"
                        clienteSector.iva = .iva
                        .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        .profesion_id = ClsEnumerados.Instancia.Profesiones().First().id
                        .ocupacion_id = ClsEnumerados.Instancia.Ocupaciones.First().id
                        clienteSector.id = .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                        Dim CategEXP = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                        If (CategEXP IsNot Nothing AndAlso CategEXP.id <> 0) Then
                            Dim clienteCat As New cliente_cliente_cat With {.cliente_categoria_id = CategEXP.id, .EstadoFila = "N"}
                            ' Existing category links are marked for deletion and the EXPEDICION
                            ' link is added as new. The loop below inserts new links and deletes
                            ' marked ones, so the client ends with this single category.
                            For Each itemClienteCat In .lst_ClienteClienteCat
                                itemClienteCat.EstadoFila = "D"
                            Next
                            .lst_ClienteClienteCat.Add(clienteCat)
                            'validar que tenga siempre clientes_cliente_cat

                            For Each itemClienteCat In .lst_ClienteClienteCat
                                If itemClienteCat.EstadoFila = "N" Then
                                    itemClienteCat.entidad_id = .entidad_id
                                    itemClienteCat.Insert(getConn, gettrn)
                                ElseIf itemClienteCat.EstadoFila = "D" Then
                                    itemClienteCat.Delete(getConn, gettrn)
                                End If
                            Next
                        End If
                    End With

                End If
                .Entidad = clienteSector
                .entidad_id = clienteSector.id

                ' A reconciled invoice takes the first type returned for the company and client
                ' VAT conditions and keeps its current type when none is returned. An unreconciled
                ' one is always "B".
                Dim tipoComp As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, clienteSector.iva, False, ptovta.vEsImpresoraFiscal, True, True).FirstOrDefault()
                If .conciliado AndAlso tipoComp IsNot Nothing Then
                    .tipo = tipoComp
                ElseIf Not .conciliado Then
                    .tipo = "B"
                End If
                .tipo_factura = "VENTA"
                .pto_vta_id = ptovta.id
                .Pto_vta = ptovta


                Dim it As New ClsVentaAgilProdCant
                it.Factura = oCtrlFV.Factura
                With ptovta
                    ' The fiscal printer is checked only for a fiscal point of sale with a linked
                    ' fiscal record. On the EPSON_TICKET path it is initialized only when the
                    ' printer is detected.
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        Select Case .PtoVtaFiscal.marca
                            Case "EPSON_TICKET"
                                Dim oFiscalEPSON = New ClsFiscalEPSONTICKET(ptovta)
                                If oFiscalEPSON.ControlarSiTieneFiscal Then
                                    oFiscalEPSON.InicializarFinalizar(False)
                                End If
                            Case Else
                                If it.iFiscal Is Nothing Then it.iFiscal = New ClsFiscal()
                                If Not it.iFiscal.ControlarSiTieneFiscal(ptovta.PtoVtaFiscal) Then
                                End If
                        End Select
                    End If
                End With
                ' Depends on .tipo, so the type must be set before the number prefix is requested.
                .nro_factura = it.GetPrefijoNroFactura(.tipo, ptovta)
                oCtrlFV.Factura.lst_FacturaLinea.Clear()

                ' One invoice line is added per selected withdrawal line, priced at the product's
                ' sale price, with its warehouse and quantity.
                For Each pe In lstPERetiros.FindAll(Function(x) x.seleccionada)
                    oCtrlFV.FacturaLinea = Nothing
                    With oCtrlFV.FacturaLinea
                        .Factura = oCtrlFV.Factura
                        .EstadoFila = "N"
                        .producto_id = pe.producto_id
                        .Producto = pe.Producto
                        .ProductoCantidad = pe.ProductoCantidad
                        .deposito_id = pe.deposito_id
                        .cantidad = pe.cantidad
                        .descripcion = pe.Producto.descripcion
                        .precio = pe.Producto.vPrecioVta
                        .cod_bar = pe.Producto.v_CodigoBarra
                        .moneda_id = 1
                        ' VAT is set only on reconciled invoices. It is the product's rate for the
                        ' current company, or the numeric default when the product has no id.
                        If oCtrlFV.Factura.conciliado Then
                            Dim ivaHelper As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            ' busco el iva del producto
                            If pe.Producto.id > 0 Then
                                .iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, DateTime.MinValue, 0, 0)
                                .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                            Else
                                If IsNumeric(ivaHelper) Then .iva = ivaHelper
                            End If
                            Dim TieneRecargo_ByIVA0 As Boolean = False
                            'ajusto si tiene iva 0 o si tiene recargo_iva 
                            If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then
                                TieneRecargo_ByIVA0 = True
                            End If
                            If .trabajo_precio_id > 0 Then TieneRecargo_ByIVA0 = True
                            If TieneRecargo_ByIVA0 Then
                                If IsNumeric(ivaHelper) Then 'asigno siemre el iva pq nunca puede ser modificado por trabajo_precio/factura_linea
                                    .iva = ivaHelper
                                    .vTipoIvaAdic = "G"

                                Else
                                    .vTipoIvaAdic = ivaHelper

                                End If
                            End If
                        End If
                    End With
                    oCtrlFV.Factura.lst_FacturaLinea.Add(oCtrlFV.FacturaLinea)
                Next

                .lst_Pago.Clear()
                Dim p As New pago
                With p
                    ' The single payment covers the full invoice total, so it must be built after
                    ' all lines are added.
                    .importe = oCtrlFV.Factura.vTotalFacturaAFecha
                    ' Obtener las formas de pago activas

                    Dim lstFormas_Pago As New List(Of forma_pago)
                    ' Only payment methods enabled for this branch and applicable to clients are
                    ' used, case-insensitively. Billing stops with an exception when none of them
                    ' is of type EFECTIVO.
                    lstFormas_Pago = (From f In ClsEnumerados.Instancia.Formas_Pago Where (f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)) And f.aplicable.ToLower.Contains("cliente") Order By f.orden).ToList
                    Dim formaPagoEFEC As forma_pago = Nothing
                    If lstFormas_Pago.Any Then
                        formaPagoEFEC = lstFormas_Pago.Find(Function(x) x.tipo = "EFECTIVO")
                    End If
                    If formaPagoEFEC IsNot Nothing Then
                        .forma_pago_id = formaPagoEFEC.id
                    Else
                        Throw New Exception("No está configurada la forma de pago de tipo EFECTIVO")
                    End If
                End With
                .lst_Pago.Add(p)
            End With

            ' The invoice is persisted first and then sent to fiscal or electronic issuing.
            oCtrlFV.PersistirFacturaVentaCantidad(False, True)

            oCtrlFV.EnviarFacturaFiscalOElectronica(True, "")
            ' Factura takes what CloneAll returns, and ImprimirReporteComprobante later prints by
            ' its id.
            Me.Factura = oCtrlFV.Factura.CloneAll
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the parameter is "1"; otherwise exito stays True and nothing is written. The
    ''' value overwrites cantidadEntregada on every matching order row for that date, sector and
    ''' code rather than adding to it.
    ''' </summary>
    Sub ActualizarCantidadEntregada(ByRef exito As Boolean, sector As imSectores, fecha As Date, cantEntregada As Integer, codProducto As Integer)
        Dim configValor = parametro.GetValor("ACTUALIZAR INDICACIONES SQL SERVER", "0", "0=no 1=si Actualiza las cantidades entregadas en el sql server", ClsEnumerados.Acceso.Configuracion, "SQLSERVER")
        exito = True
        If configValor = "1" Then
            Dim sqlQuery As String = "UPDATE imInterIndMedicas
                      SET cantidadEntregada = @CantidadEntregada
                      FROM imInterIndMedicas im
                      JOIN imInterTipoIndicacion ti on ti.Valor=im.TipoIndicacion
                      JOIN imVademecum v on v.Troquel=im.Codigo
                      WHERE ti.Tipo='M' AND im.ParaFechaEntrega=@fecha AND im.IdSector=@sector
                            AND Codigo = @CodigoProducto"
            ' Any failure, including a connection error, is swallowed and reported only through
            ' exito set to False.
            Try
                Using Connection As New SqlClient.SqlConnection(connectionString)
                    Dim Command As New SqlClient.SqlCommand(sqlQuery, Connection)
                    Command.Parameters.Add("@fecha", SqlDbType.DateTime).Value = fecha
                    Command.Parameters.Add("@sector", SqlDbType.VarChar).Value = sector.Valor
                    Command.Parameters.Add("@CodigoProducto", SqlDbType.VarChar).Value = codProducto
                    Command.Parameters.Add("@CantidadEntregada", SqlDbType.VarChar).Value = cantEntregada
                    Connection.Open()
                    Command.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                exito = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Prints from a fresh load of the stored invoice by the id of Factura, so the printout shows
    ''' what was saved; this needs CargarYPersistirFactura to have saved an invoice first.
    ''' </summary>
    Sub ImprimirReporteComprobante(enviarPorMail As Boolean,
                                          ConsultarSiEstaSeguro As Boolean,
                                          cargarFirma As Boolean,
                                          reimprimiendo As Boolean,
                                          Optional mensajesPorConsola As Boolean = False,
                                          Optional permitirSeleccionarMailDest As Boolean = True,
                                          Optional ByRef msjError As String = "",
                                          Optional pedirObser As Boolean = True)
        Dim CtrlFV As New ClsFacturaVta

        CtrlFV.Factura = New modEntities.factura()
        CtrlFV.Factura.FillByfactura(Me.Factura.id, ClsVariablesSesion.Instancia.getConn)

        ' The loaded line list is set to Nothing before the report call.
        CtrlFV.Factura.lst_FacturaLinea = Nothing
        CtrlFV.ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, cargarFirma, reimprimiendo, mensajesPorConsola, permitirSeleccionarMailDest, msjError, pedirObser, "")

    End Sub
End Class
