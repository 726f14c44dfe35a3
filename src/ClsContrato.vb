' Holds one contract being edited, along with its client, branch, service, exception and delivery
' objects, and saves or queries them through the connection and transaction inherited from
' ClsMain. PersistirContrato writes the contract and then its service lines, deliveries, loaned
' product lines and linked entities in one transaction, turns loaned-product changes into stock
' movements, and commits only if every step succeeds. The exception methods check a same-day
' cutoff time, ask for authorization once it has passed, and take the contract out of that day's
' production order or send it back in. Other methods load contracts by client and dates, by
' expiry, and by clients whose birthday fell in a recent window, and print the contract with one
' of two report layouts. Option Compare Text makes string comparisons case-insensitive, including
' the EstadoFila checks and the Select Case on the receipt type.
Option Compare Text

Imports System.Windows.Forms
Imports modEntidad.ClsEntidad
Imports modEntities.ClsVariablesSesion
Imports modFunciones.FuncUtiles
Imports modEntities.ClsMain
Imports modEstilos
Imports modFiscal.ClsFiscal
Imports modStock.ClsProductoExistencia
Imports modPermisos
Imports modEntities

''' <summary>
''' Each instance is one working set for a single contract, so callers fill Contrato and its child
''' lists before calling the persist or exception methods.
''' </summary>
Public Class ClsContrato
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' Backing fields for the entity properties below; each getter creates an empty entity on first
    ''' read, so callers never receive Nothing even after assigning Nothing.
    ''' </summary>
    Private _Contrato As contrato
    Private _Cliente As cliente
    Private _ContratoServicio As contrato_servicio
    Private _ContratoExcepcion As contrato_excepcion
    Private _ContratoExcepAux As contrato_excepcion
    Private _ContratoEntrega As contrato_entrega

    Private _ClienteSucursal As cliente_sucursal
    Private _Servicio As servicio

    ''' <summary>
    ''' Nullable, so Nothing stands for "not set"; nothing in this class reads or writes it besides
    ''' the property.
    ''' </summary>
    Private _Conciliado As Boolean?

    Public Property Conciliado As Boolean?
        Get
            Return _Conciliado
        End Get
        Set(ByVal value As Boolean?)
            _Conciliado = value
        End Set
    End Property
    ''' <summary>
    ''' A zero TimeSpan marks these as not loaded yet; the read-only properties below fill them from
    ''' stored parameters on first read.
    ''' </summary>
    Private _HoraLimiteModificacion As TimeSpan
    Private _HoraLimiteCancelacion As TimeSpan

    ''' <summary>
    ''' Result lists filled by the search methods; the list getters replace a missing list with a
    ''' new empty one.
    ''' </summary>
    Private _lstServicio As List(Of servicio)
    Private _lstClienteSucursal As List(Of cliente_sucursal)
    Private _lstContratos As New List(Of contrato)
    Private _lstContratosProxVencer As New List(Of contrato)
    Private _lstContratosVencidos As New List(Of contrato)
    Private _lstCliente As New List(Of cliente)

    Public Property Contrato() As contrato
        Get
            If _Contrato Is Nothing Then
                _Contrato = New contrato
            End If
            Return _Contrato
        End Get
        Set(ByVal Value As contrato)
            _Contrato = Value
        End Set
    End Property

    Public Property ContratoServicio() As contrato_servicio
        Get
            If _ContratoServicio Is Nothing Then
                _ContratoServicio = New contrato_servicio
            End If
            Return _ContratoServicio
        End Get
        Set(ByVal Value As contrato_servicio)
            _ContratoServicio = Value
        End Set
    End Property

    Public Property ContratoExcepcion() As contrato_excepcion
        Get
            If _ContratoExcepcion Is Nothing Then
                _ContratoExcepcion = New contrato_excepcion
            End If
            Return _ContratoExcepcion
        End Get
        Set(ByVal Value As contrato_excepcion)
            _ContratoExcepcion = Value
        End Set
    End Property

    Public Property ContratoExcepAux() As contrato_excepcion
        Get
            If _ContratoExcepAux Is Nothing Then
                _ContratoExcepAux = New contrato_excepcion
            End If
            Return _ContratoExcepAux
        End Get
        Set(ByVal Value As contrato_excepcion)
            _ContratoExcepAux = Value
        End Set
    End Property

    Public Property ContratoEntrega() As contrato_entrega
        Get
            If _ContratoEntrega Is Nothing Then
                _ContratoEntrega = New contrato_entrega
            End If
            Return _ContratoEntrega
        End Get
        Set(ByVal Value As contrato_entrega)
            _ContratoEntrega = Value
        End Set
    End Property

    Public Property Cliente() As cliente
        Get
            If _Cliente Is Nothing Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
        Set(ByVal Value As cliente)
            _Cliente = Value
        End Set
    End Property

    Public Property ClienteSucursal() As cliente_sucursal
        Get
            If _ClienteSucursal Is Nothing Then
                _ClienteSucursal = New cliente_sucursal
            End If
            Return _ClienteSucursal
        End Get
        Set(ByVal Value As cliente_sucursal)
            _ClienteSucursal = Value
        End Set
    End Property

    Public Property Servicio() As servicio
        Get
            If _Servicio Is Nothing Then
                _Servicio = New servicio
            End If
            Return _Servicio
        End Get
        Set(ByVal Value As servicio)
            _Servicio = Value
        End Set
    End Property

    Public ReadOnly Property HoraLimiteModificacion() As TimeSpan
        Get
            ' Comparing a TimeSpan with Nothing compares it with TimeSpan.Zero, so a stored limit
            ' of 0:00 or an unparseable one is looked up again on every read instead of being
            ' cached.
            If _HoraLimiteModificacion = Nothing Then
                ' Passes the parameter name, a default of 10:00 and a description; a text such as
                ' "10:00" parses to ten hours, and a failed parse leaves a zero limit.
                If Not TimeSpan.TryParse(modEntities.parametro.GetValor("HORARIO LIMITE MODIFICACION PEDIDO", "10:00", "Horario límite para cargar una excepción de modificación para la paroducción del día en curso."), _HoraLimiteModificacion) Then
                    _HoraLimiteModificacion = New TimeSpan
                End If
            End If
            Return _HoraLimiteModificacion
        End Get
    End Property

    Public ReadOnly Property HoraLimiteCancelacion() As TimeSpan
        Get
            If _HoraLimiteCancelacion = Nothing Then
                ' Same lookup for cancellations, with a default of 9:30, which parses to nine and
                ' a half hours.
                If Not TimeSpan.TryParse(modEntities.parametro.GetValor("HORARIO LIMITE CANCELACION PEDIDO", "9:30", "Horario límite para cargar una excepción de cancelación para la paroducción del día en curso."), _HoraLimiteCancelacion) Then
                    _HoraLimiteCancelacion = New TimeSpan
                End If
            End If
            Return _HoraLimiteCancelacion
        End Get
    End Property

    Public Property lstServicio() As List(Of servicio)
        Get
            If _lstServicio Is Nothing Then
                _lstServicio = New List(Of servicio)
            End If
            Return _lstServicio
        End Get
        Set(ByVal value As List(Of servicio))
            _lstServicio = value
        End Set
    End Property

    Public Property lstClienteSucursal() As List(Of cliente_sucursal)
        Get
            If _lstClienteSucursal Is Nothing Then
                _lstClienteSucursal = New List(Of cliente_sucursal)
            End If
            Return _lstClienteSucursal
        End Get
        Set(ByVal value As List(Of cliente_sucursal))
            _lstClienteSucursal = value
        End Set
    End Property

    Public Property lstContratos() As List(Of contrato)
        Get
            ' Replacing an empty list with a new empty one changes nothing for callers; only a
            ' Nothing field really needs it.
            If _lstContratos Is Nothing OrElse _lstContratos.Count = 0 Then
                _lstContratos = New List(Of contrato)
            End If
            Return _lstContratos
        End Get
        Set(ByVal value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property

    Public Property lstContratosProxVencer() As List(Of contrato)
        Get
            If _lstContratosProxVencer.Count = 0 Then
                _lstContratosProxVencer = New List(Of contrato)

            End If
            Return _lstContratosProxVencer
        End Get
        Set(ByVal value As List(Of contrato))
            _lstContratosProxVencer = value
        End Set
    End Property

    Public Property lstContratosVencidos() As List(Of contrato)
        Get
            If _lstContratosVencidos.Count = 0 Then
                _lstContratosVencidos = New List(Of contrato)

            End If
            Return _lstContratosVencidos
        End Get
        Set(ByVal value As List(Of contrato))
            _lstContratosVencidos = value
        End Set
    End Property

    Public Property lstCliente() As List(Of cliente)
        Get
            If _lstCliente Is Nothing Then
                _lstCliente = New List(Of cliente)
            End If
            Return _lstCliente
        End Get
        Set(ByVal value As List(Of cliente))
            _lstCliente = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces lstContratos with the contracts of the given client id between the two dates, using
    ''' the inherited connection.
    ''' </summary>
    Public Sub buscarContratos(cliente As Integer, desde As Date, hasta As Date)
        lstContratos = contrato.FillListByFilterClienteFecha(getConn, cliente, desde, hasta)
    End Sub

    Public Sub buscarContratosVencimiento(dias As Integer)
        ' Both lists are loaded from the session connection; the upcoming list is read first and
        ' then trimmed against the expired one.
        lstContratosProxVencer = contrato.FillListByProximosAVencer(ClsVariablesSesion.Instancia.getConn, dias)
        lstContratosVencidos = contrato.FillListByVencidos(ClsVariablesSesion.Instancia.getConn)

        ' Drops from the upcoming list every contract whose id is also in the expired list, so
        ' each contract shows in only one list. For example, upcoming ids 5 and 8 and expired id 8
        ' leave only 5 upcoming.
        lstContratosProxVencer = lstContratosProxVencer.Where(Function(c) Not lstContratosVencidos.Exists(Function(cv) cv.id = c.id)).ToList
    End Sub

    Public Sub buscarClientesAñosCumplidos()
        ' Clearing the field makes the getter create a fresh empty list, so each call starts with
        ' no results, and the list stays empty when the age warning parameter is not set.
        lstCliente = Nothing
        Dim AdvertenciaEdades = cfg_Configuracion.Param_ADVERTENCIA_EDADES

        If AdvertenciaEdades IsNot Nothing Then
            Dim intAdvertenciaEdadesCumpleanios = cfg_Configuracion.Param_DIAS_AVISO_ALERTA_CUMPLEANIOS
            ' The window starts the configured number of alert days before today; with 7 days, it
            ' starts seven days before today's date.
            Dim DesdeMes = modFunciones.FuncUtiles.FechaHoraDesdeInicio(ClsVariablesSesion.Instancia.FechaHoy.AddDays(-intAdvertenciaEdadesCumpleanios))

            ' Loads the entities whose birthday falls between the window start and today, filtered
            ' by the age warning parameter.
            Dim lstPOtencialesClientes = entidad.FillListByCumpleanos(DesdeMes, ClsVariablesSesion.Instancia.FechaHoy, AdvertenciaEdades, ClsVariablesSesion.Instancia.getConn)


            For Each Entidadtmp As modEntities.entidad In lstPOtencialesClientes
                ' The birthday is rebuilt in the window's starting year, or in the following year
                ' when it would fall before the window. DateSerial rolls invalid
                ' days forward, so a 29 February birth in a non-leap year becomes 1 March.
                Dim FechaNacimiento As Date = DateSerial(DesdeMes.Year, Entidadtmp.fecha_nacimiento.Month, Entidadtmp.fecha_nacimiento.Day)
                ' Example: with a window starting 28 December, a 2 January birthday built in that
                ' year comes before the start, so the next year's 2 January is used instead.
                If FechaNacimiento < DesdeMes.Date Then
                    FechaNacimiento = DateSerial(DesdeMes.Year + 1, Entidadtmp.fecha_nacimiento.Month, Entidadtmp.fecha_nacimiento.Day)
                End If
                ' A client is added only when this query finds a contract for the entity on the
                ' rebuilt birthday.
                Dim clientes = contrato.FillListByFiltersClienteFechaCumpl(ClsVariablesSesion.Instancia.getConn, Entidadtmp.id, FechaNacimiento)

                If clientes.Any Then
                    ' FillListByClienteIds takes a list, so the single entity id is wrapped in a
                    ' one-item list.
                    Dim lstIdEntidad As New List(Of Integer)
                    lstIdEntidad.Add(Entidadtmp.id)
                    lstCliente.AddRange(cliente.FillListByClienteIds(lstIdEntidad, ClsVariablesSesion.Instancia.getConn))
                End If

            Next
        End If
    End Sub

    'Persistir Contrato
    Public Function PersistirContrato(Optional ByVal finalizarContrato As Boolean = False, Optional ByVal generarLog As Boolean = False) As Boolean
        ' lstProductoMovimiento gathers non-serialized products leaving as loans, and lstComodato
        ' gathers those coming back; each is applied in one stock update after the loop.
        Dim lstProductoMovimiento As New List(Of producto_cantidad)
        Dim lstComodato As New List(Of producto_cantidad)

        ' Starts the transaction that gettrn returns; every write below uses it until the commit
        ' or the rollback in the catch.
        IniciarTrn()

        Try

            With Contrato
                ' Rows marked "D" are deleted; any other state goes through InsertUpdate, which
                ' chooses between insert and update.
                If .EstadoFila = "D" Then
                    .Delete(getConn, gettrn)
                Else
                    .InsertUpdate(getConn, gettrn)
                End If
            End With

            Dim Serv As contrato_servicio
            ' vDetalleCambio collects a text fragment for each service line whose price changed,
            ' and vCambios collects their service ids for the log.
            Dim vDetalleCambio As String = ""
            Dim vCambios As List(Of Integer) = New List(Of Integer)
            For Each Serv In Contrato.lstContratoServicio
                If Serv.EstadoFila = "D" Then
                    Serv.Delete(getConn, gettrn)
                Else
                    ' Assigned after the contract is saved, so new lines point at the contract id
                    ' even when the contract itself was just inserted.
                    Serv.contrato_id = Contrato.id
                    ' The edit screen leaves a saved line it changed in state "N": it is still the same row.
                    If Serv.id > 0 AndAlso Serv.EstadoFila = "N" Then Serv.EstadoFila = "U"
                    ' Only new lines get a creation time, so updated lines keep their original
                    ' one.
                    If Serv.EstadoFila = "N" Then
                        Serv.fecha_alta = ClsVariablesSesion.Instancia.FechaHora
                    End If

                    Serv.InsertUpdate(getConn, gettrn)

                    ' A price change is detected by comparing the price held before editing with
                    ' the current amount; going from 100 to 120 appends "Servicio: X. Precio Ant.:
                    ' $100. Precio Act.: $120. ".
                    If generarLog AndAlso Serv.vPrecioAntAux <> Serv.importe Then
                        ' Uses the line's own description and falls back to the catalog service
                        ' description when that is empty.
                        vDetalleCambio = vDetalleCambio & String.Format("Servicio: {0}. Precio Ant.: ${1}. Precio Act.: ${2}. ", If(Serv.descripcion <> "", Serv.descripcion, Serv.Servicio.descripcion), Serv.vPrecioAntAux, Serv.importe)
                        vCambios.Add(Serv.servicio_id)
                    End If
                End If
            Next

            ' All price changes of one save go into a single log row, inserted in the same
            ' transaction, so a later failure rolls it back with the rest.
            If generarLog AndAlso vDetalleCambio <> "" Then
                Dim VDescripcion As String = String.Format("MODIFICACION PRECIO SERVICIO CONTRATO {0}. Fecha {1}. ", Contrato.numero, ClsVariablesSesion.Instancia.FechaHora)
                VDescripcion = VDescripcion & vDetalleCambio
                Dim vLog As New log("MODIFICACION PRECIO SERVICIO CONTRATO", "contrato", Contrato.id, VDescripcion)
                vLog.setAdicional("contrato_id", Contrato.id)
                ' Service ids are joined with "|", so ids 3 and 7 become "3|7".
                vLog.setAdicional("contrato_servicio_servicio_id", String.Join("|", vCambios.Select(Function(id) id).ToList))
                vLog.Insert(getConn, gettrn)
            End If

            Dim Entr As contrato_entrega
            For Each Entr In Contrato.lstContratoEntrega
                If Entr.EstadoFila = "D" Then
                    Entr.Delete(getConn, gettrn)
                Else
                    ' Deliveries follow the same delete or InsertUpdate rule and are re-pointed at
                    ' the saved contract id.
                    Entr.contrato_id = Contrato.id

                    Entr.InsertUpdate(getConn, gettrn)
                End If
            Next

            For Each cs In Contrato.lstContratoProductoStk
                ' A row marked deleted that was never saved (id 0) exists only in memory, so it is
                ' skipped with no database write and no stock movement.
                If Not (cs.EstadoFila = "D" AndAlso cs.id = 0) Then
                    ' Items go back to stock when their row is deleted or when the whole contract
                    ' is being finalized; Or evaluates both sides, which has no side effects here.
                    If cs.EstadoFila = "D" Or finalizarContrato = True Then
                        ' Serialized items get their own movement record, while non-serialized
                        ' products become quantity-1 clones for a batch stock update.
                        If cs.producto_stk_id > 0 AndAlso cs.Producto.es_producto_stk Then
                            Dim vMovCom As New movimiento With {.producto_stk_id = cs.producto_stk_id, .movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO COMODATO", "INGRESO")}
                            ' The item returns to the deposit of its last recorded movement.
                            vMovCom.deposito_id = vMovCom.Producto_stk.vUltimoMovimiento.deposito_id
                            vMovCom.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            vMovCom.Insert(getConn, gettrn)
                        ElseIf cs.producto_id > 0 AndAlso cs.Producto.es_producto_stk = False Then
                            Dim vProdCantEgreso As producto_cantidad = cs.ProductoCantidad.Clone
                            vProdCantEgreso.cantidad = 1
                            lstComodato.Add(vProdCantEgreso)
                        End If

                        ' Only saved rows are deleted; finalizing returns stock but leaves the
                        ' rows in place.
                        If cs.EstadoFila = "D" AndAlso cs.id > 0 Then
                            cs.Delete(getConn, gettrn)
                        End If
                    ElseIf cs.EstadoFila = "N" Then
                        cs.contrato_id = Contrato.id
                        cs.Insert(getConn, gettrn)
                        If cs.producto_stk_id > 0 AndAlso cs.Producto.es_producto_stk Then
                            Dim vMovCom As New movimiento With {.producto_stk_id = cs.producto_stk_id, .movimiento_estado_id = movimiento_estado.getIdEstado("COMODATO", "EGRESO")}
                            vMovCom.deposito_id = vMovCom.Producto_stk.vUltimoMovimiento.deposito_id
                            vMovCom.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            vMovCom.Insert(getConn, gettrn)


                        ElseIf cs.producto_id > 0 AndAlso cs.Producto.es_producto_stk = False Then
                            Dim vProdCantEgreso As producto_cantidad = cs.ProductoCantidad.Clone
                            vProdCantEgreso.cantidad = 1
                            ' Contains compares with producto_cantidad's Equals, so whether two
                            ' units of the same product merge into one entry depends on how that
                            ' type defines equality.
                            If Not lstProductoMovimiento.Contains(vProdCantEgreso) Then
                                lstProductoMovimiento.Add(vProdCantEgreso)
                            End If
                        End If
                    End If

                End If

            Next

            ' Each stock update runs only when its list has entries: loans out as EGRESO/COMODATO,
            ' returns as INGRESO/INGRESO COMODATO.
            If lstProductoMovimiento.Any Then
                modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "COMODATO", False, lstProductoMovimiento, Contrato, False, 0)
            End If

            If lstComodato.Any Then
                modStock.ClsProductoCantidad.ActualizarStock("INGRESO", "INGRESO COMODATO", False, lstComodato, Contrato, False, 0)
            End If


            Dim CE As contrato_entidad
            For Each CE In Contrato.lstContratoEntidad

                If CE.EstadoFila = "D" Then
                    CE.Delete(getConn, gettrn)
                Else

                    ' Each linked entity's relations are saved through a ClsCliente wrapper before
                    ' the link row itself is written.
                    Dim vEntidadCliente As New modEntidad.ClsCliente With {.Cliente = CE.Entidad.Cliente}
                    vEntidadCliente.Cliente.lst_Relacion = CE.Entidad.lst_Relacion
                    vEntidadCliente.PersistirRelaciones()

                    CE.contrato_id = Contrato.id
                    ' Here a new link is recognised by id 0 rather than by EstadoFila, unlike the
                    ' service lines.
                    If CE.id = 0 Then
                        CE.fecha_alta = ClsVariablesSesion.Instancia.FechaHora
                    End If
                    CE.InsertUpdate(getConn, gettrn)
                End If
            Next


            ' The contract client's own relations are saved last, after all child rows.
            Dim vEntidadCli As New modEntidad.ClsCliente With {.Cliente = Contrato.Cliente}
            vEntidadCli.PersistirRelaciones()

            ' Reached only if every step above succeeded; any exception lands in the catch, which
            ' rolls back, shows the message and returns False.
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the inherited connection and transaction without starting or committing one, so the
    ''' caller controls both.
    ''' </summary>
    Public Sub PersistirClienteSucursal()
        With ClienteSucursal
            .InsertUpdate(getConn, gettrn)
        End With
    End Sub

    Public Sub PersistirContratoServicioExcepcion()
        ' Deletes the current exception when marked "D" and otherwise inserts or updates it, using
        ' the inherited transaction without committing it.
        With ContratoExcepcion
            If .EstadoFila = "D" Then
                .Delete(getConn, gettrn)
            Else
                .InsertUpdate(getConn, gettrn)
            End If

            ' Clears the owning contract's exception list in memory once the write is done.
            .Contrato.lstContratoExcepcion = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Only queues a new "N" row on the contract; nothing is written until PersistirContrato
    ''' inserts it and records the loan movement.
    ''' </summary>
    Public Sub AgregarProducto(Ps As producto_stk, Observacion As String)
        Dim vContratoProducto As New contrato_producto_stk
        vContratoProducto.EstadoFila = "N"
        vContratoProducto.producto_stk_id = Ps.id
        vContratoProducto.ProductoStk = Ps
        vContratoProducto.observacion = Observacion
        Contrato.lstContratoProductoStk.Add(vContratoProducto)
    End Sub

    ''' <summary>
    ''' Adds one row per unit so each loaned unit can be returned on its own. A quantity of 3 gives
    ''' three rows, 2.5 gives two, and 0 gives none.
    ''' </summary>
    Public Sub AgregarProductoExistencia(pe As npProductoExistencia, Observacion As String, codigo As String)
        Dim Cantidad As Decimal = pe.cantidad
        Dim i As Decimal = 1
        While i <= Cantidad

            Dim vContratoProducto As New contrato_producto_stk
            With vContratoProducto
                .EstadoFila = "N"
                ' Serialized stock keeps the specific item, while a generic product keeps the
                ' product and its stock row, which decides which branch PersistirContrato takes.
                If pe.producto_stk_id > 0 Then
                    .producto_id = pe.producto_id
                    .producto_stk_id = pe.producto_stk_id
                    .ProductoStk = pe.ProductoStk
                Else
                    .producto_id = pe.producto_id
                    .Producto = pe.Producto
                    ' Saving moves the loaned units out of this stock row.
                    .ProductoCantidad = pe.ProductoCantidad
                End If
                .deposito_id = pe.deposito_id
                .observacion = Observacion
                .codigo = codigo
            End With
            Contrato.lstContratoProductoStk.Add(vContratoProducto)
            i = i + 1
        End While


    End Sub

    ''' <summary>
    ''' When not editing, a new link row is added. When editing, only an existing link for the same
    ''' entity gets new waiting days and relation, and an entity not yet linked is left out.
    ''' </summary>
    Public Sub AgregarEntidad(ByVal entidad As modEntities.entidad, ByVal diasCarencia As Integer, ByVal relacion As String, seEstaModificando As Boolean)

        If Not seEstaModificando Then
            Dim vContratoEntidad = New contrato_entidad()
            With vContratoEntidad
                .EstadoFila = "N"
                .entidad_id = entidad.id
                .Entidad = entidad
                .dias_carencia = diasCarencia
                .Contrato = Contrato
                .vRelacionAdic = relacion
            End With
            Contrato.lstContratoEntidad.Add(vContratoEntidad)

        ElseIf Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = entidad.id) Then
            Dim vContratoEntidad = Contrato.lstContratoEntidad.Find(Function(x) x.entidad_id = entidad.id)
            vContratoEntidad.dias_carencia = diasCarencia
            vContratoEntidad.vRelacionAdic = relacion
        End If


    End Sub

    ''' <summary>
    ''' Returns the relation text of the first relation from the origin entity to the destination
    ''' entity, or an empty string when there is none.
    ''' </summary>
    Public Function VerificarRelacionEntreEntidades(entidadOrigen As entidad, entidadDestino As entidad) As String

        If entidadOrigen.lst_Relacion.Exists(Function(x) x.entidad_id_Destino = entidadDestino.id) Then
            Return entidadOrigen.lst_Relacion.Find(Function(x) x.entidad_id_Destino = entidadDestino.id).relacion
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns True when the exception is in time or the late change was confirmed and authorized.
    ''' Only exceptions dated today are checked, and the cutoff counts as reached at the limit
    ''' itself, so at exactly 10:00 a modification is already late.
    ''' </summary>
    Function ExcepcionATiempo() As Boolean
        Dim vContratoExcepcion = Me.ContratoExcepcion

        Dim fhAux = FechaHora

        If vContratoExcepcion.fecha.Date = FechaHoy.Date Then
            ' The limits are read again from parameters here, not from the cached HoraLimite
            ' properties, and TimeSpan.Parse throws if a stored value cannot be parsed.
            Dim hora_cancelacion = modEntities.parametro.GetValor("HORARIO LIMITE CANCELACION PEDIDO", "9:30", "Horario límite para cargar una excepción de cancelación para la paroducción del día en curso.")
            Dim hora_modificacion = modEntities.parametro.GetValor("HORARIO LIMITE MODIFICACION PEDIDO", "10:00", "Horario límite para cargar una excepción de modificación para la paroducción del día en curso.")


            ' A positive quantity counts as a modification; zero or less counts as a cancellation,
            ' which has its own earlier limit.
            If vContratoExcepcion.cantidad > 0 Then
                'SI SE ESTA MODIFICANDO EL CONTRATO

                If fhAux.TimeOfDay >= TimeSpan.Parse(hora_modificacion) Then

                    ' The default button is No, so pressing Enter rejects the late change and
                    ' returns False.
                    If MessageBox.Show("El horario límite para modificar el contrato es " & hora_modificacion & ". ¿Desea modificarlo de todos modos? Deberá ser autorizado.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        ' The form is created before the permission check but only shown when the
                        ' user lacks the permission; anything but OK returns False.
                        Dim vFormAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR CONTRATO FUERA DE HORARIO", "")

                        If Not usuario_autorizado.EstaAutorizado("MODIFICAR CONTRATO FUERA DE HORARIO",
                                                                 "Permite hacer modificaciones a un contrato pasado el horario límite.", 0) Then
                            If vFormAutor.ShowDialog <> DialogResult.OK Then
                                Return False
                            End If
                        End If
                    Else
                        Return False
                    End If
                End If

            Else
                'SI SE ESTA CANCELANDO EL CONTRATO
                If fhAux.TimeOfDay >= TimeSpan.Parse(hora_cancelacion) Then
                    If MessageBox.Show("El horario límite para cancelar el contrato es " & hora_cancelacion & ". ¿Desea cancelarlo de todos modos? Deberá ser autorizado.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        Dim vFormAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "CANCELAR CONTRATO FUERA DE HORARIO", "")

                        If Not usuario_autorizado.EstaAutorizado("CANCELAR CONTRATO FUERA DE HORARIO",
                                                                 "Permite cancelar un contrato pasado el horario límite.", 0) Then
                            If vFormAutor.ShowDialog <> DialogResult.OK Then
                                Return False
                            End If
                        End If
                    Else
                        Return False
                    End If

                End If
            End If
        End If
        ' Only clears the local variable; the ContratoExcepcion property keeps its object.
        vContratoExcepcion = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Always takes the contract out of the day's production first. For a modification it then
    ''' opens that day's order so its dishes can be set up again with the exception; for a
    ''' cancellation, the removal is all that happens.
    ''' </summary>
    Sub AgregarQuitarExcepcionAOrden()
        Dim vContratoExcepcion = Me.ContratoExcepcion

        Dim quitoContrato = QuitarExcepcionDeOrden()

        If vContratoExcepcion.cantidad > 0 Then

            Dim lista = orden_produccion.FillListByFilters(vContratoExcepcion.fecha, vContratoExcepcion.fecha, ClsVariablesSesion.Instancia.getConn)

            If lista.Count > 0 Then
                ' Only the first order found for the date is used.
                Dim OrdenProd = lista.First
                Dim msgExcepcion As String = ""

                ' The message depends on whether the removal actually ran and committed.
                If quitoContrato Then
                    msgExcepcion = "Configure los platos a elaborar en la orden de producción Nro " & OrdenProd.nro_orden & "."
                Else
                    msgExcepcion = "Ya existe la orden de producción Nro " & OrdenProd.nro_orden & " cargada para el día. La excepción se agregará automáticamente. Configure los platos a elaborar."
                End If

                MessageBox.Show(msgExcepcion, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim vFormOrden As New modProduccion.FrmOrdenProduccion(OrdenProd, Me.ContratoExcepcion)
                vFormOrden.ShowDialog()
                vFormOrden.Dispose()
            End If
        End If
        vContratoExcepcion = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when matching production lines were found and their removal committed;
    ''' errors are shown and yield False.
    ''' </summary>
    Function QuitarExcepcionDeOrden() As Boolean
        Dim vContratoExcepcion = Me.ContratoExcepcion

        Dim lista = orden_produccion.FillListByFilters(vContratoExcepcion.fecha, vContratoExcepcion.fecha, ClsVariablesSesion.Instancia.getConn)

        If lista.Count > 0 Then
            Dim OrdenProd = lista.First
            ' Looks for a line holding a calendar entry for this contract whose menu service is
            ' the exception's service; without one, nothing is touched.
            Dim OrdenProdLinea = OrdenProd.lstOrdenProduccionLinea.Find(Function(x) x.lstContratoCalendarioProducto.Exists(Function(y) y.contrato_id = vContratoExcepcion.contrato_id And y.Calendario_producto.Menu_plato.Menu.servicio_id = vContratoExcepcion.servicio_id))

            If OrdenProdLinea IsNot Nothing Then
                MessageBox.Show("Ya existe la orden de producción " & OrdenProdLinea.Orden_produccion.nro_orden & " cargada para el día para este contrato. Será quitado de la producción.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Dim quitoContrato = False

                ' This method starts and commits its own transaction, independent of
                ' PersistirContrato.
                IniciarTrn()

                Try

                    ' For every matching line, each of this contract's entries is subtracted from
                    ' the requested quantity and deleted. A line of 50 with 20 for the contract is
                    ' updated to 30, while 20 of 20 drops to 0 and the line is deleted.
                    For Each OrdProdLin In OrdenProd.lstOrdenProduccionLinea.FindAll(Function(x) x.lstContratoCalendarioProducto.Exists(Function(y) y.contrato_id = vContratoExcepcion.contrato_id And y.Calendario_producto.Menu_plato.Menu.servicio_id = vContratoExcepcion.servicio_id))

                        For Each contratoCP In OrdProdLin.lstContratoCalendarioProducto.FindAll(Function(x) x.contrato_id = vContratoExcepcion.contrato_id And x.Calendario_producto.Menu_plato.Menu.servicio_id = vContratoExcepcion.servicio_id)
                            If contratoCP IsNot Nothing Then
                                OrdProdLin.cantidad_solicitada -= contratoCP.cantidad
                                contratoCP.Delete(getConn, gettrn)
                            End If
                        Next

                        If OrdProdLin.cantidad_solicitada > 0 Then
                            OrdProdLin.Update(getConn, gettrn)
                        Else
                            OrdProdLin.Delete(getConn, gettrn)
                        End If
                    Next

                    gettrn.Commit()
                    quitoContrato = True

                Catch ex As Exception
                    gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                If quitoContrato Then
                    MessageBox.Show("Se ha quitado exitósamente el contrato de la orden de producción.")
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Delegates to the stock module with the same arguments and returns its quantity.
    ''' </summary>
    Function SolicitarCantidades(pe As npProductoExistencia, tipoNumero As String, siemprePedirCantidadComun As Boolean, Optional cantMax As Decimal = 0, Optional Mensaje As String = "") As Decimal
        Return modStock.ClsProductoExistencia.SolicitarCantidades(pe, tipoNumero, siemprePedirCantidadComun, cantMax, Mensaje)
    End Function


    ''' <summary>
    ''' Picks the report layout from the receipt type name, matched case-insensitively under Option
    ''' Compare Text, and shows a message for any other name; it returns no value.
    ''' </summary>
    Function ImprimirContrato(tipoComprobante As String)

        Select Case tipoComprobante
            Case "CONTRATO ELNERA"
                ImprimirContratoElnera()

            Case "CONTRATO SYRIBEX"
                ImprimirContratoSyribex()

            Case Else
                MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
        End Select

    End Function

    ''' <summary>
    ''' Loads the current Contrato into the report and opens the viewer without a dialog, so the
    ''' call returns while the form stays open.
    ''' </summary>
    Function ImprimirContratoElnera()

        Dim vForm As New modReportes.FrmConsultaReports

        Dim _rpt As New modReportes.rptContrato
        _rpt.CargarDatos(Me.Contrato)

        vForm.ReportViewer1.Report = _rpt
        vForm.ReportViewer1.RefreshReport()

        vForm.Show()

    End Function

    ''' <summary>
    ''' Same steps as the other layout, using the second contract report class.
    ''' </summary>
    Function ImprimirContratoSyribex()

        Dim vForm As New modReportes.FrmConsultaReports

        Dim _rpt As New modReportes.rptContratoSyribex
        _rpt.CargarDatos(Me.Contrato)

        vForm.ReportViewer1.Report = _rpt
        vForm.ReportViewer1.RefreshReport()

        vForm.Show()

    End Function

End Class
