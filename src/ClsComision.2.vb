' Keeps the state for editing sales commissions and writes changes back to the database through
' the session's connection and transaction. That state is a commission, its conditions and its
' links to branches, products, brands, client categories, payment forms, price lists, services and
' rubros, plus the seller who receives it. Entities carry an EstadoFila flag ("N", "U" or "D"),
' and the Persistir methods choose Insert, Update or Delete from it, so callers must set the flag
' before persisting. Rubro and role trees are built with check marks taken from the current
' Comision, and the checked rubro nodes are saved back later. For per-seller setups,
' ObtenerInsertarComision finds or creates a commission matched by name, percentage and exact
' price-list set, and the Definir methods move rubros or services onto it, deleting commissions
' left empty. After each write, LimpiarEnumerados clears the shared ClsEnumerados caches so later
' reads reload them.
Option Compare Text
Imports modEntities

''' <summary>
''' Because of Option Compare Text, every String comparison with = in this class ignores case. For
''' example, an EstadoFila of "n" matches "N", and the commission-name match in
''' ObtenerInsertarComision is case-insensitive.
''' </summary>
Public Class ClsComision
    Inherits modEntities.ClsMain
    ''' <summary>
    ''' Backing fields for lazily created properties. Each getter builds an empty entity on first
    ''' read, so callers never receive Nothing; assigning Nothing only makes the next read create a
    ''' fresh empty object.
    ''' </summary>
    Private _vendedor As usuario
    Private _condicion As comision_condicion
    Private _comision As comision
    Private _Comision_sucursal As comision_sucursal
    Private _Comision_producto As comision_producto
    Private _Comision_marca As comision_marca

    ''' <summary>
    ''' Seller whose lst_UsuarioComision list AsignarComision edits in memory.
    ''' </summary>
    Property Vendedor As usuario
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
    Property Condicion As comision_condicion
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
    ''' Commission being configured. chkRubro and chkUsuario read its link lists, and
    ''' PersistirConfigurarComision stamps its id on every link row it inserts, so it must already
    ''' have an id before that method runs.
    ''' </summary>
    Property Comision As comision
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
    Property Comision_sucursal As comision_sucursal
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

    Property Comision_producto As comision_producto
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

    Property Comision_marca As comision_marca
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

    Private _UsuarioSel As usuario
    Property UsuarioSel As usuario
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
    Property Comision_ClienteCategoria As comision_cliente_categoria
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
    Property Comision_FormaPago As comision_forma_pago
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
    Property Comision_ListaPrecio As comision_lista_precio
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
    Property Comision_Servicio As comision_servicio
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


    Private _Usuario_Comision As usuario_comision
    Property Usuario_Comision As usuario_comision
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
    ''' Reads come from the shared ClsEnumerados catalog on every call. GetArbolRubros walks this
    ''' list and writes DescripcionModif onto the catalog objects themselves.
    ''' </summary>
    Property lst_Rubro As List(Of rubro)
        Get
            Return ClsEnumerados.Instancia.lst_Rubro
        End Get
        Set(value As List(Of rubro))
            _lst_Rubro = value
        End Set
    End Property

    Private _lst_Vendedor As List(Of usuario)
    Property lst_Vendedor As List(Of usuario)
        Get
            If _lst_Vendedor Is Nothing Then
                _lst_Vendedor = New List(Of usuario)
            End If
            ' Rebuilt from the shared user catalog on every read, so anything stored through the
            ' setter is replaced at the next get. A user qualifies when any of its own role links
            ' points to a role named vendedor, compared case-insensitively.
            _lst_Vendedor = (From u In ClsEnumerados.Instancia.lst_Usuario
                            Where (From us In u.lst_UsuarioRol
                                    Where us.Rol.nombre.ToLower = "vendedor"
                                    Select us.usuario_id).Contains(u.id)
                            Select u).ToList
            Return _lst_Vendedor
        End Get
        Set(value As List(Of usuario))
            _lst_Vendedor = value
        End Set
    End Property

    Private _lstUsuarioConComisiones As List(Of usuario)
    ''' <summary>
    ''' Filled by CargarListaUsuariosConComisiones.
    ''' </summary>
    Property lstUsuarioConComisiones As List(Of usuario)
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
    ''' then turns into journal lines. Both methods walk this same list, so it must not change
    ''' between the two steps.
    ''' </summary>
    Property lstComisionAdevengar As List(Of comision_devengada)
        Get
            If _lstComisionAdevengar Is Nothing Then
                _lstComisionAdevengar = New List(Of comision_devengada)
            End If
            Return _lstComisionAdevengar
        End Get
        Set(value As List(Of comision_devengada))
            _lstComisionAdevengar = value
        End Set
    End Property
    Private _lst_ComisionCondicionSuperada As List(Of comision_condicion)
    Property lst_ComisionCondicionSuperada As List(Of comision_condicion)
        Get
            If _lst_ComisionCondicionSuperada Is Nothing Then
                _lst_ComisionCondicionSuperada = New List(Of comision_condicion)
            End If
            Return _lst_ComisionCondicionSuperada
        End Get
        Set(value As List(Of comision_condicion))
            _lst_ComisionCondicionSuperada = value
        End Set
    End Property
    Private _lstUsuarioComisionCopia As List(Of usuario_comision)
    ''' <summary>
    ''' PegarComisiones reads the commissions to copy from this property.
    ''' </summary>
    Property lstUsuarioComisionCopia As List(Of usuario_comision)
        Get
            If _lstUsuarioComisionCopia Is Nothing Then
                _lstUsuarioComisionCopia = New List(Of usuario_comision)
            End If
            Return _lstUsuarioComisionCopia
        End Get
        Set(value As List(Of usuario_comision))
            _lstUsuarioComisionCopia = value
        End Set
    End Property

    Private _lstRubrosSel As List(Of rubro)
    Property lstRubrosSel As List(Of rubro)
        Get
            If _lstRubrosSel Is Nothing Then
                _lstRubrosSel = New List(Of rubro)
            End If
            Return _lstRubrosSel
        End Get
        Set(value As List(Of rubro))
            _lstRubrosSel = value
        End Set
    End Property

    Private _lstServiciosSel As List(Of servicio)
    Property lstServiciosSel As List(Of servicio)
        Get
            If _lstServiciosSel Is Nothing Then
                _lstServiciosSel = New List(Of servicio)
            End If
            Return _lstServiciosSel
        End Get
        Set(value As List(Of servicio))
            _lstServiciosSel = value
        End Set
    End Property

    Private _lstListaPrecioSel As List(Of lista_precio)
    Property lstListaPrecioSel As List(Of lista_precio)
        Get
            If _lstListaPrecioSel Is Nothing Then
                _lstListaPrecioSel = New List(Of lista_precio)
            End If
            Return _lstListaPrecioSel
        End Get
        Set(value As List(Of lista_precio))
            _lstListaPrecioSel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the seller ends up with an active link to Comision, and False when the
    ''' request is refused. The rule kept is at most one active (vBaja False) link per commission
    ''' tipo. Nothing is saved here; PersisitirUsuarioComision writes the links later. Example: the
    ''' seller has an inactive link to commission 5 (tipo 2) and an active link to commission 7
    ''' (tipo 2). Assigning commission 5 reaches the check on the next branch, finds the active tipo
    ''' 2 link and returns False.
    ''' </summary>
    Function AsignarComision(Comision As comision) As Boolean
        ' A link to this commission already exists. It can only be reactivated, and only when it
        ' is currently inactive; an active link returns False.
        If Vendedor.lst_UsuarioComision.Exists(Function(x) x.comision_id = Comision.id) Then
            If Vendedor.lst_UsuarioComision.Find(Function(x) x.comision_id = Comision.id).vBaja = True Then
                If Not Vendedor.lst_UsuarioComision.Exists(Function(x) x.Comision.tipo = Comision.tipo AndAlso x.vBaja = False) Then
                    ' Reactivation resets fecha_baja to the fixed 1900-01-01 date on the existing
                    ' link instead of adding a second row for the same commission.
                    Vendedor.lst_UsuarioComision.Find(Function(x) x.comision_id = Comision.id).fecha_baja = CDate("1900-01-01 00:00:00")
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            ' No link exists yet. A new one is added only if no other active commission of the
            ' same tipo is present.
            If Vendedor.lst_UsuarioComision.Exists(Function(x) x.Comision.tipo = Comision.tipo AndAlso x.vBaja = False) Then
                Return False
            Else
                Dim UsuComision As New usuario_comision
                UsuComision.Comision = Comision
                UsuComision.comision_id = Comision.id
                UsuComision.usuario_id = Vendedor.id
                ' The "N" flag makes the later InsertUpdate treat this link as a new row;
                ' comision_id and usuario_id are copied so the row can be written without reading
                ' the navigation objects.
                UsuComision.EstadoFila = "N"
                Vendedor.lst_UsuarioComision.Add(UsuComision)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Flattens the rubro tree depth-first, so each rubro is followed directly by all its
    ''' descendants. DescripcionModif holds the path text. Example: called with Id 0 and Separador
    ''' "", a root "A" gets "A" and its child "B" gets "A -&gt; B". The recursion assumes the parent
    ''' links form a tree; a cycle would recurse without end.
    ''' </summary>
    Function GetArbolRubros(Id As Integer, Separador As String) As List(Of rubro)
        Dim lista_rubro As New List(Of rubro)
        For Each objeto_rubro In (From objeto In lst_Rubro Where objeto.rubro_padre_id = Id Select objeto).ToList
            objeto_rubro.DescripcionModif = Separador & objeto_rubro.descripcion
            lista_rubro.Add(objeto_rubro)
            lista_rubro.AddRange(GetArbolRubros(objeto_rubro.id, objeto_rubro.DescripcionModif & " -> "))
        Next
        Return lista_rubro
    End Function

    ''' <summary>
    ''' Roots are rubros with rubro_padre_id 0, and crearHijos adds their descendants recursively.
    ''' Nodes are appended without clearing TrV first, so the caller passes an empty tree. chkRubro
    ''' both sets each check mark and flags the rubro's EstadoFila.
    ''' </summary>
    Sub ArmarArbolRubros(TrV As TreeView, LstRubro As List(Of rubro))
        Dim nodoactual As TreeNode
        For Each objRubro As rubro In (From objeto As rubro In LstRubro Where objeto.rubro_padre_id = 0 Select objeto).ToList
            nodoactual = New TreeNode
            nodoactual.Tag = objRubro
            nodoactual.Checked = chkRubro(objRubro)
            nodoactual.Text = objRubro.descripcion
            TrV.Nodes.Add(nodoactual)
            crearHijos(nodoactual, LstRubro)
        Next
    End Sub
    ''' <summary>
    ''' Clears the tree and builds one top node per role, with one child node per user joined
    ''' through usuario_rol. A user with two roles therefore appears under each role. Each user's
    ''' check mark and EstadoFila come from chkUsuario against Comision.
    ''' </summary>
    Sub ArmarArbolRoles(TrV As TreeView, LstRol As List(Of rol), LstUsuario As List(Of usuario), LstUsuarioRol As List(Of usuario_rol))
        TrV.Nodes.Clear()
        TrV.CheckBoxes = True
        For Each objRol As rol In LstRol
            Dim Nodo As New TreeNode
            Nodo.Tag = objRol
            Nodo.Text = objRol.nombre
            TrV.Nodes.Add(Nodo)
            For Each usuarioa As usuario In (From ur As usuario_rol In LstUsuarioRol
                                             Where ur.rol_id = objRol.id
                                             Join usu In LstUsuario
                                            On ur.usuario_id Equals usu.id
                                                 Select usu)
                Dim nodoh As New TreeNode
                nodoh.Tag = usuarioa
                nodoh.Checked = chkUsuario(usuarioa)
                nodoh.Text = usuarioa.ApeyNom
                Nodo.Nodes.Add(nodoh)
            Next
        Next
    End Sub
    Private Sub crearHijos(nodoPadre As TreeNode, LstRubro As List(Of rubro))
        Dim nodohijo As New TreeNode
        ' Because of the > 0 test, a node whose rubro has id 0 gets no children, so rubros with
        ' parent 0 appear only as roots.
        For Each subobjeto As rubro In (From objeto As rubro In LstRubro Where objeto.rubro_padre_id = CType(nodoPadre.Tag, rubro).id And objeto.rubro_padre_id > 0 Select objeto).ToList
            ' Nodes.Add(text) returns the created node, which gets its tag and check state before
            ' the recursion fills its children.
            nodohijo = nodoPadre.Nodes.Add(subobjeto.descripcion) 'SE CARGA EL VALOR EN EL NODO.
            nodohijo.Tag = subobjeto
            nodohijo.Checked = chkRubro(subobjeto)
            crearHijos(nodohijo, LstRubro) 'LLAMAMOS DE MANERA RECURSIVA
        Next
    End Sub
    ''' <summary>
    ''' Side effect: every rubro shown in the tree is flagged "U" if Comision already links it and
    ''' "N" otherwise. These may be the shared catalog objects, so the flag persists beyond the
    ''' tree.
    ''' </summary>
    Private Function chkRubro(r As rubro) As Boolean
        If Not Comision.lstComisionRubro.Find(Function(x) x.rubro_id = r.id) Is Nothing Then
            r.EstadoFila = "U"
            Return True
        Else
            r.EstadoFila = "N"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same pattern as chkRubro, checking the user against Comision.lstUsuarioComision and flagging
    ''' EstadoFila to match.
    ''' </summary>
    Private Function chkUsuario(u As usuario) As Boolean
        If Not Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = u.id) Is Nothing Then
            u.EstadoFila = "U"
            Return True
        Else
            u.EstadoFila = "N"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the freshly computed lst_Vendedor unless the caller passes a non-empty list; an empty
    ''' list falls back to lst_Vendedor. Every usuario_comision of each user goes through
    ''' InsertUpdate within the session transaction, whether or not it changed. This pairs with
    ''' AsignarComision, which only edits the lists in memory.
    ''' </summary>
    Sub PersisitirUsuarioComision(Optional lstUsuariosVendedor As List(Of usuario) = Nothing)
        Dim lstUsuarios As New List(Of usuario)
        lstUsuarios = lst_Vendedor
        If lstUsuariosVendedor IsNot Nothing AndAlso lstUsuariosVendedor.Any Then
            lstUsuarios = lstUsuariosVendedor
        End If
        For Each usu In lstUsuarios
            For Each uc In usu.lst_UsuarioComision
                uc.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Saves the configuration of an already inserted Comision. Condition links are diffed against
    ''' the grid; the other link lists are written by their EstadoFila; the rubro links are all
    ''' deleted and rebuilt from the checked tree nodes. On failure the caller gets a plain
    ''' Exception carrying only the message, and the lstComision cache is not cleared because that
    ''' line sits after the Try block.
    ''' </summary>
    Sub PersistirConfigurarComision(dgvCondicion As DataGridView, TrV As TreeView)
        Try
            If Not dgvCondicion Is Nothing Then
                For Each row As DataGridViewRow In dgvCondicion.Rows
                    Dim objeto As comision_condicion
                    objeto = row.DataBoundItem
                    ' A checked row whose condition is flagged "N" gets a new join row; a checked
                    ' row flagged "U" is taken as already linked and skipped.
                    If CBool(row.Cells("chkCondicion").Value) Then
                        If objeto.EstadoFila = "N" Then
                            Dim CC As New comision_comision_condicion
                            CC.comision_condicion_id = objeto.id
                            CC.comision_id = Comision.id
                            CC.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If
                    ElseIf row.Cells("chkCondicion").Value = False And objeto.EstadoFila = "U" Then
                        Dim CC As comision_comision_condicion
                        CC = objeto.lstComision_ComisionCondicion.Find(Function(x) x.comision_condicion_id = objeto.id AndAlso x.comision_id = Comision.id)
                        CC.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                Next
            End If
            ' Pattern repeated for each link list below: "N" rows copy the foreign id from the
            ' navigation object and the commission id, then insert; "D" rows are deleted; rows
            ' with any other flag are left untouched.
            For Each ComMarca In Comision.lstComisionMarca
                With ComMarca
                    If .EstadoFila = "N" Then
                        .marca_id = ComMarca.Marca.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each ComSucursal In Comision.lstComisionSucursal
                With ComSucursal
                    If .EstadoFila = "N" Then
                        .sucursal_id = ComSucursal.Sucursal.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each ComProducto In Comision.lstComisionProducto
                With ComProducto
                    If .EstadoFila = "N" Then
                        .producto_id = ComProducto.Producto.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each ClienteCategoria In Comision.lstComisionClienteCategoria
                With ClienteCategoria
                    If .EstadoFila = "N" Then
                        .cliente_categoria_id = ClienteCategoria.Cliente_Categoria.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each ComServicio In Comision.lstComisionServicio
                With ComServicio
                    If .EstadoFila = "N" Then
                        .servicio_id = ComServicio.Servicio.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each FP In Comision.lstComisionFormaPago
                With FP
                    If .EstadoFila = "N" Then
                        .forma_pago_id = FP.Forma_pago.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            For Each LP In Comision.lstComisionListaPrecio
                With LP
                    If .EstadoFila = "N" Then
                        .lista_precio_id = LP.Lista_precio.id
                        .comision_id = Comision.id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    ElseIf .EstadoFila = "D" Then
                        .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End If
                End With
            Next
            ' Every stored rubro link is deleted first, and PersistirNodosCheckeados then inserts
            ' one link per checked node, so the tree's check marks fully replace the saved set.
            For Each rub In Comision.lstComisionRubro
                rub.Delete(getConn, gettrn)
            Next
            PersistirNodosCheckeados(TrV.Nodes)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ClsEnumerados.Instancia.lstComision = Nothing
    End Sub

    ''' <summary>
    ''' Dispatches on the commission's EstadoFila; any other flag writes nothing. The lstComision
    ''' cache is cleared in every case.
    ''' </summary>
    Sub PersistirComision()
        With Comision
            If .EstadoFila = "N" Then
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "U" Then
                .Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            ElseIf .EstadoFila = "D" Then
                .Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
        End With
        ClsEnumerados.Instancia.lstComision = Nothing
    End Sub


    ''' <summary>
    ''' Same dispatch for the single Usuario_Comision. It is separate from
    ''' PersisitirUsuarioComision, which pushes whole seller lists through InsertUpdate.
    ''' </summary>
    Sub PersistirUsuarioComision()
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
    ''' Runs on the session connection without the session transaction. It keeps the shared
    ''' lstCondicion cache in step by adding the condition after an insert and removing it after a
    ''' delete.
    ''' </summary>
    Sub PersistirCondicion()
        With Condicion
            If .EstadoFila = "N" Then
                .Insert(ClsVariablesSesion.Instancia.getConn)
                ClsEnumerados.Instancia.lstCondicion.Add(Condicion)
            ElseIf .EstadoFila = "U" Then
                .Update(ClsVariablesSesion.Instancia.getConn)
            ElseIf .EstadoFila = "D" Then
                .Delete(ClsVariablesSesion.Instancia.getConn)
                ClsEnumerados.Instancia.lstCondicion.Remove(Condicion)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Walks the whole tree, descending into children even under an unchecked parent, so a checked
    ''' child is saved on its own. Each checked node inserts one comision_rubro for Comision.
    ''' </summary>
    Private Sub PersistirNodosCheckeados(Nodos As TreeNodeCollection)
        For Each Nodo As TreeNode In Nodos
            If Nodo.Checked Then
                Dim COTO = New comision_rubro
                Dim Rub = New rubro
                Rub = CType(Nodo.Tag, rubro)
                COTO.rubro_id = Rub.id
                COTO.comision_id = Comision.id
                COTO.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
            PersistirNodosCheckeados(Nodo.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' FillListGroupUsuario supplies usuario_comision rows. A row is kept when its user has at
    ''' least one branch belonging to the session's company, and the result is ordered by user id; a
    ''' user appears once per row kept.
    ''' </summary>
    Sub CargarListaUsuariosConComisiones()
        lstUsuarioConComisiones = (From uc In usuario_comision.FillListGroupUsuario(getConn)
                        Where (From us In uc.Usuario.lst_UsuarioSucursal
                            Where us.Sucursal.empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                            Select us.usuario_id).Contains(uc.usuario_id)
                        Select uc.Usuario).OrderBy(Function(u) u.id).ToList
    End Sub

    ''' <summary>
    ''' Returns a placeholder entry with id 0 first, then the company's branches from the shared
    ''' catalog.
    ''' </summary>
    Function CargarSucursales() As List(Of sucursal)
        Dim lstSucursal As New List(Of sucursal)
        Dim suc As New sucursal
        suc.id = 0
        suc.nombre = "-- TODAS LAS SUCURSALES --"
        lstSucursal.Add(suc)
        lstSucursal.AddRange((From su In ClsEnumerados.Instancia.lst_Sucursal Where su.empresa_id = ClsVariablesSesion.Instancia.Empresa.id))
        Return lstSucursal
    End Function

    ''' <summary>
    ''' Subtracts two deductions from monto. The first is 2.5% or 3.5%, depending on the branch
    ''' locality name. The second multiplies monto by truncate(monto / 1000) times 0.378. Example
    ''' with 2500 and another locality: 87.5 and 2500 × (2 × 0.378) = 1890, giving 522.5. Below 1000
    ''' the second deduction is 0.
    ''' </summary>
    Private Function DescontarOtrosImpuestos(monto As Decimal, objSucursal As sucursal, Optional lstSuc As List(Of sucursal) = Nothing) As Decimal
        Dim multimunici As Decimal = 0
        Dim multiprovin As Decimal = 0
        If objSucursal.Localidad.nombre.ToUpper = "CORRIENTES" Then
            multimunici = monto * 0.025
        Else
            multimunici = monto * 0.035
        End If
        multiprovin = Math.Truncate(monto / 1000)
        multiprovin = multiprovin * 0.378
        multiprovin = monto * multiprovin
        Return monto - multimunici - multiprovin
    End Function

    ''' <summary>
    ''' Creates one proceso row for the run, stamps its id and today's date on every accrual,
    ''' inserts them, then posts the journal lines, all through getConn and gettrn. Each accrual
    ''' takes p.id after p.Insert has run.
    ''' </summary>
    Sub PersistirComisionesADevengar()
        Try
            Dim p As New proceso("DEVENGAR COMISION", "", Nothing, "")
            p.fecha_operacion = FechaHoy
            p.Insert(getConn, gettrn)
            For Each ComDevengada In lstComisionAdevengar
                With ComDevengada
                    .proceso_id = p.id
                    .fecha = FechaHoy
                    .Insert(getConn, gettrn)
                End With
            Next
            DeventamientoComisionContable()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' For each accrual, adds two journal lines with the same amount: one on the commission's
    ''' cuenta_id with the amount in the third constructor argument, and one on that account's
    ''' acobrar with it in the second. Example: importe 150 gives (cuenta_id, 0, 150) and (acobrar,
    ''' 150, 0). AsientoContable then posts the whole list together. Each line reads proceso_id as
    ''' set by PersistirComisionesADevengar.
    ''' </summary>
    Sub DeventamientoComisionContable()
        Dim diario As libro_diario
        Dim lstDiario As New List(Of libro_diario)
        Dim cuenta_id As Integer = 0
        Dim importe As Decimal = 0
        For Each CD In lstComisionAdevengar
            With CD
                cuenta_id = CD.Comision.cuenta_id
                diario = New libro_diario(cuenta_id, 0, CD.importe, True, FechaHoy, CD.proceso_id, CD.usuario_id, 1, True, "", 0, 0)
                lstDiario.Add(diario)
                cuenta_id = CD.Comision.Cuenta.acobrar
                diario = New libro_diario(cuenta_id, CD.importe, 0, True, FechaHoy, CD.proceso_id, CD.usuario_id, 1, True, "", 0, 0)
                lstDiario.Add(diario)
            End With
        Next
        libro_diario.AsientoContable(lstDiario, getConn, gettrn)
    End Sub

    ''' <summary>
    ''' For each rubro, gets or creates the seller's commission for porc and the price lists, then
    ''' links the rubro if it is not already linked. It does nothing when porc is zero or less, and
    ''' stops at the first rubro for which no saved commission is obtained. Unlike
    ''' DefinirComisionRubro, it does not remove the rubro from the seller's other commissions.
    ''' </summary>
    Sub DefinirComisionesRubros(usu As usuario, lstRub As List(Of rubro), porc As Decimal, lstLP As List(Of lista_precio), Optional IDcomision As Integer = 0)
        LimpiarEnumerados()
        For Each rub In lstRub
            If porc > 0 Then
                Dim com As New comision
                com = ObtenerInsertarComision(usu, porc, lstLP)
                If com Is Nothing OrElse com.id = 0 Then
                    Exit For
                End If
                Dim com_rub As comision_rubro = com.lstComisionRubro.Find(Function(x) x.rubro_id = rub.id)
                If com_rub Is Nothing Then
                    com_rub = New comision_rubro
                    com_rub.comision_id = com.id
                    com_rub.Comision = com
                    com_rub.rubro_id = rub.id
                    com_rub.Insert(getConn, gettrn)
                    ' Cleared together with the shared caches so later lookups do not use the
                    ' rubro list held from before the insert.
                    com.lstComisionRubro = Nothing
                    LimpiarEnumerados()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each service goes through DefinirComisionServicio, which also removes it from the seller's
    ''' other commissions.
    ''' </summary>
    Sub DefinirComisionesServicios(usu As usuario, lstServ As List(Of servicio), porc As Decimal, lstLP As List(Of lista_precio))
        LimpiarEnumerados()
        For Each serv In lstServ
            DefinirComisionServicio(usu, serv, porc, lstLP)
        Next
    End Sub

    ''' <summary>
    ''' Only saved commissions (id &gt; 0) are changed. The name is rebuilt with the pattern
    ''' getComision uses, so the name match in ObtenerInsertarComision keeps working at the new
    ''' percentage. Example: usuario "v1" and porc 5 give "COMISION v1 5%". The number is converted
    ''' with the current culture's format.
    ''' </summary>
    Sub actualizarComisiones(com As comision, porc As Decimal, usu As usuario)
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
    ''' Loads the link rows for this commission and user. When any row has a comision_id above 0,
    ''' the first row returned gets today's session date as fecha_baja and is saved.
    ''' </summary>
    Sub bajaUsuarioComision(com As comision, usu As usuario)
        LimpiarEnumerados()
        Dim lstUsuCom As New List(Of usuario_comision)
        lstUsuCom = usuario_comision.FillListByUsuCom(com.id, usu.id, getConn)
        If lstUsuCom.Any AndAlso lstUsuCom.Exists(Function(c) c.comision_id > 0) Then
            With lstUsuCom.First
                .fecha_baja = ClsVariablesSesion.Instancia.FechaHoy
                .InsertUpdate(getConn, gettrn)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds an unsaved commission, named "COMISION &lt;usuario&gt; &lt;porc&gt;%", with one
    ''' unsaved price-list link per given list. Returns Nothing when porc is zero or less.
    ''' </summary>
    Function getComision(usu As usuario, porc As Double, lstLP As List(Of lista_precio)) As comision
        If porc > 0 Then
            Dim com As New comision
            com.porcentaje = porc
            com.nombre = "COMISION " & usu.usuario & " " & porc & "%"
            For Each LP In lstLP
                Dim COMLP As New comision_lista_precio
                COMLP.lista_precio_id = LP.id
                com.lstComisionListaPrecio.Add(COMLP)
            Next
            Return com
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes each distinct commission in the copy list once, by grouping on comision_id. Each rubro
    ''' and service it holds is recreated on the destination seller with the same percentage and
    ''' price lists, and the Definir methods also remove them from the destination's other
    ''' commissions. Afterwards the destination's link list and the caches are reset so they reload.
    ''' </summary>
    Sub PegarComisiones(usuDestino As usuario, lstUsuComCopia As List(Of usuario_comision))
        LimpiarEnumerados()
        For Each comi In (From uc In lstUsuarioComisionCopia
                          Group uc By uc.comision_id Into Group
                          Select Group.First.Comision).ToList
            Dim lstLP As List(Of lista_precio) = (From x In comi.lstComisionListaPrecio Select x.Lista_precio).ToList
            For Each comr In comi.lstComisionRubro
                DefinirComisionRubro(usuDestino, comr.Rubro, comi.porcentaje, lstLP)
            Next
            For Each coms In comi.lstComisionServicio
                DefinirComisionServicio(usuDestino, coms.Servicio, comi.porcentaje, lstLP)
            Next
        Next
        usuDestino.lst_UsuarioComision = Nothing
        LimpiarEnumerados()
    End Sub

    ''' <summary>
    ''' Reuses an active, saved commission of the seller with the same name and percentage whose
    ''' price-list ids equal the requested ones as sets. Both directions are tested: {1,2} matches a
    ''' commission holding {2,1}, while {1} does not match {1,2}.
    ''' </summary>
    Private Function ObtenerInsertarComision(usu As usuario, porc As Decimal, lstLP As List(Of lista_precio)) As comision
        Dim com As comision = getComision(usu, porc, lstLP)
        If com Is Nothing Then
            Return Nothing
        End If
        Dim ListP = (From x In lstLP Select x.id).ToList
        Dim existente As comision = (From uc In usu.lst_UsuarioComision
                                     Where uc.vBaja = False AndAlso uc.Comision.id > 0 AndAlso uc.Comision.nombre = com.nombre AndAlso uc.Comision.porcentaje = porc AndAlso
                                         Not uc.Comision.lstComisionListaPrecio.Exists(Function(x) Not ListP.Contains(x.lista_precio_id)) AndAlso
                                         Not ListP.Exists(Function(x) Not uc.Comision.lstComisionListaPrecio.Exists(Function(y) y.lista_precio_id = x))
                                     Select uc.Comision).FirstOrDefault
        If existente IsNot Nothing Then
            com = existente
        End If
        ' getComision always returns a new object, so this branch runs only when the seller has no
        ' own commission with the same name, percentage and price lists, and then adds a new commission row.
        If com.id = 0 Then
            ' The commission row is inserted first because the user link and each price-list link
            ' copy com.id.
            com.Insert(getConn, gettrn)
            Dim uc As New usuario_comision
            uc.usuario_id = usu.id
            uc.comision_id = com.id
            uc.Comision = com
            uc.Insert(getConn, gettrn)
            ' Cleared so the seller's next lookup includes the link just inserted.
            usu.lst_UsuarioComision = Nothing
            For Each comlp In com.lstComisionListaPrecio
                ' Links built by getComision still have comision_id 0, so they are stamped here
                ' and inserted.
                If comlp.comision_id = 0 Then
                    comlp.comision_id = com.id
                    comlp.Comision = com
                    comlp.Insert(getConn, gettrn)
                End If
            Next
            com.lstComisionListaPrecio = Nothing
            LimpiarEnumerados()
        End If
        Return com
    End Function

    ''' <summary>
    ''' Clears the nine commission-related caches in ClsEnumerados so the next reads reload them
    ''' from the database. lstCondicion and the user catalog are not touched.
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
    ''' Moves a rubro onto the seller's commission for porc and lstLP. With porc of zero or less, no
    ''' target is obtained and the call only removes the rubro from the seller's other saved
    ''' commissions. When lstLP has entries, only commissions whose price-list set equals lstLP lose
    ''' the rubro; when it is empty, every other commission holding the rubro loses it.
    ''' </summary>
    Private Sub DefinirComisionRubro(usu As usuario, rub As rubro, porc As Decimal, lstLP As List(Of lista_precio), Optional IDComision As Integer = 0)
        Dim com As New comision
        If porc > 0 Then
            com = ObtenerInsertarComision(usu, porc, lstLP)
            If com Is Nothing OrElse com.id = 0 Then
                Exit Sub
            End If
        End If
        For Each CSComp As comision In (From uc In usu.lst_UsuarioComision
                                            Where Not uc.comision_id = com.id
                                            Group uc By uc.comision_id Into Group
                                            Select Group.First.Comision).ToList
            If CSComp.id > 0 Then
                Dim CR As comision_rubro = CSComp.lstComisionRubro.Find(Function(x) x.rubro_id = rub.id)
                If Not CR Is Nothing Then
                    If lstLP.Any Then
                        Dim ListP = (From x In lstLP Select x.id).ToList
                        If CSComp.lstComisionListaPrecio.Exists(Function(x) Not ListP.Contains(x.lista_precio_id)) Then
                            Continue For
                        End If
                        If ListP.Exists(Function(x) Not CSComp.lstComisionListaPrecio.Exists(Function(y) y.lista_precio_id = x)) Then
                            Continue For
                        End If
                    End If
                    CR.Delete(getConn, gettrn)
                    LimpiarEnumerados()
                    ' Cleared, after the caches, so the emptiness test that follows does not use
                    ' the lists held before the delete.
                    CR.Comision.lstComisionRubro = Nothing
                    CR.Comision.lstComisionServicio = Nothing
                    ' A commission left with no rubros and no services, and linked to no other
                    ' user, is removed completely. Example: it held only this rubro and only this
                    ' seller, so it goes; if a second seller also used it, it stays.
                    If CR.Comision.lstComisionRubro.Count = 0 And CR.Comision.lstComisionServicio.Count = 0 And Not CR.Comision.lstUsuarioComision.Exists(Function(x) Not x.usuario_id = usu.id) Then
                        Dim UsuCom As usuario_comision = CR.Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = usu.id)
                        If Not UsuCom Is Nothing Then
                            ' Child rows are deleted before the commission row: first the user
                            ' link, then the price-list links.
                            UsuCom.Delete(getConn, gettrn)
                        End If
                        For Each UCLP In CR.Comision.lstComisionListaPrecio
                            UCLP.Delete(getConn, gettrn)
                        Next
                        CR.Comision.Delete(getConn, gettrn)
                        LimpiarEnumerados()
                    End If
                End If
            End If
        Next
        ' The rubro is linked to the target commission last, unless that link already exists.
        If porc > 0 Then
            Dim CR As comision_rubro
            CR = com.lstComisionRubro.Find(Function(X) X.rubro_id = rub.id)
            If CR Is Nothing Then
                CR = New comision_rubro
                CR.comision_id = com.id
                CR.Comision = com
                CR.rubro_id = rub.id
                CR.Insert(getConn, gettrn)
                com.lstComisionRubro = Nothing
                LimpiarEnumerados()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as DefinirComisionRubro, but with no price-list comparison. The service is removed
    ''' from every other commission of the seller that holds it, and empty commissions used only by
    ''' this seller are deleted. With porc above 0, the service is then linked to the target
    ''' commission.
    ''' </summary>
    Private Sub DefinirComisionServicio(usu As usuario, serv As servicio, porc As Decimal, lstLP As List(Of lista_precio))
        Dim com As New comision
        If porc > 0 Then
            com = ObtenerInsertarComision(usu, porc, lstLP)
            If com Is Nothing OrElse com.id = 0 Then
                Exit Sub
            End If
        End If
        For Each CSComp As comision In (From uc In usu.lst_UsuarioComision
                                            Where Not uc.comision_id = com.id
                                            Group uc By uc.comision_id Into Group
                                            Select Group.First.Comision).ToList
            Dim CS As comision_servicio
            CS = CSComp.lstComisionServicio.Find(Function(X) X.servicio_id = serv.id)
            If Not CS Is Nothing Then
                CS.Delete(getConn, gettrn)
                LimpiarEnumerados()
                CS.Comision.lstComisionRubro = Nothing
                CS.Comision.lstComisionServicio = Nothing
                If CS.Comision.lstComisionRubro.Count = 0 And CS.Comision.lstComisionServicio.Count = 0 And Not CS.Comision.lstUsuarioComision.Exists(Function(x) Not x.usuario_id = usu.id) Then
                    Dim UsuCom As usuario_comision = CS.Comision.lstUsuarioComision.Find(Function(x) x.usuario_id = usu.id)
                    If Not UsuCom Is Nothing Then
                        UsuCom.Delete(getConn, gettrn)
                    End If
                    For Each UCLP In CS.Comision.lstComisionListaPrecio
                        UCLP.Delete(getConn, gettrn)
                    Next
                    CS.Comision.Delete(getConn, gettrn)
                    LimpiarEnumerados()
                End If
            End If
        Next
        If porc > 0 Then
            Dim CS As comision_servicio
            CS = com.lstComisionServicio.Find(Function(X) X.servicio_id = serv.id)
            If CS Is Nothing Then
                CS = New comision_servicio
                CS.comision_id = com.id
                CS.Comision = com
                CS.servicio_id = serv.id
                CS.Insert(getConn, gettrn)
                com.lstComisionServicio = Nothing
                LimpiarEnumerados()
            End If
        End If
    End Sub

End Class
