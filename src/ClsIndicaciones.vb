' Loads medication indications due on a date from a separate SQL Server database and matches them
' to local products and stock. It then lets the user adjust or swap the stock lines proposed for
' pickup and issues one sale invoice for the receiving sector. BuscarIndicaciones fills
' lstTodasIndicaciones, which CargarComboSector turns into lstSectores. The caller then sets
' lstIndicaciones, and BuscarStockParaRetiro uses it to fill lstPERetiros. ModificarCantidad and
' SeleccionarOtro edit the line held in ProductoExistencia, and CargarYPersistirFactura stores the
' invoice in Factura for ImprimirReporteComprobante to print. Option Compare Text makes VB string
' comparisons with = and <> case-insensitive throughout the class.
Option Compare Text
Imports modEntities
Imports modFiscal
Imports modFunciones
Imports modStock
Imports modEstilos
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class ClsIndicaciones
    Inherits ClsMain
    ''' <summary>
    ''' The server address, user and password come from stored parameters and are read once per
    ''' instance, when its field initializers run.
    ''' </summary>
    Private IpServer = parametro.GetValor("IP SERVIDOR SQLSERVER", "192.168.0.36", "Direccion ip del servidor SQLSERVER")
    Private Usuario = parametro.GetValor("USUARIO SQLSERVER", "usuario_sql", "Usuario del servidor SQLSERVER")
    Private Clave = parametro.GetValor("CLAVE SQLSERVER", "<CLAVE>", "Clave del servidor SQLSERVER")

    ''' <summary>
    ''' Initializers run in declaration order, so the three parameter fields are already set here.
    ''' The string points at the iSource catalog and is used by the three methods that query SQL
    ''' Server directly.
    ''' </summary>
    Private connectionString As String = String.Format("Data Source={0};Initial Catalog=iSource;Persist Security Info=True;User ID={1};Password={2}", IpServer, Usuario, Clave)

    Private _Indicaciones As indicaciones
    ''' <summary>
    ''' Like the other properties below, the getter creates an empty object on first read, and again
    ''' after the property is set to Nothing, so reading it never yields Nothing.
    ''' </summary>
    Public Property Indicaciones As indicaciones
        Get
            If _Indicaciones Is Nothing Then
                _Indicaciones = New indicaciones
            End If
            Return _Indicaciones
        End Get
        Set(value As indicaciones)
            _Indicaciones = value
        End Set
    End Property
    Private _ProductoExistencia As npProductoExistencia
    Public Property ProductoExistencia As npProductoExistencia
        Get
            If _ProductoExistencia Is Nothing Then
                _ProductoExistencia = New npProductoExistencia
            End If
            Return _ProductoExistencia
        End Get
        Set(value As npProductoExistencia)
            _ProductoExistencia = value
        End Set
    End Property
    Private _Factura As factura
    Public Property Factura As factura
        Get
            If _Factura Is Nothing Then
                _Factura = New factura
            End If
            Return _Factura
        End Get
        Set(value As factura)
            _Factura = value
        End Set
    End Property
    Private _lstTodasIndicaciones As List(Of indicaciones)
    ''' <summary>
    ''' Holds every indication for the last searched date, for all sectors, with positive quantity.
    ''' BuscarIndicaciones replaces it and CargarComboSector reads it.
    ''' </summary>
    Public Property lstTodasIndicaciones As List(Of indicaciones)
        Get
            If _lstTodasIndicaciones Is Nothing Then
                _lstTodasIndicaciones = New List(Of indicaciones)
            End If
            Return _lstTodasIndicaciones
        End Get
        Set(value As List(Of indicaciones))
            _lstTodasIndicaciones = value
        End Set
    End Property

    Private _lstIndicaciones As List(Of indicaciones)
    ''' <summary>
    ''' Not filled in this class. BuscarStockParaRetiro, getSourceIndicaciones and ModificarCantidad
    ''' read it as the indications the user is working with.
    ''' </summary>
    Public Property lstIndicaciones As List(Of indicaciones)
        Get
            If _lstIndicaciones Is Nothing Then
                _lstIndicaciones = New List(Of indicaciones)
            End If
            Return _lstIndicaciones
        End Get
        Set(value As List(Of indicaciones))
            _lstIndicaciones = value
        End Set
    End Property
    Private _lstPERetiros As List(Of npProductoExistencia)
    ''' <summary>
    ''' Holds the stock lines proposed for pickup. Lines whose seleccionada flag is set are the ones
    ''' offered for review and turned into invoice lines.
    ''' </summary>
    Public Property lstPERetiros As List(Of npProductoExistencia)
        Get
            If _lstPERetiros Is Nothing Then
                _lstPERetiros = New List(Of npProductoExistencia)
            End If
            Return _lstPERetiros
        End Get
        Set(value As List(Of npProductoExistencia))
            _lstPERetiros = value
        End Set
    End Property
    Private _lstSectores As List(Of imSectores)
    ''' <summary>
    ''' Holds the sector rows built by CargarComboSector, with a quantity label for each.
    ''' </summary>
    Public Property lstSectores As List(Of imSectores)
        Get
            If _lstSectores Is Nothing Then
                _lstSectores = New List(Of imSectores)
            End If
            Return _lstSectores
        End Get
        Set(value As List(Of imSectores))
            _lstSectores = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the pending indications for one delivery date into lstTodasIndicaciones, replacing
    ''' what was there.
    ''' </summary>
    Public Sub BuscarIndicaciones(fecha As Date)
        ' Rows qualify only if their indication type maps to 'M', they are due on @fecha and their
        ' delivered quantity is still below the ordered one. The inner join drops indications
        ' whose code has no matching troquel in imVademecum.
        Dim consulta As String = "SELECT im.IdSector,im.Cantidad,im.CantidadIndicada,im.TipoUnidad,v.Nombre,v.Alias,im.Codigo FROM imInterIndMedicas im
                    JOIN imInterTipoIndicacion ti ON ti.Valor=im.TipoIndicacion
                    JOIN imVademecum v ON v.Troquel=im.Codigo
                    WHERE ti.Tipo='M' AND im.ParaFechaEntrega=@fecha AND im.cantidadEntregada < im.cantidad"

        ' The Using block closes the connection even when the fill throws.
        Using conexion As New SqlConnection(connectionString)
            conexion.Open()
            Dim comando As New SqlCommand(consulta, conexion)
            comando.Parameters.Add("@fecha", SqlDbType.DateTime).Value = fecha

            Dim adaptador As New SqlDataAdapter(comando)
            Dim dt As New DataTable()
            adaptador.Fill(dt)
            Dim listaE = New List(Of indicaciones)

            ' Each row is read with late-bound column access, and only the mapped columns reach
            ' the objects.
            listaE = dt.Rows.Cast(Of Object)().Select(Function(r) New indicaciones With {
                    .idSector = r("IdSector"),
                    .cantidad = r("Cantidad"),
                    .tipo_unidad = r("TipoUnidad"),
                    .descripcion = r("Nombre"),
                    .codigo = r("Codigo"),
                    .desc_alias = r("Alias")
                    }).ToList()
            ' Rows with zero or negative quantity are discarded before the list is replaced.
            lstTodasIndicaciones = listaE.FindAll(Function(x) x.cantidad > 0).ToList
        End Using

    End Sub

    ''' <summary>
    ''' For each product code in the indications, finds the local product by barcode and pulls stock
    ''' lines from depot idDepSelecc until the summed indicated quantity is covered. A code with no
    ''' local product instead gets a new product built from the default brand and rubro. When
    ''' lstIndABuscar has items, only those codes are recomputed and the existing lines for other
    ''' codes are kept.
    ''' </summary>
    Public Sub BuscarStockParaRetiro(idDepSelecc As Integer, Optional lstIndABuscar As List(Of indicaciones) = Nothing)

        Dim lstPE = New List(Of npProductoExistencia)

        Dim lstIndicAuxEnSQL = New List(Of indicaciones)
        If lstIndABuscar IsNot Nothing AndAlso lstIndABuscar.Any() Then
            lstIndicAuxEnSQL = lstIndABuscar
            ' Existing lines are kept when their vIdWeb matches none of the requested codes, so
            ' lines for the requested codes are rebuilt from scratch.
            lstPE = lstPERetiros.FindAll(Function(pe) Not lstIndicAuxEnSQL.Exists(Function(x) x.codigo = pe.vIdWeb))
        Else
            ' With no subset given, lstPE starts empty, so every earlier proposed line is
            ' discarded.
            lstIndicAuxEnSQL = lstIndicaciones
        End If

        ' The default brand and rubro are loaded only when their configured id is non-blank and
        ' non-zero. They are used only to create missing products.
        Dim idMarcaDefectoProdExistentes = cfg_Configuracion.Param_IMPORTAR_PRODUCTO_MARCA_DEFECTO
        Dim marcaDefaultProdExistentes = New marca
        Dim idRubroDefectoProdExistentes = cfg_Configuracion.Param_IMPORTAR_PRODUCTO_RUBRO_DEFECTO
        Dim rubroDefaultProdExistentes = New rubro
        If Not String.IsNullOrWhiteSpace(idMarcaDefectoProdExistentes) AndAlso idMarcaDefectoProdExistentes <> 0 Then marcaDefaultProdExistentes.FillByMarca(idMarcaDefectoProdExistentes, ClsVariablesSesion.Instancia.getConn)
        If Not String.IsNullOrWhiteSpace(idRubroDefectoProdExistentes) AndAlso idRubroDefectoProdExistentes <> 0 Then rubroDefaultProdExistentes.FillByrubro(idRubroDefectoProdExistentes, ClsVariablesSesion.Instancia.getConn)

        ' Grouping by code merges the same medication ordered by several sectors into one
        ' requirement. For example, indications of 3 and 2 for one code give cantIndicGrupo 5.
        Dim lstIndicAgrupadosPorProducto = lstIndicAuxEnSQL.GroupBy(Function(i) i.codigo, Function(codigo, a) New With {
              .codigo = codigo,
              .Group = a
        }).ToList

        For Each g In lstIndicAgrupadosPorProducto
            Dim cantIndicGrupo = g.Group.Sum(Function(x) x.cantidad)
            Dim listProdsConMismoCodBarS = New List(Of String)
            listProdsConMismoCodBarS.Add(g.codigo)

            ' A lookup that returns Nothing or an empty list is treated the same way, as a product
            ' not yet in the local catalog.
            Dim prodExistente = producto.FillListByCodBar(g.codigo, ClsVariablesSesion.Instancia.getConn)
            If prodExistente Is Nothing OrElse Not prodExistente.Any Then

                ' Each new product gets its own transaction. A missing default brand or rubro
                ' rolls it back and skips the code.
                IniciarTrn()
                Try
                    Dim nuevoProdAGuardar = New producto
                    nuevoProdAGuardar.descripcion = g.Group.First.desc_alias
                    nuevoProdAGuardar.detalles = ""
                    nuevoProdAGuardar.es_producto_stk = False
                    If String.IsNullOrWhiteSpace(idMarcaDefectoProdExistentes) OrElse idMarcaDefectoProdExistentes = 0 Then
                        gettrn.Rollback()
                        Continue For
                    Else
                        nuevoProdAGuardar.marca = marcaDefaultProdExistentes.descripcion
                        If String.IsNullOrWhiteSpace(idRubroDefectoProdExistentes) OrElse idRubroDefectoProdExistentes = 0 Then
                            gettrn.Rollback()
                            Continue For
                        Else
                            nuevoProdAGuardar.rubro_id = rubroDefaultProdExistentes.id
                            nuevoProdAGuardar.cod_bar = g.Group.First.codigo
                            nuevoProdAGuardar.marca_id = marcaDefaultProdExistentes.id
                            nuevoProdAGuardar.MarKa = Nothing
                            nuevoProdAGuardar.magnitud = ""
                            nuevoProdAGuardar.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            nuevoProdAGuardar = Nothing
                        End If
                    End If
                    gettrn.Commit()
                Catch ex As Exception
                    ' Any failure while saving rolls back the transaction and skips the code
                    ' without reporting it.
                    gettrn.Rollback()
                End Try

                ' A newly created product has no stock yet, so the code gets no proposed lines on
                ' this pass.
                Continue For
            End If

            Dim lstHijosProductoToConsider = New List(Of producto)
            ' Several products can share one barcode. cantIndicGrupo is shared among them, so a
            ' later product only supplies what the earlier ones left uncovered.
            For Each pe In prodExistente
                lstHijosProductoToConsider = producto.FillListByPadreProducto(pe.id, ClsVariablesSesion.Instancia.getConn)

                Dim cont As Boolean = True
                If lstHijosProductoToConsider IsNot Nothing Then
                    ' Variants are tried from most stock to least, so the variant most likely to
                    ' cover the whole requirement comes first.
                    For Each h In lstHijosProductoToConsider.OrderByDescending(Function(x) x.vCantidadEnStock).ToList
                        If cantIndicGrupo > 0 Then
                            If cont Then
                                Dim pcAgrupados = getStockPCAgrupado(h.id, idDepSelecc)
                                ' When this variant's stock lines together cover the requirement,
                                ' they are added until the requirement is covered, never above it. cont then
                                ' goes False, so later variants of this product add nothing.
                                If pcAgrupados.Sum(Function(x) x.cantidad) >= cantIndicGrupo Then
                                    For Each pc In pcAgrupados
                                        If cantIndicGrupo > 0 AndAlso pc.cantidad > 0 Then
                                            ' This caps a line at the remaining need. With need 5
                                            ' and lines of 3 and 4, the first adds 3 (need 2) and
                                            ' the second is cut to 2 (need 0). It changes the
                                            ' stock object itself, which the new line then
                                            ' carries.
                                            If pc.cantidad > cantIndicGrupo Then pc.cantidad = cantIndicGrupo
                                            lstPE.Add(New npProductoExistencia(pc))
                                            cantIndicGrupo = cantIndicGrupo - pc.cantidad
                                        End If
                                        cont = False
                                    Next
                                Else
                                    ' When this variant cannot cover the need, its lines are added
                                    ' in order and cont stays True, so the next variant supplies
                                    ' the rest.
                                    For Each pc In pcAgrupados
                                        If cantIndicGrupo > 0 Then
                                            ' A line with zero or negative stock is given the
                                            ' whole remaining need. With need 5, a line of 2 adds
                                            ' 2 (need 3), and a following line of 0 becomes 3 and
                                            ' closes the need.
                                            If pc.cantidad <= 0 Then pc.cantidad = cantIndicGrupo
                                            lstPE.Add(New npProductoExistencia(pc))
                                            cantIndicGrupo = cantIndicGrupo - pc.cantidad
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next

        ' The flag marks these lines as coming from indications, which ModificarCantidad filters
        ' on.
        For Each pe In lstPE
            pe.esIndicacion = True
        Next
        lstPERetiros = lstPE
    End Sub

    ''' <summary>
    ''' Returns the stock lines of a single product in one depot. The last filter argument is the
    ''' negation of the sell-without-stock setting, so what comes back depends on that
    ''' configuration.
    ''' </summary>
    Private Function getStockPCAgrupado(prodId As Integer, depId As Integer) As List(Of producto_cantidad)
        Dim lstPCAgrupados As List(Of producto_cantidad) = New List(Of producto_cantidad)
        Dim lstChildrensProductoId = New List(Of Integer)
        lstChildrensProductoId.Add(prodId)
        Return producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, True, depId, True, False, "", lstChildrensProductoId, "", 0, Nothing, Not cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK)
    End Function

    ''' <summary>
    ''' Builds the display list of indications with one row per desc_alias. Quantity and stock are
    ''' summed over the group, other fields are taken from its first member, and the original
    ''' indications are kept in lstIndicaciones. For example, one alias ordered as 2 and 3 in two
    ''' sectors shows as one row with quantity 5.
    ''' </summary>
    Public Function getSourceIndicaciones() As BindingList(Of indicaciones)
        Dim lstajusteOut As List(Of indicaciones) = lstIndicaciones

        Dim lstAgrupadoVisualizacion = lstajusteOut.GroupBy(Function(l) l.desc_alias, Function(l) l, Function(producto, a) New With {
                          .producto = producto,
                          .Group = a
            }).Select(Function(l) New indicaciones With {
            .seleccionada = l.Group.First.seleccionada,
            .idSector = l.Group.First.idSector,
            .cantidad = l.Group.Sum(Function(x) x.cantidad),
            .tipo_unidad = l.Group.First.tipo_unidad,
            .descripcion = l.Group.First.descripcion,
            .codigo = l.Group.First.codigo,
            .desc_alias = l.Group.First.desc_alias,
            .stock = l.Group.Sum(Function(x) x.stock),
            .producto = l.Group.First.producto,
            .lstIndicaciones = l.Group.ToList
            }).ToList

        ' The list is sorted by code and then by alias. Aliases are unique after grouping, so the
        ' rows end up in alias order.
        Dim lst As List(Of indicaciones) = lstAgrupadoVisualizacion.OrderBy(Function(x) x.codigo).ToList
        Return New BindingList(Of indicaciones)(lst.OrderBy(Function(x) x.desc_alias).ToList)
    End Function

    ''' <summary>
    ''' Only selected lines are shown. The second sort is stable, so lines with the same description
    ''' stay in vIdWeb order.
    ''' </summary>
    Public Function getSourceRetiros() As BindingList(Of npProductoExistencia)
        Dim lst_ As List(Of npProductoExistencia) = lstPERetiros.FindAll(Function(p) p.seleccionada).OrderBy(Function(x) x.vIdWeb).ToList
        Dim lst = lst_.OrderBy(Function(x) x.vDescripcion).ToList
        Return New BindingList(Of npProductoExistencia)(lst)
    End Function

    ''' <summary>
    ''' Loads the sectors that appear in lstTodasIndicaciones, each labelled with its total
    ''' indicated quantity, and adds EXPEDICION clients that match no sector. With no indications,
    ''' nothing is queried and lstSectores is left unchanged.
    ''' </summary>
    Public Sub CargarComboSector()
        Dim todosCodSectores = lstTodasIndicaciones.Select(Function(i) i.idSector).Distinct.Distinct.ToList
        If todosCodSectores.Any() Then
            Dim idList As String
            ' The IN list uses one parameter per sector id. For three ids it reads
            ' "@id0,@id1,@id2", and the loop below binds a value to each.
            idList = String.Join(",", todosCodSectores.Select(Function(id, indice) $"@id{indice}"))

            Dim consulta As String = $"SELECT * FROM imSectores imS WHERE Valor IN ({idList})"
            Using conexion As New SqlConnection(ConnectionString)
                conexion.Open()

                Dim comando As New SqlCommand(consulta, conexion)
                For indice = 0 To todosCodSectores.Count - 1
                    ' A Nothing id is sent as an empty string.
                    comando.Parameters.AddWithValue($"@id{indice}", If(todosCodSectores(indice), ""))
                Next
                Dim adaptador As New SqlDataAdapter(comando)
                Dim dt As New DataTable()
                adaptador.Fill(dt)
                Dim lista = New List(Of imSectores)

                lista = dt.Rows.Cast(Of Object)().Select(Function(r) New imSectores With {
                        .Valor = r("Valor"),
                    .ValorServicio = r("ValorServicio"),
                    .Descripcion = r("Descripcion"),
                    .ProtocoloN = r("ProtocoloN"),
                    .AmbInt = r("AmbInt")
                    }).ToList()

                ' The label sums quantities rather than counting rows. A sector described "X" with
                ' indications of 4 and 6 gets "X (10 medicamentos)".
                For Each l In lista
                    Dim iEncontrado = lstTodasIndicaciones.FindAll(Function(i) i.idSector = l.Valor)
                    Dim sumCantIndicXSector = iEncontrado.Sum(Function(x) x.cantidad)
                    l.cantIndicada = sumCantIndicXSector
                    l.DescripcionCantidad = l.Descripcion & " (" & l.cantIndicada & " medicamentos)"
                Next

                ' Clients in the EXPEDICION category become extra entries when no loaded sector's
                ' Valor equals their name or surname.
                Dim categ = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                If categ IsNot Nothing AndAlso categ.id <> 0 Then
                    Dim lstKines As New List(Of cliente)
                    lstKines = cliente.FillListByCategoria(ClsVariablesSesion.Instancia.getConn, categ.id, False, Nothing)
                    If lstKines IsNot Nothing AndAlso lstKines.Any() Then
                        Dim lst As New List(Of imSectores)
                        For Each kineNoConsid In lstKines
                            ' Option Compare Text makes this name match case-insensitive.
                            If Not lista.Exists(Function(x) x.Valor = kineNoConsid.nombre Or x.Valor = kineNoConsid.apellido) Then
                                ' Valor takes the surname when present, otherwise the name.
                                ' cantIndicada is not set for these entries.
                                lst.Add(New imSectores With {.Valor = If(Not String.IsNullOrWhiteSpace(kineNoConsid.apellido), kineNoConsid.apellido, kineNoConsid.nombre),
                                .ValorServicio = "",
                                .Descripcion = "",
                                .DescripcionCantidad = kineNoConsid.ApeyNom,
                                .ProtocoloN = "",
                                .AmbInt = ""
                                })
                            End If
                        Next
                        lista.AddRange(lst)
                    End If
                End If

                ' lstSectores is replaced only when the query ran.
                lstSectores = lista
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Asks the user for a new quantity for the current line, limited by the ordered demand still
    ''' open and by the stock in the first depot whose sector type contains "VENTA".
    ''' </summary>
    Public Sub ModificarCantidad()
        If ProductoExistencia IsNot Nothing Then
            ' First throws when no depot matches, so at least one "VENTA" depot is needed.
            Dim lstDep = ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))
            Dim lstPCAgrupados = getStockPCAgrupado(ProductoExistencia.Producto.id, lstDep.First.id)
            Dim cantStockDispPActual As Decimal = lstPCAgrupados.Sum(Function(x) x.cantidad)

            ' Indications carry the parent product's code, so for a variant the demand is looked
            ' up through its parent's barcode.
            Dim lstIndsConProd = lstIndicaciones.FindAll(Function(x) x.codigo = If(ProductoExistencia.Producto.padre_producto_id > 0, ProductoExistencia.Producto.PadreProducto.cod_bar, ProductoExistencia.Producto.cod_bar))
            Dim sumCantIndic = lstIndsConProd.Sum(Function(x) x.cantidad)

            ' Counts the selected indication lines for the same product, the current one included
            ' when it is selected.
            Dim lstPEIguales = Me.lstPERetiros.FindAll(Function(x) x.producto_id = ProductoExistencia.producto_id AndAlso x.seleccionada AndAlso x.esIndicacion)
            Dim sumCantPEIguales As Decimal = lstPEIguales.Sum(Function(p) p.cantidad)

            ' cantXIngresarNew is the quantity on the other selected lines, so the maximum is the
            ' ordered demand left for this line. With 10 ordered and 6 on the other lines,
            ' cantMaximaXIngresar is 4, and it is lowered when stock is lower.
            Dim cantXIngresarNew As Decimal = sumCantPEIguales - ProductoExistencia.cantidad
            Dim cantMaximaXIngresar As Integer = sumCantIndic - cantXIngresarNew
            ' The result is held in an Integer, so a fractional value is rounded. A remaining
            ' demand of 4 with stock 3 gives a maximum of 3.
            If cantMaximaXIngresar > cantStockDispPActual Then cantMaximaXIngresar = cantStockDispPActual

            Dim s = New FrmIngresar("Ingrese la cantidad para el Producto", "Cantidad", ProductoExistencia.cantidad, "I"c, cantMaximaXIngresar, True, False)
            ' The new quantity comes from the dialog's Tag. Cancelling leaves the line unchanged.
            If s.ShowDialog() = DialogResult.OK Then
                ProductoExistencia.cantidad = s.Tag
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lets the user move the current line to another stock line of the same parent product,
    ''' choosing among the variants' stock in the first "VENTA" depot.
    ''' </summary>
    Public Sub SeleccionarOtro()
        If ProductoExistencia IsNot Nothing Then
            Dim lstDepSucursal = ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))

            Dim prodOri = New producto

            ' The line's parent product is used when it has one, so all sibling variants are
            ' offered.
            If ProductoExistencia.Producto.padre_producto_id > 0 Then prodOri = ProductoExistencia.Producto.PadreProducto Else prodOri = ProductoExistencia.Producto

            Dim pcLstTodos = New List(Of producto_cantidad)
            For Each h In prodOri.lst_HijoProducto
                Dim pcAgrupados = getStockPCAgrupado(h.id, lstDepSucursal.First.id)
                If pcAgrupados IsNot Nothing AndAlso pcAgrupados.Any Then
                    pcLstTodos.AddRange(pcAgrupados)
                End If
            Next

            Dim lstPCPE_Agrupados = New List(Of producto_cantidad)

            ' Collects the stock line behind each selected line, so the amounts they already use
            ' can be subtracted below.
            For Each pe In lstPERetiros.FindAll(Function(x) x.seleccionada)
                lstPCPE_Agrupados.Add(pe.ProductoCantidad)
            Next

            If pcLstTodos.Count > 0 AndAlso lstPCPE_Agrupados IsNot Nothing Then
                ' Stock lines already used by a selected line, the current one included, are
                ' reduced by the amount used and dropped when nothing is left.
                For Each pc In lstPCPE_Agrupados
                    ' A used amount is matched to an offered stock line when both product and
                    ' depot agree. Offered 8 and used 5 leaves 3 in the list.
                    Dim itemEncontrado = pcLstTodos.Find(Function(x) x.producto_id = pc.producto_id And x.deposito_id = pc.deposito_id)
                    If itemEncontrado IsNot Nothing Then
                        itemEncontrado.cantidad -= pc.cantidad
                        If itemEncontrado.cantidad <= 0 Then pcLstTodos.Remove(itemEncontrado)
                    End If
                Next
            End If

            If pcLstTodos.Any Then
                ' Each grid row shows quantity, barcode and description, and keeps the stock line
                ' in Objeto.
                Dim lst = pcLstTodos.Select(Function(pc) New With {.Cantidad = pc.cantidad, .CodBar = pc.v_cod_bar, .Descripcion = pc.vProductoDescripcion, .Objeto = pc}).ToList
                Dim f = New FrmGrillaConBuscador(lst, "Productos encontrados", False, False)
                ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)
                If f.ShowDialog() = DialogResult.OK Then

                    Dim resultSelecc As New npProductoExistencia

                    resultSelecc = New npProductoExistencia(f.Tag)
                    ' The line never grows here. With a current quantity of 4, choosing a stock
                    ' line of 10 keeps 4, while choosing one of 2 lowers it to 2.
                    If resultSelecc.cantidad > ProductoExistencia.cantidad Then resultSelecc.cantidad = ProductoExistencia.cantidad
                    With ProductoExistencia
                        .cantidad = resultSelecc.cantidad
                        .deposito_id = resultSelecc.deposito_id
                        .Deposito = resultSelecc.Deposito
                        .producto_id = resultSelecc.producto_id
                        .Producto = resultSelecc.Producto
                        .ProductoCantidad = resultSelecc.ProductoCantidad
                        .seleccionada = True
                    End With

                End If
            Else
                MessageBox.Show("No se encontraron otros Productos en Stock", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one sale invoice for the given sector from the selected lines, persists it, sends it
    ''' to fiscal or electronic issuing and keeps a copy in Factura. With no selected line, Factura
    ''' is left as a fresh empty invoice.
    ''' </summary>
    Public Sub CargarYPersistirFactura(sectorCliente As imSectores, observ As String)
        Me.Factura = New factura
        If lstPERetiros.Exists(Function(x) x.seleccionada) Then
            Dim _FacturaVta As New ClsFacturaVta
            _FacturaVta.Factura = Nothing
            With _FacturaVta.Factura
                .EstadoFila = "N"c
                'ASIGNO EL PTO VTA
                Dim ptoVta = ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.Find(Function(x) Not x.v_Baja)
                If ptoVta Is Nothing Then Throw New Exception("No está configurado un Pto. Vta. para la Sucursal.")
                .conciliado = ptoVta.conciliado
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .fecha = ClsVariablesSesion.Instancia.FechaHoy

                .vSectorDestino = sectorCliente.Valor & " " & sectorCliente.Descripcion
                .observacion = observ.Trim

                Dim categ = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                ' The invoice client is the EXPEDICION client whose name matches the sector's
                ' Valor, with category 0 when that category is missing. When none is found, a
                ' consumer-final client is created.
                Dim Entity As entidad = entidad.FillByApeyNom(sectorCliente.Valor, If(categ IsNot Nothing, categ.id, 0))
                If Entity Is Nothing OrElse Entity.id = 0 Then
                    Entity = New entidad
                    Dim c = New cliente
                    With c
                        .apellido = sectorCliente.Valor
                        .nombre = sectorCliente.Descripcion
                        .iva = "CONSUMIDOR FINAL"
                        .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        ' First throws if the profession or occupation lists are empty.
                        .profesion_id = ClsEnumerados.Instancia.Profesiones.First.id
                        .ocupacion_id = ClsEnumerados.Instancia.Ocupaciones.First.id
                        ' InsertUpdate's return value becomes the entity id used on the invoice.
                        Entity.id = .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        Entity.iva = .iva

                        Dim categ2 = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                        If categ2 IsNot Nothing AndAlso categ2.id <> 0 Then
                            Dim ccliCli As New cliente_cliente_cat
                            ccliCli.cliente_categoria_id = categ2.id
                            ccliCli.EstadoFila = "N"c

                            ' Existing category links are marked for deletion and the new
                            ' EXPEDICION link is added. The loop that follows inserts the new link
                            ' and deletes the marked ones, leaving the client in that single
                            ' category.
                            For Each dep In c.lst_ClienteClienteCat
                                dep.EstadoFila = "D"c
                            Next

                            c.lst_ClienteClienteCat.Add(ccliCli)

                            For Each dep In c.lst_ClienteClienteCat
                                Select Case dep.EstadoFila
                                    Case "N"
                                        dep.entidad_id = c.entidad_id
                                        dep.Insert(getConn, gettrn)
                                    Case "D"
                                        dep.Delete(getConn, gettrn)
                                End Select
                            Next
                        End If
                    End With
                End If
                .Entidad = Entity
                .entidad_id = Entity.id

                ' The first invoice type allowed for the company's and the client's IVA conditions
                ' is taken.
                Dim tipoFact = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Entity.iva, False, ptoVta.vEsImpresoraFiscal, True, True, False).FirstOrDefault

                ' A conciliated invoice with no allowed type keeps whatever tipo it already had,
                ' and a non-conciliated one is always "B".
                If .conciliado AndAlso tipoFact IsNot Nothing Then
                    .tipo = tipoFact
                ElseIf Not .conciliado Then
                    .tipo = "B"
                End If
                .tipo_factura = "VENTA"
                .pto_vta_id = ptoVta.id
                .Pto_vta = ptoVta

                Dim _FactVtaCant As New ClsVentaAgilProdCant
                _FactVtaCant.Factura = _FacturaVta.Factura
                With ptoVta
                    ' The fiscal printer is checked only when the point of sale is fiscal and
                    ' linked to a fiscal record. One printer brand uses its own class and the rest
                    ' go through ClsFiscal.
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim Fiscal As New ClsFiscalEPSONTICKET(ptoVta)
                            If Fiscal.ControlarSiTieneFiscal() Then Fiscal.InicializarFinalizar(False)
                        Else
                            If _FactVtaCant.iFiscal Is Nothing Then _FactVtaCant.iFiscal = New ClsFiscal
                            _FactVtaCant.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal)
                        End If
                    End If
                End With

                ' The number prefix depends on tipo, so the type has to be chosen before this
                ' line.
                .nro_factura = _FactVtaCant.GetPrefijoNroFactura(.tipo, ptoVta)

                _FacturaVta.Factura.lst_FacturaLinea.Clear()
                ' Each selected line becomes one invoice line priced at the product's sale price,
                ' in pesos.
                For Each pe In lstPERetiros.FindAll(Function(x) x.seleccionada)
                    _FacturaVta.FacturaLinea = Nothing
                    With _FacturaVta.FacturaLinea
                        .Factura = _FacturaVta.Factura
                        .EstadoFila = "N"c

                        .producto_id = pe.producto_id
                        .Producto = pe.Producto
                        .ProductoCantidad = pe.ProductoCantidad
                        .deposito_id = pe.deposito_id
                        .cantidad = pe.cantidad
                        .descripcion = pe.Producto.descripcion
                        .precio = pe.Producto.vPrecioVta
                        .cod_bar = pe.Producto.v_CodigoBarra
                        .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                        ' IVA is set only on conciliated invoices. A saved product takes the rate
                        ' computed from its calculation rows for the current company, and any
                        ' other product takes the default parameter when it is numeric.
                        If _FacturaVta.Factura.conciliado Then
                            Dim val_IVA As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If pe.Producto.id > 0 Then
                                .iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                            ElseIf IsNumeric(val_IVA) Then
                                .iva = val_IVA
                            End If

                            ' A zero rate with an empty or "G" additional type, or any line with a
                            ' trabajo_precio_id, falls back to the default IVA. A numeric default
                            ' sets the rate and marks it "G", and a non-numeric one is stored as
                            ' the additional type instead.
                            Dim contVaciosOGravados As Boolean
                            contVaciosOGravados = False
                            If .iva = 0 Then
                                If String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G" Then
                                    contVaciosOGravados = True
                                End If
                            End If

                            If .trabajo_precio_id > 0 Then contVaciosOGravados = True

                            If contVaciosOGravados Then
                                If IsNumeric(val_IVA) Then
                                    .iva = val_IVA
                                    .vTipoIvaAdic = "G"
                                Else
                                    .vTipoIvaAdic = val_IVA
                                End If
                            End If

                        End If
                    End With

                    _FacturaVta.Factura.lst_FacturaLinea.Add(_FacturaVta.FacturaLinea)
                Next

                .lst_Pago.Clear()
                ' A single payment for the invoice total is added. It uses the first EFECTIVO
                ' method, by order, among the client methods enabled for this branch and not
                ' uncollectible, and it throws if none exists.
                Dim p = New pago
                With p
                    .importe = _FacturaVta.Factura.vTotalFacturaAFecha

                    Dim formas_pago As New List(Of forma_pago)

                    formas_pago = (From f In ClsEnumerados.Instancia.Formas_Pago
                                   Where f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And f.aplicable.ToLower.Contains("cliente")
                                   Order By f.orden).ToList
                    formas_pago = forma_pago.ExcluirIncobrable(formas_pago)

                    Dim formaPagoDefault As forma_pago = Nothing
                    If formas_pago.Any Then formaPagoDefault = formas_pago.Find(Function(x) x.tipo = "EFECTIVO")
                    If formaPagoDefault IsNot Nothing Then
                        .forma_pago_id = formaPagoDefault.id
                    Else
                        Throw New Exception("No está configurada la forma de pago de tipo EFECTIVO")
                    End If
                End With
                .lst_Pago.Add(p)
            End With

            _FacturaVta.PersistirFacturaVentaCantidad(False, True)

            _FacturaVta.EnviarFacturaFiscalOElectronica(True, "")

            ' A clone is kept so that the invoice id is available to ImprimirReporteComprobante.
            Me.Factura = _FacturaVta.Factura.CloneAll
        End If
    End Sub

    ''' <summary>
    ''' Writes a delivered quantity back to the indications database, overwriting the stored value.
    ''' It runs only when the "ACTUALIZAR INDICACIONES SQL SERVER" parameter is "1"; otherwise exito
    ''' stays True and nothing is sent.
    ''' </summary>
    Public Sub ActualizarCantidadEntregada(ByRef exito As Boolean, sector As imSectores, fecha As Date, cantEntregada As Integer, codProducto As Integer)
        Dim actualizarSQL As String = modEntities.parametro.GetValor("ACTUALIZAR INDICACIONES SQL SERVER", "0", "0=no 1=si Actualiza las cantidades entregadas en el sql server", ClsEnumerados.Acceso.Programador, "SQLSERVER")
        exito = True
        If actualizarSQL = "1" Then
            ' The update touches every 'M' indication that matches the date, sector and code, so
            ' several rows may receive the same quantity.
            Dim consulta As String = "UPDATE imInterIndMedicas
                      SET cantidadEntregada = @CantidadEntregada
                      FROM imInterIndMedicas im
                      JOIN imInterTipoIndicacion ti on ti.Valor=im.TipoIndicacion
                      JOIN imVademecum v on v.Troquel=im.Codigo
                      WHERE ti.Tipo='M' AND im.ParaFechaEntrega=@fecha AND im.IdSector=@sector
                            AND Codigo = @CodigoProducto"
            Try
                Using conexion As New SqlConnection(ConnectionString)
                    Dim comando As New SqlCommand(consulta, conexion)
                    comando.Parameters.Add("@fecha", SqlDbType.DateTime).Value = fecha
                    comando.Parameters.Add("@sector", SqlDbType.VarChar).Value = sector.Valor
                    comando.Parameters.Add("@CodigoProducto", SqlDbType.VarChar).Value = codProducto
                    comando.Parameters.Add("@CantidadEntregada", SqlDbType.VarChar).Value = cantEntregada

                    conexion.Open()
                    comando.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                exito = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints the invoice stored in Factura, reloaded from the database by its id, so
    ''' CargarYPersistirFactura must have run first. The print options are the ones passed in.
    ''' </summary>
    Public Sub ImprimirReporteComprobante(enviarPorMail As Boolean, ConsultarSiEstaSeguro As Boolean, cargarFirma As Boolean, reimprimiendo As Boolean, Optional mensajesPorConsola As Boolean = False, Optional permitirSeleccionarMailDest As Boolean = True, Optional ByRef msjError As String = "", Optional pedirObser As Boolean = True)
        Dim _FacturaVta As New ClsFacturaVta
        _FacturaVta.Factura = New modEntities.factura
        ' The header is reloaded by id instead of reusing the clone, so the print reflects what
        ' was persisted.
        _FacturaVta.Factura.FillByfactura(Me.Factura.id, ClsVariablesSesion.Instancia.getConn)
        _FacturaVta.Factura.lst_FacturaLinea = Nothing

        _FacturaVta.ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, cargarFirma, reimprimiendo, mensajesPorConsola, permitirSeleccionarMailDest, msjError, pedirObser, "")
    End Sub

End Class
