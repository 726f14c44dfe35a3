' Keeps one working commission setup for sellers and writes it to the database through the session
' connection and transaction. Lazily created properties hold the current comision, condition,
' seller and link rows. ArmarArbolRubros and ArmarArbolRoles mark TreeView nodes from the current
' Comision. The Persist methods read the edited objects and trees back and insert, update or
' delete by each row's EstadoFila ("N", "U", "D"). The Definir and PegarComisiones path finds or
' creates a seller's commission keyed by name, percentage and price-list set, moves rubros or
' servicios onto it from the seller's other commissions, and deletes a commission left empty;
' after such writes, cached lists on ClsEnumerados.Instancia are set to Nothing.
Option Compare Text
Imports modEntities
Imports System.Windows.Forms
''' <summary>
''' Option Compare Text makes every string = and &lt;&gt; in this class case-insensitive, so
''' EstadoFila "n" matches "N" and the commission-name match in ObtenerInsertarComision ignores
''' case.
''' </summary>
Public Class ClsComision
    Inherits ClsMain

    Private _vendedor As usuario
    Private _condicion As comision_condicion
    Private _comision As comision
    Private _Comision_sucursal As comision_sucursal
    Private _Comision_producto As comision_producto
    Private _Comision_marca As comision_marca
    Private _UsuarioSel As usuario


    ''' <summary>
    ''' The getter never returns Nothing: on first read, or after Nothing was assigned, it creates
    ''' and keeps an empty usuario. AsignarComision works on this object's lst_UsuarioComision. The
    ''' properties below, through Usuario_Comision, follow the same lazy pattern.
    ''' </summary>
    Public Property Vendedor As usuario
        Get
            If _vendedor Is Nothing Then
                _vendedor = New usuario
            End If
            Return _vendedor
        End Get
        Set(value As usuario)
            _vendedor = value
        End Set
    End Property

    Public Property Condicion As comision_condicion
        Get
            If _condicion Is Nothing Then
                _condicion = New comision_condicion
            End If
            Return _condicion
        End Get
        Set(value As comision_condicion)
            _condicion = value
        End Set
    End Property

    ''' <summary>
    ''' The commission that chkRubro, chkUsuario, PersistirConfigurarComision and PersistirComision
    ''' work on. PersistirConfigurarComision copies its id into every link row it inserts, so it
    ''' should already carry its database id before that call.
    ''' </summary>
    Public Property Comision As comision
        Get
            If _comision Is Nothing Then
                _comision = New comision
            End If
            Return _comision
        End Get
        Set(value As comision)
            _comision = value
        End Set
    End Property

    Public Property Comision_sucursal As comision_sucursal
        Get
            If _Comision_sucursal Is Nothing Then
                _Comision_sucursal = New comision_sucursal
            End If
            Return _Comision_sucursal
        End Get
        Set(value As comision_sucursal)
            _Comision_sucursal = value
        End Set
    End Property

    Public Property Comision_producto As comision_producto
        Get
            If _Comision_producto Is Nothing Then
                _Comision_producto = New comision_producto
            End If
            Return _Comision_producto
        End Get
        Set(value As comision_producto)
            _Comision_producto = value
        End Set
    End Property

    Public Property Comision_marca As comision_marca
        Get
            If _Comision_marca Is Nothing Then
                _Comision_marca = New comision_marca
            End If
            Return _Comision_marca
        End Get
        Set(value As comision_marca)
            _Comision_marca = value
        End Set
    End Property

    Public Property UsuarioSel As usuario
        Get
            If _UsuarioSel Is Nothing Then
                _UsuarioSel = New usuario
            End If
            Return _UsuarioSel
        End Get
        Set(value As usuario)
            _UsuarioSel = value
        End Set
    End Property

    Private _Comision_ClienteCategoria As comision_cliente_categoria
    Public Property Comision_ClienteCategoria As comision_cliente_categoria
        Get
            If _Comision_ClienteCategoria Is Nothing Then
                _Comision_ClienteCategoria = New comision_cliente_categoria
            End If
            Return _Comision_ClienteCategoria
        End Get
        Set(value As comision_cliente_categoria)
            _Comision_ClienteCategoria = value
        End Set
    End Property

    Private _Comision_FormaPago As comision_forma_pago
    Public Property Comision_FormaPago As comision_forma_pago
        Get
            If _Comision_FormaPago Is Nothing Then
                _Comision_FormaPago = New comision_forma_pago
            End If
            Return _Comision_FormaPago
        End Get
        Set(value As comision_forma_pago)
            _Comision_FormaPago = value
        End Set
    End Property

    Private _Comision_ListaPrecio As comision_lista_precio
    Public Property Comision_ListaPrecio As comision_lista_precio
        Get
            If _Comision_ListaPrecio Is Nothing Then
                _Comision_ListaPrecio = New comision_lista_precio
            End If
            Return _Comision_ListaPrecio
        End Get
        Set(value As comision_lista_precio)
            _Comision_ListaPrecio = value
        End Set
    End Property

    Private _Comision_Servicio As comision_servicio
    Public Property Comision_Servicio As comision_servicio
        Get
            If _Comision_Servicio Is Nothing Then
                _Comision_Servicio = New comision_servicio
            End If
            Return _Comision_Servicio
        End Get
        Set(value As comision_servicio)
            _Comision_Servicio = value
        End Set
    End Property

    ''' <summary>
    ''' The single user-commission row written by PersistirUsuarioComision.
    ''' </summary>
    Private _Usuario_Comision As usuario_comision
    Public Property Usuario_Comision As usuario_comision
        Get
            If _Usuario_Comision Is Nothing Then
                _Usuario_Comision = New usuario_comision
            End If
            Return _Usuario_Comision
        End Get
        Set(value As usuario_comision)
            _Usuario_Comision = value
        End Set
    End Property

    Private _lst_Rubro As List(Of rubro)
    ''' <summary>
    ''' Get always returns the shared ClsEnumerados list, and a value assigned here goes to
    ''' _lst_Rubro, which Get does not return, so GetArbolRubros always walks the shared rubros.
    ''' </summary>
    Public Property lst_Rubro As List(Of rubro)
        Get
            Return ClsEnumerados.Instancia.lst_Rubro
        End Get
        Set(value As List(Of rubro))
            _lst_Rubro = value
        End Set
    End Property

    Private _lst_Vendedor As List(Of usuario)
    ''' <summary>
    ''' Each read rebuilds the list from the shared users, keeping a user when one of its own
    ''' usuario_rol rows has a Rol named "vendedor"; ToLower and Option Compare Text both make that
    ''' test case-insensitive. Every read returns a new List, and a list assigned through the setter
    ''' is replaced on the next read.
    ''' </summary>
    Public Property lst_Vendedor As List(Of usuario)
        Get
            If _lst_Vendedor Is Nothing Then _lst_Vendedor = New List(Of usuario)
            _lst_Vendedor = (From u In ClsEnumerados.Instancia.lst_Usuario
                             Where (From us In u.lst_UsuarioRol Where us.Rol.nombre.ToLower = "vendedor").Select(Function(us) us.usuario_id).Contains(u.id)
                             Select u).ToList
            Return _lst_Vendedor
        End Get
        Set(value As List(Of usuario))
            _lst_Vendedor = value
        End Set
    End Property

    Private _lstUsuarioConComisiones As List(Of usuario)
    ''' <summary>
    ''' Filled by CargarListaUsuariosConComisiones; it starts as an empty list.
    ''' </summary>
    Public Property lstUsuarioConComisiones As List(Of usuario)
        Get
            If _lstUsuarioConComisiones Is Nothing Then
                _lstUsuarioConComisiones = New List(Of usuario)
            End If
            Return _lstUsuarioConComisiones
        End Get
        Set(value As List(Of usuario))
            _lstUsuarioConComisiones = value
        End Set
    End Property

    Private _lstComisionAdevengar As List(Of comision_devengada)
    ''' <summary>
    ''' Accrual rows that PersistirComisionesADevengar inserts and DeventamientoComisionContable
    ''' turns into journal lines; it must be filled before either call.
    ''' </summary>
    Public Property lstComisionAdevengar As List(Of comision_devengada)
        Get
            If _lstComisionAdevengar Is Nothing Then _lstComisionAdevengar = New List(Of comision_devengada)
            Return _lstComisionAdevengar
        End Get
        Set(value As List(Of comision_devengada))
            _lstComisionAdevengar = value
        End Set
    End Property

    Private _lst_ComisionCondicionSuperada As List(Of comision_condicion)
    Public Property lst_ComisionCondicionSuperada As List(Of comision_condicion)
        Get
            If _lst_ComisionCondicionSuperada Is Nothing Then _lst_ComisionCondicionSuperada = New List(Of comision_condicion)
            Return _lst_ComisionCondicionSuperada
        End Get
        Set(value As List(Of comision_condicion))
            _lst_ComisionCondicionSuperada = value
        End Set
    End Property

    Private _lstUsuarioComisionCopia As List(Of usuario_comision)
    ''' <summary>
    ''' Source rows for PegarComisiones, which groups them by comision_id; it must be filled before
    ''' that call.
    ''' </summary>
    Public Property lstUsuarioComisionCopia As List(Of usuario_comision)
        Get
            If _lstUsuarioComisionCopia Is Nothing Then _lstUsuarioComisionCopia = New List(Of usuario_comision)
            Return _lstUsuarioComisionCopia
        End Get
        Set(value As List(Of usuario_comision))
            _lstUsuarioComisionCopia = value
        End Set
    End Property

    Private _lstRubrosSel As List(Of rubro)
    Public Property lstRubrosSel As List(Of rubro)
        Get
            If _lstRubrosSel Is Nothing Then _lstRubrosSel = New List(Of rubro)
            Return _lstRubrosSel
        End Get
        Set(value As List(Of rubro))
            _lstRubrosSel = value
        End Set
    End Property

    Private _lstServiciosSel As List(Of servicio)
    Public Property lstServiciosSel As List(Of servicio)
        Get
            If _lstServiciosSel Is Nothing Then _lstServiciosSel = New List(Of servicio)
            Return _lstServiciosSel
        End Get
        Set(value As List(Of servicio))
            _lstServiciosSel = value
        End Set
    End Property

    Private _lstListaPrecioSel As List(Of lista_precio)
    Public Property lstListaPrecioSel As List(Of lista_precio)
        Get
            If _lstListaPrecioSel Is Nothing Then _lstListaPrecioSel = New List(Of lista_precio)
            Return _lstListaPrecioSel
        End Get
        Set(value As List(Of lista_precio))
            _lstListaPrecioSel = value
        End Set
    End Property

    ''' <summary>
    ''' Works only in memory on Vendedor.lst_UsuarioComision and returns whether the seller now
    ''' holds the commission. This method keeps at most one active commission per tipo: a new row is
    ''' refused when an active one of the same tipo exists, and an existing row for this comision is
    ''' reactivated only if it is dropped and no active row of that tipo exists. Example: with an
    ''' active commission of tipo 1, assigning another of tipo 1 returns False and adds nothing.
    ''' </summary>
    Public Function AsignarComision(Comision As comision) As Boolean
        AsignarComision = False
        If Vendedor.lst_UsuarioComision.Exists(Function(x) x.comision_id = Comision.id) Then
            ' Find takes the first row for this comision, so only that row's vBaja decides; the
            ' same-tipo test cannot match that row itself because it requires vBaja False.
            If Vendedor.lst_UsuarioComision.Find(Function(x) x.comision_id = Comision.id).vBaja = True AndAlso Not Vendedor.lst_UsuarioComision.Exists(Function(x) x.Comision.tipo = Comision.tipo AndAlso x.vBaja = False) Then
                ' Reactivation writes this fixed fecha_baja value into the existing row without
                ' changing its EstadoFila; nothing reaches the database until the rows are saved,
                ' for example by PersisitirUsuarioComision.
                Vendedor.lst_UsuarioComision.Find(Function(x) x.comision_id = Comision.id).fecha_baja = "1900-01-01 00:00:00"
                AsignarComision = True
            Else
                AsignarComision = False 'ya existe un usuario_comision dado de baja y no se vuelve a dar de alta
            End If
            ' Any existing row for this comision ends the method here, so this method never adds
            ' the same commission twice.
            Exit Function
        End If
        If Vendedor.lst_UsuarioComision.Exists(Function(x) x.Comision.tipo = Comision.tipo AndAlso x.vBaja = False) Then
            AsignarComision = False 'ya tiene una comision del mismo tipo dada de alta
        Else
            ' The new row carries the Comision object and both ids and is marked "N"; it is only
            ' added to the in-memory list.
            Dim _Usuario_Comision As New usuario_comision
            _Usuario_Comision.Comision = Comision
            _Usuario_Comision.comision_id = Comision.id
            _Usuario_Comision.usuario_id = Vendedor.id
            _Usuario_Comision.EstadoFila = "N"
            Vendedor.lst_UsuarioComision.Add(_Usuario_Comision)
            AsignarComision = True
        End If
    End Function
    ''' <summary>
    ''' Flattens the rubros below parent Id depth-first, each rubro followed at once by all its
    ''' descendants, and writes the path into DescripcionModif of the shared rubro objects. Example:
    ''' GetArbolRubros(0, "") with A (id 1, parent 0) and its child B (parent 1) yields A as "A",
    ''' then B as "A -&gt; B". Parent links must form a tree, since the recursion follows them with
    ''' no visited check.
    ''' </summary>
    Public Function GetArbolRubros(Id As Integer, Separador As String) As List(Of rubro)
        GetArbolRubros = New List(Of rubro)
        For Each r As rubro In (From x In lst_Rubro Where x.rubro_padre_id = Id Select x).ToList
            r.DescripcionModif = Separador & r.descripcion
            GetArbolRubros.Add(r)
            ' The child call gets this rubro's full path plus " -> " as its prefix, so depth shows
            ' as a growing chain of names.
            GetArbolRubros.AddRange(GetArbolRubros(r.id, r.DescripcionModif & " -> "))
        Next
    End Function
    ''' <summary>
    ''' Roots are rubros with rubro_padre_id 0, and crearHijos attaches the rest recursively. Each
    ''' node's Tag holds its rubro, which PersistirNodosCheckeados later reads, and chkRubro sets
    ''' both the check mark and the rubro's EstadoFila. Existing nodes are not cleared, so a second
    ''' call on the same TreeView appends another copy of the tree.
    ''' </summary>
    Public Sub ArmarArbolRubros(TrV As TreeView, LstRubro As List(Of rubro))
        Dim n As TreeNode
        For Each rubro As rubro In LstRubro.Where(Function(objeto) objeto.rubro_padre_id = 0).Select(Function(objeto) objeto).ToList
            n = New TreeNode()
            n.Tag = rubro
            n.Checked = chkRubro(rubro)
            n.Text = rubro.descripcion
            TrV.Nodes.Add(n)
            crearHijos(n, LstRubro)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the view from scratch, with one unchecked parent node per rol and, under it, the
    ''' users joined through usuario_rol on rol_id and usuario_id. A user holding several roles
    ''' appears under each of them, and each user node is checked by chkUsuario against the current
    ''' Comision.
    ''' </summary>
    Public Sub ArmarArbolRoles(TrV As TreeView, LstRol As List(Of rol), LstUsuario As List(Of usuario), LstUsuarioRol As List(Of usuario_rol))
        Dim nodoPadre As TreeNode
        Dim nodo As TreeNode
        TrV.Nodes.Clear()
        TrV.CheckBoxes = True

        For Each r As rol In LstRol
            nodoPadre = New TreeNode
            nodoPadre.Tag = r
            nodoPadre.Text = r.nombre
            TrV.Nodes.Add(nodoPadre)
            Dim lstJoin As IEnumerable(Of usuario)
            lstJoin = From ur In LstUsuarioRol Where ur.rol_id = r.id
                Join u In LstUsuario On ur.usuario_id Equals u.id
                Select u
            For Each u As usuario In lstJoin
                nodo = New TreeNode
                nodo.Tag = u
                nodo.Checked = chkUsuario(u)
                nodo.Text = u.ApeyNom
                nodoPadre.Nodes.Add(nodo)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds as children every rubro whose parent is the rubro in nodoPadre.Tag, recursing into each
    ''' new node.
    ''' </summary>
    Private Sub crearHijos(ByVal nodoPadre As TreeNode, LstRubro As List(Of rubro))
        Dim nodo As New TreeNode
        ' The rubro_padre_id > 0 test keeps root rubros (parent 0) out, which matters only when a
        ' node's rubro id is 0.
        For Each objeto As rubro In LstRubro.Where(Function(x) x.rubro_padre_id = CType(nodoPadre.Tag, rubro).id And x.rubro_padre_id > 0).Select(Function(x) x).ToList
            nodo = nodoPadre.Nodes.Add(objeto.descripcion)
            nodo.Tag = objeto
            nodo.Checked = chkRubro(objeto)
            crearHijos(nodo, LstRubro)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the current Comision already links this rubro and, as a side effect, marks
    ''' the rubro "U" when linked or "N" when not; the tree builders use the result as the node's
    ''' check mark.
    ''' </summary>
    Private Function chkRubro(r As rubro) As Boolean
        Dim com As comision_rubro = Comision.lstComisionRubro.Find(Function(x) x.rubro_id = r.id)
        If Not com Is Nothing Then
            r.EstadoFila = "U"
            Return True
        Else
            r.EstadoFila = "N"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same rule as chkRubro, applied to users against Comision.lstUsuarioComision, marking the
    ''' usuario "U" or "N".
    ''' </summary>
    Private Function chkUsuario(u As usuario) As Boolean

        Dim uc As usuario_comision = Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = u.id)
        If Not uc Is Nothing Then
            u.EstadoFila = "U"
            Return True
        Else
            u.EstadoFila = "N"
            Return False
        End If

    End Function


    ''' <summary>
    ''' Saves every usuario_comision of each listed user with InsertUpdate, whatever its EstadoFila,
    ''' on the session transaction. With no argument, or an empty list, it uses lst_Vendedor, which
    ''' is rebuilt from the shared users on that read, so in-memory changes from AsignarComision are
    ''' saved only if they were made on those same usuario objects.
    ''' </summary>
    Public Sub PersisitirUsuarioComision(Optional lstUsuariosVendedor As List(Of usuario) = Nothing)

        Dim LstUsuVen As New List(Of usuario)
        LstUsuVen = lst_Vendedor
        If lstUsuariosVendedor IsNot Nothing AndAlso lstUsuariosVendedor.Any Then LstUsuVen = lstUsuariosVendedor

        For Each u In LstUsuVen
            For Each uc In u.lst_UsuarioComision
                uc.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Writes the configuration of the current Comision in a fixed order: condition links from the
    ''' grid, then the marca, sucursal, producto, cliente categoria, servicio, forma de pago and
    ''' lista de precio links, and last the rubro links from the tree. Link rows marked "N" are
    ''' inserted and rows marked "D" deleted; rows in any other state are left alone. Any failure is
    ''' rethrown as a new Exception carrying only the message, and the shared commission cache is
    ''' then not cleared.
    ''' </summary>
    Public Sub PersistirConfigurarComision(dgvCondicion As DataGridView, TrV As TreeView)
        Try
            If Not dgvCondicion Is Nothing Then
                For Each r As DataGridViewRow In dgvCondicion.Rows
                    Dim Condicion As comision_condicion
                    ' The grid must be bound to comision_condicion objects; the check box column
                    ' "chkCondicion" decides whether each condition stays linked.
                    Condicion = r.DataBoundItem

                    ' Checked with EstadoFila "N" inserts a comision_comision_condicion link;
                    ' checked with "U" is taken as already linked and left alone.
                    If CType(r.Cells("chkCondicion").Value, Boolean) = True Then
                        If Condicion.EstadoFila = "N" Then
                            Dim _comision_comision_condicion As New comision_comision_condicion
                            _comision_comision_condicion.comision_condicion_id = Condicion.id
                            _comision_comision_condicion.comision_id = Comision.id
                            _comision_comision_condicion.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If
                    Else

                        ' Unchecked with "U" deletes the existing link, which must be present in
                        ' the condition's lstComision_ComisionCondicion for this comision;
                        ' unchecked with "N" does nothing.
                        If (r.Cells("chkCondicion").Value = False And Condicion.EstadoFila = "U") Then

                            Dim _comision_comision_condicion As comision_comision_condicion = Condicion.lstComision_ComisionCondicion.Find(Function(x) x.comision_condicion_id = Condicion.id AndAlso x.comision_id = Comision.id)
                            _comision_comision_condicion.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                        End If

                    End If
                Next
            End If

            Dim cm As comision_marca
            '---------
            For Each marca As comision_marca In Comision.lstComisionMarca
                cm = marca
                If cm.EstadoFila = "N" Then
                    cm.marca_id = marca.Marca.id
                    cm.comision_id = Comision.id
                    cm.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf cm.EstadoFila = "D" Then
                    cm.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                cm = Nothing
            Next
            '---------
            Dim cs As comision_sucursal
            For Each suc As comision_sucursal In Comision.lstComisionSucursal
                cs = suc
                If cs.EstadoFila = "N" Then
                    cs.sucursal_id = suc.Sucursal.id
                    cs.comision_id = Comision.id
                    cs.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf cs.EstadoFila = "D" Then
                    cs.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                cs = Nothing
            Next
            '---------
            Dim cp As comision_producto
            For Each Prod As comision_producto In Comision.lstComisionProducto
                cp = Prod
                If cp.EstadoFila = "N" Then
                    cp.producto_id = Prod.Producto.id
                    cp.comision_id = Comision.id
                    cp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf cp.EstadoFila = "D" Then
                    cp.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                cp = Nothing
            Next
            '---------
            Dim ccc As comision_cliente_categoria
            For Each ClienteCategoria As comision_cliente_categoria In Comision.lstComisionClienteCategoria
                ccc = ClienteCategoria
                If ccc.EstadoFila = "N" Then
                    ccc.cliente_categoria_id = ClienteCategoria.Cliente_Categoria.id
                    ccc.comision_id = Comision.id
                    ccc.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf ccc.EstadoFila = "D" Then
                    ccc.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                ccc = Nothing
            Next
            '---------
            Dim Csp As comision_servicio
            For Each Serv As comision_servicio In Comision.lstComisionServicio
                Csp = Serv
                If Csp.EstadoFila = "N" Then
                    Csp.servicio_id = Serv.Servicio.id
                    Csp.comision_id = Comision.id
                    Csp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf Csp.EstadoFila = "D" Then
                    Csp.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Csp = Nothing
            Next
            '----------
            For Each cndPgo As comision_forma_pago In Comision.lstComisionFormaPago
                Dim Ccp = cndPgo
                If Ccp.EstadoFila = "N" Then
                    Ccp.forma_pago_id = cndPgo.Forma_pago.id
                    Ccp.comision_id = Comision.id
                    Ccp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf Ccp.EstadoFila = "D" Then
                    Ccp.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Ccp = Nothing
            Next
            '-------------
            For Each Clp As comision_lista_precio In Comision.lstComisionListaPrecio
                Dim Lp = Clp
                If Lp.EstadoFila = "N" Then
                    Lp.lista_precio_id = Clp.Lista_precio.id
                    Lp.comision_id = Comision.id
                    Lp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ElseIf Lp.EstadoFila = "D" Then
                    Lp.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
                Lp = Nothing
            Next

            ' Every rubro link of the commission is deleted and then rebuilt from the checked tree
            ' nodes, so rubro links follow the tree as a whole, not EstadoFila.
            For Each cr As comision_rubro In Comision.lstComisionRubro

                cr.Delete(getConn, gettrn)

            Next
            ' TrV must be the tree built by ArmarArbolRubros, whose node Tags are rubro objects.
            PersistirNodosCheckeados(TrV.Nodes)


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        ' Runs only when no exception escaped, after all links were written.
        ClsEnumerados.Instancia.lstComision = Nothing
    End Sub


    ''' <summary>
    ''' Dispatches on EstadoFila: "N" inserts, "U" updates, "D" deletes, and any other value writes
    ''' nothing. The shared commission cache is set to Nothing in every case.
    ''' </summary>
    Public Sub PersistirComision()

        With Comision
            If .EstadoFila = "N" Then
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "U" Then
                .Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "D" Then
                .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
            ClsEnumerados.Instancia.lstComision = Nothing
        End With
    End Sub


    ''' <summary>
    ''' Same dispatch for the single Usuario_Comision, without touching any shared cache;
    ''' PersisitirUsuarioComision is the batch form for whole user lists.
    ''' </summary>
    Public Sub PersistirUsuarioComision()

        With Usuario_Comision
            If .EstadoFila = "N" Then
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "U" Then
                .Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "D" Then
                .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Same dispatch for Condicion, but on getTrnActiva, and the shared lstCondicion is kept in
    ''' step instead of cleared: the object is added after an insert and removed after a delete,
    ''' while an update leaves the list as it is.
    ''' </summary>
    Public Sub PersistirCondicion()

        With Condicion
            If .EstadoFila = "N" Then
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
                ClsEnumerados.Instancia.lstCondicion.Add(Condicion)
            ElseIf .EstadoFila = "U" Then
                .Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
            ElseIf .EstadoFila = "D" Then
                .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
                ClsEnumerados.Instancia.lstCondicion.Remove(Condicion)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Walks the whole tree depth-first and inserts one comision_rubro per checked node at any
    ''' depth; a parent's check does not cover its children, and a checked child under an unchecked
    ''' parent is still inserted.
    ''' </summary>
    Private Sub PersistirNodosCheckeados(Nodos As TreeNodeCollection)

        For Each n As TreeNode In Nodos
            If n.Checked Then
                Dim cr As New comision_rubro
                Dim rr As New rubro
                rr = n.Tag
                cr.rubro_id = rr.id
                cr.comision_id = Comision.id
                cr.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
            PersistirNodosCheckeados(n.Nodes)
        Next


    End Sub

    Public Sub CargarListaUsuariosConComisiones()
        ' Keeps the rows from usuario_comision.FillListGroupUsuario whose user has a
        ' usuario_sucursal in a sucursal of the session's Empresa, takes their Usuario and sorts
        ' by id; duplicates are not removed here.
        Dim lstUsus = (From uc In usuario_comision.FillListGroupUsuario(getConn) Where (From us In uc.Usuario.lst_UsuarioSucursal Where us.Sucursal.empresa_id = ClsVariablesSesion.Instancia.Empresa.id).Select(Function(us) us.usuario_id).Contains(uc.usuario_id) Select uc.Usuario).OrderBy(Function(Usuario) Usuario.id).ToList
        lstUsuarioConComisiones = lstUsus
    End Sub

    ''' <summary>
    ''' The list starts with an entry of id 0 labeled for all branches, followed by the session
    ''' company's sucursales in the order of the shared list.
    ''' </summary>
    Public Function CargarSucursales() As List(Of sucursal)

        CargarSucursales = New List(Of sucursal)
        Dim su As New sucursal
        su.id = 0
        su.nombre = "-- TODAS LAS SUCURSALES --"
        CargarSucursales.Add(su)
        CargarSucursales.AddRange(From Suc In ClsEnumerados.Instancia.lst_Sucursal
                                  Where Suc.empresa_id = ClsVariablesSesion.Instancia.Empresa.id)
    End Function
    ''' <summary>
    ''' Two deductions come off monto. ImpDB is 2.5% when the sucursal's Localidad name is
    ''' CORRIENTES (compared upper-cased) and 3.5% otherwise. ImpIB multiplies monto by 0.378 times
    ''' the whole thousands in monto. Example: monto 2500 elsewhere gives ImpDB 87.5, thousands 2,
    ''' factor 0.756, ImpIB 1890 and a result of 522.5. Any monto below 1000 gets ImpIB 0.
    ''' </summary>
    Private Function DescontarOtrosImpuestos(monto As Decimal, Sucursal As sucursal, Optional lstSuc As List(Of sucursal) = Nothing) As Decimal
        DescontarOtrosImpuestos = 0
        Dim ImpDB As Decimal = 0
        Dim ImpIB As Decimal = 0
        If Sucursal.Localidad.nombre.ToUpper = "CORRIENTES" Then
            ImpDB = monto * 0.025
        Else
            ImpDB = monto * 0.035
        End If
        ImpIB = Math.Truncate(monto / 1000)
        ImpIB = ImpIB * 0.378
        ImpIB = monto * ImpIB

        DescontarOtrosImpuestos = monto - ImpDB - ImpIB
    End Function
    ''' <summary>
    ''' Order matters: the proceso row goes in first so its id can be stamped on every accrual, the
    ''' accruals are inserted with FechaHoy, and only then are journal lines posted from those
    ''' stored proceso_id values. Failures are rethrown with only the message.
    ''' </summary>
    Public Sub PersistirComisionesADevengar()
        Try
            Dim pr As proceso = New proceso("DEVENGAR COMISION", "", Nothing, "")
            pr.fecha_operacion = FechaHoy
            pr.Insert(getConn, gettrn)
            For Each cm In lstComisionAdevengar
                cm.proceso_id = pr.id
                cm.fecha = FechaHoy
                cm.Insert(getConn, gettrn)
            Next
            DeventamientoComisionContable()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Posts two libro_diario lines per accrual with the same importe: one on the commission's
    ''' cuenta_id with the amount in the third constructor argument, and one on its Cuenta.acobrar
    ''' with the amount in the second. Example: importe 150 gives (cuenta_id, 0, 150) and (acobrar,
    ''' 150, 0). All lines of the batch go to a single AsientoContable call.
    ''' </summary>
    Public Sub DeventamientoComisionContable()
        '                                Debe                                             Haber
        '                1.1.3.07.000006    Comisiones Devegadas por Pagar
        '5.1.2.03.000011	COMISIONES - PARTICIPACION EN LAS GANANCIAS            1.1.3.07.000006	Comisiones Devegadas por Pagar
        '5.1.2.03.000012	COMISIONES - PAGO DIRECTO DE OBLIGACIONES                1.1.3.07.000006 Comisiones Devegadas por Pagar
        Dim asi As libro_diario
        Dim lstLibroDiario As New List(Of libro_diario)
        Dim CuentaId As Integer = 0
        For Each comdev In lstComisionAdevengar
            CuentaId = comdev.Comision.cuenta_id
            asi = New libro_diario(CuentaId, 0, comdev.importe, True, FechaHoy, comdev.proceso_id, comdev.usuario_id, 1, True, "", 0, 0)
            lstLibroDiario.Add(asi)
            CuentaId = comdev.Comision.Cuenta.acobrar
            asi = New libro_diario(CuentaId, comdev.importe, 0, True, FechaHoy, comdev.proceso_id, comdev.usuario_id, 1, True, "", 0, 0)
            lstLibroDiario.Add(asi)
        Next
        libro_diario.AsientoContable(lstLibroDiario, getConn, gettrn)
    End Sub

    ''' <summary>
    ''' For each rubro, when porc is above zero, gets or creates the seller's commission for porc
    ''' and the price lists, and links the rubro if it is not linked yet. Unlike
    ''' DefinirComisionRubro, it does not remove the rubro from the seller's other commissions, and
    ''' a porc of zero or less changes nothing.
    ''' </summary>
    Public Sub DefinirComisionesRubros(usu As usuario, lstRub As List(Of rubro), porc As Decimal, lstLP As List(Of lista_precio),
Optional IDcomision As Integer = 0)        'sirve para el btn_Comisiones  
        LimpiarEnumerados()
        For Each rub In lstRub
            If porc > 0 Then
                Dim com As New comision

                com = ObtenerInsertarComision(usu, porc, lstLP)
                If com Is Nothing Then Exit For
                ' A commission without a database id ends the whole call, not just this rubro.
                If com.id = 0 Then Exit Sub
                If com.lstComisionRubro.Find(Function(x) x.rubro_id = rub.id) Is Nothing Then
                    Dim crub As comision_rubro = New comision_rubro
                    crub.comision_id = com.id
                    crub.Comision = com
                    crub.rubro_id = rub.id
                    crub.Insert(getConn, gettrn)
                    com.lstComisionRubro = Nothing
                    LimpiarEnumerados()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each servicio goes through DefinirComisionServicio, so it is moved off the seller's other
    ''' commissions and, with a porc of zero or less, only removed.
    ''' </summary>
    Public Sub DefinirComisionesServicios(usu As usuario, lstServ As List(Of servicio), porc As Decimal, lstLP As List(Of lista_precio))        'sirve para el btn_Comisiones 
        LimpiarEnumerados()
        For Each serv In lstServ
            DefinirComisionServicio(usu, serv, porc, lstLP)
        Next
    End Sub
    ''' <summary>
    ''' Updates only a commission already saved (id above 0). It sets porcentaje and rebuilds the
    ''' name in the same "COMISION &lt;usuario&gt; &lt;porc&gt;%" form that getComision uses, so
    ''' ObtenerInsertarComision can still find it by name. Example: porc 5 for usuario X gives
    ''' "COMISION X 5%".
    ''' </summary>
    Public Sub actualizarComisiones(com As comision, porc As Decimal, usu As usuario)
        LimpiarEnumerados()
        If Not com Is Nothing AndAlso com.id > 0 Then
            With com
                .porcentaje = porc
                .nombre = "COMISION " & usu.usuario & " " & porc & "%"
                .InsertUpdate(getConn, gettrn)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Loads the rows for this commission and user; when any of them has a comision_id above 0, it
    ''' stamps FechaHoy as fecha_baja on the first row returned and saves it with InsertUpdate.
    ''' Nothing happens when no row is returned.
    ''' </summary>
    Public Sub bajaUsuarioComision(com As comision, usu As usuario)
        LimpiarEnumerados()
        Dim lstUsuCom As New List(Of usuario_comision)
        lstUsuCom = usuario_comision.FillListByUsuCom(com.id, usu.id, getConn)
        If lstUsuCom.Any Then
            If lstUsuCom.Exists(Function(c) c.comision_id > 0) Then
                With lstUsuCom.First
                    .fecha_baja = ClsVariablesSesion.Instancia.FechaHoy
                    .InsertUpdate(getConn, gettrn)
                End With
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds an unsaved commission with porcentaje, a name of the form "COMISION &lt;usuario&gt;
    ''' &lt;porc&gt;%" and one comision_lista_precio per price list carrying only lista_precio_id;
    ''' ObtenerInsertarComision fills their comision_id after the insert. A porc of zero or less
    ''' returns Nothing.
    ''' </summary>
    Public Function getComision(usu As usuario, porc As Double, lstLP As List(Of lista_precio)) As comision
        If porc > 0 Then
            Dim CoLoad As New comision
            CoLoad.porcentaje = porc

            CoLoad.nombre = "COMISION " & usu.usuario & " " & porc & "%"

            For Each lp As lista_precio In lstLP
                Dim clp As New comision_lista_precio
                clp.lista_precio_id = lp.id
                CoLoad.lstComisionListaPrecio.Add(clp)
            Next
            Return CoLoad
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies commissions onto usuDestino: for each distinct comision in lstUsuarioComisionCopia,
    ''' every rubro and servicio is applied to the destination with the source porcentaje and the
    ''' source's price lists. Because this goes through DefinirComisionRubro and
    ''' DefinirComisionServicio, each item is also moved off the destination's other commissions.
    ''' </summary>
    Public Sub PegarComisiones(usuDestino As usuario, lstUsuComCopia As List(Of usuario_comision))

        LimpiarEnumerados()
        'RECORRER LAS COMISIONES

        For Each comis In (From uc In lstUsuarioComisionCopia Group By comision_id = uc.comision_id Into Group Select Group.First.Comision).ToList
            ' Price lists come from the source commission, so the destination's commission is
            ' found or created with the same set of lista_precio ids.
            Dim lstLP As List(Of lista_precio) = (From x In comis.lstComisionListaPrecio Select x.Lista_precio).ToList
            For Each cr In comis.lstComisionRubro
                DefinirComisionRubro(usuDestino, cr.Rubro, comis.porcentaje, lstLP, 0)
            Next
            For Each cs In comis.lstComisionServicio
                DefinirComisionServicio(usuDestino, cs.Servicio, comis.porcentaje, lstLP)
            Next
        Next
        ' Clears the destination's in-memory user-commission list after all writes.
        usuDestino.lst_UsuarioComision = Nothing
        LimpiarEnumerados()
    End Sub
    ''' <summary>
    ''' Returns the seller's own commission with the same name and price lists when there is one;
    ''' else builds the commission through getComision and inserts it. The comision row
    ''' goes first so its id can fill usuario_comision and the price-list links. Returns Nothing
    ''' when porc is zero or less.
    ''' </summary>
    Private Function ObtenerInsertarComision(usu As usuario, porc As Decimal, lstLP As List(Of lista_precio)) As comision
        Dim com As comision
        com = getComision(usu, porc, lstLP)

        If com Is Nothing Then Return Nothing
        Dim ids As List(Of Integer) = (From x In lstLP Select x.id).ToList
        ' An existing row matches only when it is active, has the same name and porcentaje, and
        ' its price-list ids equal lstLP's as sets, checked both ways. Example: lstLP ids {1, 2}
        ' match stored {2, 1} but not {1} or {1, 2, 3}.
        Dim usuComExistente As usuario_comision = usu.lst_UsuarioComision.Find(Function(uc) Not uc.vBaja AndAlso uc.Comision.nombre = com.nombre AndAlso uc.Comision.porcentaje = porc AndAlso Not uc.Comision.lstComisionListaPrecio.Exists(Function(x) Not ids.Contains(x.lista_precio_id)) AndAlso Not ids.Exists(Function(y) Not uc.Comision.lstComisionListaPrecio.Exists(Function(x) x.lista_precio_id = y)))
        If usuComExistente IsNot Nothing Then Return usuComExistente.Comision
        'GUARDAR LA COMISION
        If com.id = 0 Then
            ' The comision is inserted first because its new id is copied into the
            ' usuario_comision row and into every price-list link below.
            com.Insert(getConn, gettrn)
            'GUARDAR A USUARIO_COMISION

            Dim usuC As New usuario_comision
            usuC.usuario_id = usu.id
            usuC.comision_id = com.id
            usuC.Comision = com
            usuC.Insert(getConn, gettrn)

            'GUARDO A COMISION_LISTA_PRECIO
            usu.lst_UsuarioComision = Nothing
            For Each CP In com.lstComisionListaPrecio
                ' Only links still without a comision_id are inserted, so links already tied to a
                ' commission are not written again.
                If CP.comision_id = 0 Then
                    CP.comision_id = com.id
                    CP.Comision = com
                    CP.Insert(getConn, gettrn)
                End If
            Next
            com.lstComisionListaPrecio = Nothing
            LimpiarEnumerados()
        End If
        Return com
    End Function
    ''' <summary>
    ''' Sets nine shared commission caches on ClsEnumerados.Instancia to Nothing; lstCondicion is
    ''' not among them. The Definir and Pegar methods call it before and after their writes.
    ''' </summary>
    Private Sub LimpiarEnumerados()
        ClsEnumerados.Instancia.lstComision = Nothing
        ClsEnumerados.Instancia.lstUsuarioComision = Nothing
        ClsEnumerados.Instancia.lstComisionRubro = Nothing
        ClsEnumerados.Instancia.lstComisionServicio = Nothing
        ClsEnumerados.Instancia.lstComisionListaPrecio = Nothing
        ClsEnumerados.Instancia.lstComisionMarca = Nothing
        ClsEnumerados.Instancia.lstComisionComisionCondicion = Nothing
        ClsEnumerados.Instancia.lstComisionFormaPago = Nothing
        ClsEnumerados.Instancia.lstComisionSucursal = Nothing
    End Sub
    ''' <summary>
    ''' Moves one rubro onto the seller's commission for porc and lstLP. With porc above zero the
    ''' target commission is fetched or created; the rubro link is then deleted from the seller's
    ''' other commissions and finally added to the target if missing. With a porc of zero or less no
    ''' target is fetched, so the rubro is only removed and nothing is inserted.
    ''' </summary>
    Private Sub DefinirComisionRubro(usu As usuario, rub As rubro, porc As Decimal, lstLP As List(Of lista_precio),
    Optional IDComision As Integer = 0)        'sirve para el btn_Comisiones 

        Dim com As New comision
        If porc > 0 Then
            com = ObtenerInsertarComision(usu, porc, lstLP)
            If com Is Nothing Then Exit Sub
            If com.id = 0 Then Exit Sub
        End If
        'AGREGO AL USUARIO UNA COMISION

        Dim crub As comision_rubro
        ' The seller's commissions are taken once per comision_id, leaving out the target.
        For Each usCom As comision In (From uc In usu.lst_UsuarioComision Where uc.comision_id <> com.id Group By comision_id = uc.comision_id Into Group Select Group.First.Comision).ToList
            If usCom.id > 0 Then
                crub = usCom.lstComisionRubro.Find(Function(x) x.rubro_id = rub.id)
                If Not crub Is Nothing Then

                    If lstLP.Any Then
                        Dim ids As List(Of Integer) = (From x In lstLP Select x.id).ToList
                        ' When lstLP has entries, a commission whose price-list set differs from
                        ' lstLP keeps its rubro; with an empty lstLP the rubro is removed from
                        ' every other commission of the seller. Example: lstLP {1} leaves a
                        ' commission with {1, 2} untouched.
                        If usCom.lstComisionListaPrecio.Exists(Function(x) Not ids.Contains(x.lista_precio_id)) OrElse ids.Exists(Function(y) Not usCom.lstComisionListaPrecio.Exists(Function(x) x.lista_precio_id = y)) Then Continue For
                    End If
                    crub.Delete(getConn, gettrn)
                    LimpiarEnumerados()
                    'NUEVO CODIGO PARA BORRAR USUARIO_COMISION
                    crub.Comision.lstComisionRubro = Nothing
                    ' The emptiness check below reads these lists again right after they are set
                    ' to Nothing, so it relies on the commission's properties filling them on
                    ' read.
                    crub.Comision.lstComisionServicio = Nothing
                    ' A commission left with no rubros, no servicios and no other user is removed
                    ' child-first: the seller's usuario_comision, then its price-list links, then
                    ' the comision row itself.
                    If crub.Comision.lstComisionRubro.Count = 0 And crub.Comision.lstComisionServicio.Count = 0 And Not crub.Comision.lstUsuarioComision.Exists(Function(x) x.usuario_id <> usu.id) Then
                        Dim usuCom As usuario_comision = crub.Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = usu.id)
                        If Not usuCom Is Nothing Then
                            usuCom.Delete(getConn, gettrn)
                        End If
                        For Each clp In crub.Comision.lstComisionListaPrecio
                            clp.Delete(getConn, gettrn)
                        Next
                        crub.Comision.Delete(getConn, gettrn)
                        LimpiarEnumerados()
                    End If
                End If
            End If
        Next
        ' Adds the rubro to the target only if it is not already there, so repeated calls with the
        ' same arguments insert no duplicates.
        If porc > 0 Then
            If com.lstComisionRubro.Find(Function(x) x.rubro_id = rub.id) Is Nothing Then
                Dim crub2 As comision_rubro = New comision_rubro
                crub2.comision_id = com.id
                crub2.Comision = com
                crub2.rubro_id = rub.id
                crub2.Insert(getConn, gettrn)
                com.lstComisionRubro = Nothing
                LimpiarEnumerados()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same move as DefinirComisionRubro, but for a servicio, and the servicio is removed from
    ''' every other commission of the seller whatever their price lists.
    ''' </summary>
    Private Sub DefinirComisionServicio(usu As usuario, serv As servicio, porc As Decimal, lstLP As List(Of lista_precio))        'sirve para el btn_Comisiones 

        Dim com As New comision
        If porc > 0 Then
            com = ObtenerInsertarComision(usu, porc, lstLP)
            If com Is Nothing OrElse com.id = 0 Then Exit Sub
        End If
        'AGREGO AL USUARIO UNA COMISION
        Dim css As comision_servicio
        ' The seller's commissions once per comision_id, leaving out the target.
        For Each usCom As comision In (From uc In usu.lst_UsuarioComision Where uc.comision_id <> com.id Group By comision_id = uc.comision_id Into Group Select Group.First.Comision).ToList
            css = usCom.lstComisionServicio.Find(Function(x) x.servicio_id = serv.id)
            If Not css Is Nothing Then

                css.Delete(getConn, gettrn)
                LimpiarEnumerados()
                'NUEVO CODIGO PARA BORRAR USUARIO_COMISION
                css.Comision.lstComisionRubro = Nothing
                css.Comision.lstComisionServicio = Nothing
                ' Same removal of an emptied commission as in DefinirComisionRubro.
                If css.Comision.lstComisionRubro.Count = 0 And css.Comision.lstComisionServicio.Count = 0 And Not css.Comision.lstUsuarioComision.Exists(Function(x) x.usuario_id <> usu.id) Then
                    Dim usuCom As usuario_comision = css.Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = usu.id)
                    If Not usuCom Is Nothing Then
                        usuCom.Delete(getConn, gettrn)
                    End If
                    For Each clp In css.Comision.lstComisionListaPrecio
                        clp.Delete(getConn, gettrn)
                    Next
                    css.Comision.Delete(getConn, gettrn)
                    LimpiarEnumerados()
                End If
            End If
        Next

        If porc > 0 Then
            ' Inserts the servicio link only if the target does not already have it.
            If com.lstComisionServicio.Find(Function(x) x.servicio_id = serv.id) Is Nothing Then
                Dim css2 As comision_servicio = New comision_servicio
                css2.comision_id = com.id
                css2.Comision = com
                css2.servicio_id = serv.id

                css2.Insert(getConn, gettrn)
                com.lstComisionServicio = Nothing
                LimpiarEnumerados()
            End If
        End If
    End Sub

End Class
