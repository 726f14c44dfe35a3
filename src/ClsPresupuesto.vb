' Holds the working state of one budget (presupuesto) being edited, with its header, current line,
' and related client, vehicle or equipment and their states, and drives loading, editing, saving,
' printing and deleting it. Loading methods fill lst_Presupuesto through presupuesto's filter
' queries and then prune it in memory. Editing methods such as AgregarLinea and QuitarLinea change
' Presupuesto.lstPresupuestoLinea and mark rows through EstadoFila. The Persistir methods write
' through the connection and transaction from getConn and gettrn: the vehicle and equipment
' variants save that object and its state first and then call PersistirPresupuesto, which saves
' the header before its lines and writes a change log. Printing picks a report by a configured
' name and may store or reuse a PDF through the photo web service; under Option Compare Text,
' string equality and Select Case on strings here ignore letter case.
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports modFunciones
Imports modReportes
Imports modComprobantesFiscales
Imports Telerik.Reporting
Imports Microsoft.VisualBasic
Imports modComunicacion
Imports Newtonsoft.Json
Imports modLogistica
Imports modEstilos
Imports modPermisos
Imports modStock

Public Class ClsPresupuesto
    Inherits ClsMain

#Region "Atributos"
    ''' <summary>
    ''' Backing fields for the public properties below; each property creates an empty instance on
    ''' first read when its field is Nothing.
    ''' </summary>
    Private _PresupuestoLinea As presupuesto_linea
    Private _Presupuesto As presupuesto
    Private _ProductoCantidad As producto_cantidad
    Private _lst_presupuesto As List(Of presupuesto)
    Private _Cliente As cliente
    Private _ClienteSucursal As cliente_sucursal
    Private _Vehiculo As vehiculo
    Private _VehiculoEstado As vehiculo_estado
    Private _lstPresupuestoLinea As List(Of presupuesto_linea)
    ''' <summary>
    ''' Lines to leave out of the pending list: CargarPresupuestosPendientes drops any line whose id
    ''' and presupuesto_id both match an entry here.
    ''' </summary>
    Private _lstBlackPresupLinea As List(Of presupuesto_linea)

    Private _Equipo As equipo
    Private _EquipoEstado As equipo_estado
#End Region

#Region "Variables de acceso"
    ''' <summary>
    ''' Every property in this region uses the same lazy pattern: reading it while unset stores and
    ''' returns a new empty entity, so a read alone attaches an object with id 0 to this instance,
    ''' and setting Nothing makes the next read create a fresh one.
    ''' </summary>
    Public Property Cliente As cliente
        Set(value As cliente)
            _Cliente = value
        End Set
        Get
            If _Cliente Is Nothing Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
    End Property

    Public Property ClienteSucursal As cliente_sucursal
        Set(value As cliente_sucursal)
            _ClienteSucursal = value
        End Set
        Get
            If _ClienteSucursal Is Nothing Then
                _ClienteSucursal = New cliente_sucursal
            End If
            Return _ClienteSucursal
        End Get
    End Property

    Public Property Vehiculo As vehiculo
        Set(value As vehiculo)
            _Vehiculo = value
        End Set
        Get
            If _Vehiculo Is Nothing Then
                _Vehiculo = New vehiculo
            End If
            Return _Vehiculo
        End Get
    End Property

    Public Property VehiculoEstado As vehiculo_estado
        Set(value As vehiculo_estado)
            _VehiculoEstado = value
        End Set
        Get
            If _VehiculoEstado Is Nothing Then
                _VehiculoEstado = New vehiculo_estado
            End If
            Return _VehiculoEstado
        End Get
    End Property

    Public Property Equipo As equipo
        Set(value As equipo)
            _Equipo = value
        End Set
        Get
            If _Equipo Is Nothing Then
                _Equipo = New equipo
            End If
            Return _Equipo
        End Get
    End Property

    Public Property EquipoEstado As equipo_estado
        Set(value As equipo_estado)
            _EquipoEstado = value
        End Set
        Get
            If _EquipoEstado Is Nothing Then
                _EquipoEstado = New equipo_estado
            End If
            Return _EquipoEstado
        End Get
    End Property

    Public Property Presupuesto As presupuesto
        Set(value As presupuesto)
            _Presupuesto = value
        End Set
        Get
            If _Presupuesto Is Nothing Then
                _Presupuesto = New presupuesto
            End If
            Return _Presupuesto
        End Get
    End Property

    Public Property PresupuestoLinea As presupuesto_linea
        Set(value As presupuesto_linea)
            _PresupuestoLinea = value
        End Set
        Get
            If _PresupuestoLinea Is Nothing Then
                _PresupuestoLinea = New presupuesto_linea
            End If
            Return _PresupuestoLinea
        End Get
    End Property

    Public Property ProductoCantidad As producto_cantidad
        Set(value As producto_cantidad)
            _ProductoCantidad = value
        End Set
        Get
            If _ProductoCantidad Is Nothing Then
                _ProductoCantidad = New producto_cantidad
            End If
            Return _ProductoCantidad
        End Get
    End Property

#End Region

#Region "Metodos compartidos"
    ''' <summary>
    ''' Returns a new list holding the cached proveedores sorted by razon_social; adding to or
    ''' removing from the result does not change the cached list.
    ''' </summary>
    Public Function getListaProveedores() As List(Of proveedor)
        Dim lst_proveedor As New List(Of proveedor)
        Dim lst_proveedor_ss = From p In ClsEnumerados.Instancia.lst_Proveedor Order By p.razon_social
        lst_proveedor.AddRange(lst_proveedor_ss)
        Return lst_proveedor
    End Function

    ''' <summary>
    ''' Same as getListaProveedores, for the cached sucursales sorted by nombre.
    ''' </summary>
    Public Function getListaSucursales() As List(Of sucursal)
        Dim lst_sucursal As New List(Of sucursal)
        Dim lst_Sucursal_ss = From s In ClsEnumerados.Instancia.lst_Sucursal Order By s.nombre
        lst_sucursal.AddRange(lst_Sucursal_ss)
        Return lst_sucursal
    End Function


#End Region

#Region "Databound listas"
    ''' <summary>
    ''' Result holder for the loading methods; each of them replaces the whole list rather than
    ''' adding to it.
    ''' </summary>
    Public Property lst_Presupuesto As List(Of presupuesto)
        Set(value As List(Of presupuesto))
            _lst_presupuesto = value
        End Set
        Get
            If _lst_presupuesto Is Nothing Then
                _lst_presupuesto = New List(Of presupuesto)
            End If
            Return _lst_presupuesto

        End Get
    End Property

    Public Property lstPresupuestoLinea As List(Of presupuesto_linea)
        Set(value As List(Of presupuesto_linea))
            _lstPresupuestoLinea = value
        End Set
        Get
            If _lstPresupuestoLinea Is Nothing Then
                _lstPresupuestoLinea = New List(Of presupuesto_linea)
            End If
            Return _lstPresupuestoLinea
        End Get
    End Property

    Public Property lstBlackPresupLinea As List(Of presupuesto_linea)
        Set(value As List(Of presupuesto_linea))
            _lstBlackPresupLinea = value
        End Set
        Get
            If _lstBlackPresupLinea Is Nothing Then
                _lstBlackPresupLinea = New List(Of presupuesto_linea)
            End If
            Return _lstBlackPresupLinea
        End Get
    End Property

    Public Sub CargarPresupuestosPendientes()
        ' Loads budgets from one year ago up to today for the current Cliente, Vehiculo and
        ' Equipo, with SinOT and sinTramite both True; because the properties are lazy, an unset
        ' Cliente reaches the query as id 0.
        CargarPresupuestos(FechaHoy.AddYears(-1), FechaHoy, Cliente, Vehiculo, True, Nothing, Nothing, Nothing, Equipo, Nothing, True)

        'Quito las líneas del presupuesto que ya tienen OT y guardadas
        For Each p In lst_Presupuesto.Select(Function(pr As presupuesto)
                                                 Return pr
                                             End Function).ToList
            'saco las líneas registradas guardadas
            p.lstPresupuestoLinea.RemoveAll(Function(x) Not x.vPendiente OrElse lstBlackPresupLinea.Exists(Function(y) y.id = x.id And y.presupuesto_id = x.presupuesto_id))
            ' A budget left with no lines has nothing pending and is removed from the result.
            If p.lstPresupuestoLinea.Count = 0 Then
                lst_Presupuesto.Remove(p)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forwards the filters to presupuesto.FillListByFiltros. Unset optional objects reach the
    ''' query as id 0, and a Nothing rubro list stays Nothing rather than becoming empty. Cliente is
    ''' dereferenced directly, so it must not be Nothing.
    ''' </summary>
    Public Sub CargarPresupuestos(desde As Date, hasta As Date, Cliente As cliente, Optional Vechiculo As vehiculo = Nothing, Optional SinOT As Boolean? = False, Optional sucursal_id As Integer = Nothing, Optional lstRubros As List(Of rubro) = Nothing, Optional lstCaracteristica As List(Of caracteristica) = Nothing, Optional Equipo As equipo = Nothing, Optional ClienteSucursal As cliente_sucursal = Nothing, Optional sinTramite As Boolean? = Nothing)

        ' Stays at 0 when no vehicle is given; 0 is what the query receives as the vehicle filter.
        Dim vehiculo_id As Integer
        If Not Vechiculo Is Nothing Then vehiculo_id = Vechiculo.id

        Dim equipo_id As Integer = 0
        Dim clienteSucursal_id As Integer = 0
        If Not Equipo Is Nothing Then equipo_id = Equipo.id
        If Not ClienteSucursal Is Nothing Then clienteSucursal_id = ClienteSucursal.id

        Dim lst_rubro_ids As List(Of Integer) = Nothing
        ' Only rubro ids are sent to the query; the caracteristica list is passed through as
        ' objects.
        If Not lstRubros Is Nothing Then lst_rubro_ids = lstRubros.Select(Function(r As rubro)
                                                                              Return r.id
                                                                          End Function).ToList
        lst_Presupuesto = presupuesto.FillListByFiltros(desde, hasta, sucursal_id, Cliente.id, vehiculo_id, SinOT, lst_rubro_ids, lstCaracteristica, equipo_id, clienteSucursal_id, sinTramite)

        ' Relations are loaded for the whole list in one call before the SinOT check below, which
        ' reads each line's active orders.
        presupuesto.CargarRelaciones(lst_Presupuesto)

        ' SinOT is also enforced in memory: a budget is kept only when none of its lines has an
        ' active product order or work order. Example: with three lines where the second has one
        ' active work order, the inner loop stops at the second line and the budget is dropped.
        If SinOT.HasValue AndAlso SinOT Then
            Dim lst_pres As New List(Of presupuesto)
            For Each pres As presupuesto In lst_Presupuesto
                Dim quiero_seguir As Boolean = True
                For Each l In pres.lstPresupuestoLinea
                    If l.vLstOrdenProductoActivos.Count > 0 Or l.vLstOrdenTrabajoActivos.Count > 0 Then
                        quiero_seguir = False
                        Exit For
                    End If
                Next
                If quiero_seguir Then
                    lst_pres.Add(pres)
                End If
            Next
            lst_Presupuesto = lst_pres
        End If
    End Sub

    Public Sub CargarPresupuestosPorVehiculo(desde As Date, hasta As Date, Vehiculo As vehiculo)
        ' The vehicle id comes from the Vehiculo passed in.
        lst_Presupuesto = presupuesto.FillListByVehiculo(Vehiculo.id, ClsVariablesSesion.Instancia.getConn)
        ' The date range is applied in memory after every budget of the vehicle has been loaded;
        ' both bounds are inclusive.
        lst_Presupuesto = lst_Presupuesto.FindAll(Function(x) x.fechahora >= desde AndAlso x.fechahora <= hasta)
    End Sub
#End Region

#Region "Persistencia"
    ''' <summary>
    ''' Saves Presupuesto and its lines in the caller's transaction and writes one 'MODIFICACION
    ''' PRESUPUESTO' log listing the changes found. The stored version is read before InsertUpdate;
    ''' read afterwards, the comparison would see the new values on both sides.
    ''' </summary>
    Public Sub PersistirPresupuesto()

        Dim msg_log As String = ""
        'Si sigue en la misma OT, le reutilizo el mismo número
        With Presupuesto
            ' A new budget takes the session user unless a seller was already chosen, and always
            ' takes the session branch.
            If .id = 0 Then
                If .usuario_id = 0 Then
                    .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                End If
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            End If

            If .NroRepetido Then  'numero de presupuesto repetido (ej: se pasó a una nueva sucursal (+ de un punto de venta), cambió el punto de venta y repetimos los numeros de OT
                ' Keeps the point-of-sale prefix of the current number and replaces the sequence
                ' part. Example: for '0003-00000125', IndexOf("-") is 4 and the prefix is '0003';
                ' the prefix and the ReturnLastNro value go through CerosAIzq with widths 4 and 8
                ' and are joined by a dash. With no dash, i is forced to 0, so Substring gives an
                ' empty prefix instead of failing on -1.
                Dim intLong As Integer = .ReturnLastNro
                Dim i As Integer = .nro_presupuesto.IndexOf("-")
                If i < 0 Then i = 0

                Dim strPtoVta As String = .nro_presupuesto.Substring(0, i)

                .nro_presupuesto = CerosAIzq(strPtoVta, 4, , True) & "-" & CerosAIzq(intLong, 8, , True)
            End If

            'detecto la diferencia de estados antes de persistir. 
            If .id > 0 Then
                ' Compares client, seller, observations and total with the stored row, and each
                ' difference adds an 'old->new' segment ending in ' | '. When the stored row
                ' cannot be loaded (id 0), no segments are added.
                Dim p_vieja As New presupuesto
                p_vieja.FillBypresupuesto(.id, getConn)
                If p_vieja.id > 0 Then
                    If p_vieja.entidad_id <> .entidad_id Then
                        msg_log &= "Cliente: " & p_vieja.vCliente & "->" & .vCliente & " | "
                    End If
                    If p_vieja.usuario_id <> .usuario_id Then
                        msg_log &= "Vendedor: " & p_vieja.vUsuario & "->" & .vUsuario & " | "
                    End If
                    If p_vieja.observaciones <> .observaciones Then
                        msg_log &= "Observaciones: " & p_vieja.observaciones & "->" & .observaciones & " | "
                    End If
                    If p_vieja.vPrecioTotal <> .vPrecioTotal Then
                        ' Totals are formatted as currency with two decimals in the current
                        ' culture.
                        msg_log &= "Total: " & String.Format("{0:c2}", p_vieja.vPrecioTotal) & "->" & String.Format("{0:c2}", .vPrecioTotal) & " | "
                    End If
                    'es editar
                End If
            End If

            ' For a new budget, InsertUpdate assigns .id, which the state links and the lines
            ' below depend on.
            .InsertUpdate(getConn, gettrn)

            ' Each state link is inserted only when it has a state id but no budget id yet. This
            ' relies on PersistirVueltaAuto or PersistirEstadoEquipo having already stored the
            ' state and copied its id into the link.
            If .VehiculoEstadoPresupuesto.presupuesto_id = 0 And .VehiculoEstadoPresupuesto.vehiculo_estado_id > 0 Then
                .VehiculoEstadoPresupuesto.presupuesto_id = .id
                .VehiculoEstadoPresupuesto.Insert(getConn, gettrn)
            End If
            If .EquipoEstadoPresupuesto.presupuesto_id = 0 And .EquipoEstadoPresupuesto.equipo_estado_id > 0 Then
                .EquipoEstadoPresupuesto.presupuesto_id = .id
                .EquipoEstadoPresupuesto.Insert(getConn, gettrn)
            End If

            ' Every line is pointed at the header id, including the lines of a budget inserted
            ' just above.
            For Each l In .lstPresupuestoLinea

                l.presupuesto_id = .id
                ' Lines with no currency default to Pesos.
                If l.moneda_id = 0 Then l.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                ' Lines marked 'D' that have id 0 were never stored, so they are neither deleted
                ' nor logged.
                If l.EstadoFila = "D" Then
                    If l.id > 0 Then
                        'antes de borrarla me fijo si tiene OT asignada, para desvincularla
                        Dim ot_asoc As String = ""
                        ' Linked product orders and work orders are detached by zeroing
                        ' presupuesto_linea_id before the line is deleted. ot_asoc keeps the
                        ' number of the last order visited, and that number is the one named in
                        ' the log.
                        For Each pl_op_stk In l.lstOrdenProducto
                            ot_asoc = pl_op_stk.Orden.nro_orden
                            pl_op_stk.presupuesto_linea_id = 0
                            pl_op_stk.Update(getConn, gettrn)
                        Next
                        For Each pl_ot In l.lstOrdenTrabajo
                            ot_asoc = pl_ot.Orden.nro_orden
                            pl_ot.presupuesto_linea_id = 0
                            pl_ot.Update(getConn, gettrn)
                        Next
                        l.Delete(getConn, gettrn)
                        'Registro el quité la línea para después hacer un log
                        msg_log &= "Línea eliminada: " & l.cantidad & " " & l.descripcion & If(String.IsNullOrWhiteSpace(ot_asoc), "", ". OT anteriormente vinculada: " & ot_asoc) & " | "
                    End If
                Else
                    'antes de modificarla y hacer el log, tengo que ver antes de guardar si las cantidades son las mismas
                    If l.id > 0 Then
                        ' The stored line is read before InsertUpdate so the log can show its old
                        ' quantity. Both sides of the segment use the current description.
                        ' Example: stored 2, now 5 of 'Filtro' gives 'Línea modificada: 2
                        ' Filtro->5 Filtro | '. The segment is added whenever the stored line is
                        ' found, whether or not the quantity changed.
                        Dim old_l As New presupuesto_linea
                        old_l.FillBypresupuesto_linea(l.id, getConn)
                        If old_l.id > 0 Then
                            msg_log &= "Línea modificada: " & old_l.cantidad & " " & l.descripcion & "->" & l.cantidad & " " & l.descripcion & " | "
                        End If
                    Else
                        If .id > 0 Then 'en caso que sea una línea agregada a un presupuesto existente, la registro
                            msg_log &= "Línea agregada: " & l.cantidad & " " & l.descripcion & " | "
                        End If
                    End If
                    l.InsertUpdate(getConn, gettrn)
                End If
            Next
        End With

        ' Text that is only whitespace counts as empty, so no log row is written when nothing was
        ' recorded; the log carries the budget id as an extra 'id' field.
        If msg_log.Trim.Length > 0 Then
            Dim lg As New log("MODIFICACION PRESUPUESTO", "presupuesto", msg_log)
            lg.setAdicional("id", Presupuesto.id)
            lg.Insert(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Saves the budget's vehicle, its client link and its state before the budget, because
    ''' PersistirPresupuesto inserts the state link using the ids set here. When vDatosCargados is
    ''' False the vehicle part is skipped, but PersistirPresupuesto still runs.
    ''' </summary>
    Public Sub PersistirPresupuestoVehiculo()

        With Me.Presupuesto
            If .Vehiculo.vDatosCargados Then
                If Not .Vehiculo.activo Then .Vehiculo.activo = True 'reactivo al vehículo al modificarlo, cuestiones de "descontrol del availe matricula/patente"
                ' The id returned by InsertUpdate becomes the budget's vehiculo_id.
                .vehiculo_id = .Vehiculo.InsertUpdate(getConn, gettrn)
                If .Cliente.id > 0 Then
                    ' The client-vehicle link is created when absent, or reactivated by resetting
                    ' baja to its type's default value when it exists but is marked as dropped.
                    ' Either change sets Vehiculo.lstClienteVehiculo to Nothing; an existing
                    ' active link leaves that list untouched.
                    Dim cliente_vehiculo As cliente_vehiculo = .Vehiculo.lstClienteVehiculo.Find(Function(x) x.cliente_id = .Cliente.id)
                    If cliente_vehiculo Is Nothing Then
                        cliente_vehiculo = New cliente_vehiculo
                        cliente_vehiculo.cliente_id = .Cliente.id
                        cliente_vehiculo.vehiculo_id = .Vehiculo.id

                        cliente_vehiculo.Insert(getConn, gettrn)

                        .Vehiculo.lstClienteVehiculo = Nothing
                    Else
                        If cliente_vehiculo.vDadoDeBaja Then
                            cliente_vehiculo.baja = dbCOLUMNS.getDefaultValue(cliente_vehiculo.baja.GetType())
                            cliente_vehiculo.Update(getConn, gettrn)
                            .Vehiculo.lstClienteVehiculo = Nothing
                        End If
                    End If
                End If

                ' Ties the state to the saved vehicle id before the state is stored.
                .VehiculoEstadoPresupuesto.Vehiculo_estado.vehiculo_id = .vehiculo_id
                PersistirVueltaAuto(.VehiculoEstadoPresupuesto)
            End If
        End With

        'Luego hago el persist de presupuesto
        PersistirPresupuesto()

    End Sub

    ''' <summary>
    ''' Follows the same order as the vehicle variant, for equipment: equipment, client link, state,
    ''' then the budget. An existing client-equipment link is left as it is; only a missing one is
    ''' inserted.
    ''' </summary>
    Public Sub PersistirPresupuestoEquipo()

        With Me.Presupuesto
            If .Equipo.vDatosCargados Then
                .equipo_id = .Equipo.InsertUpdate(getConn, gettrn)
                ' The existence check runs against Equipo.lstClienteEquipo for the budget's client
                ' id.
                If .Cliente.id > 0 AndAlso Not .Equipo.lstClienteEquipo.Exists(Function(x) x.cliente_id = .Cliente.id) Then
                    Dim cliente_equipo As New cliente_equipo
                    cliente_equipo.cliente_id = .Cliente.id
                    cliente_equipo.equipo_id = .Equipo.id

                    cliente_equipo.Insert(getConn, gettrn)

                    .Equipo.lstClienteEquipo = Nothing
                End If

                .EquipoEstadoPresupuesto.Equipo_estado.equipo_id = .equipo_id
                PersistirEstadoEquipo(.EquipoEstadoPresupuesto)
            End If
        End With

        'Luego hago el persist de presupuesto
        PersistirPresupuesto()

    End Sub


    ''' <summary>
    ''' Stores the state only when the link has a row state set, then copies the state's id into the
    ''' link so PersistirPresupuesto can insert the link.
    ''' </summary>
    Public Sub PersistirVueltaAuto(vep As vehiculo_estado_presupuesto)
        If vep.EstadoFila <> Nothing Then
            PersistirVueltaAuto(vep.Vehiculo_estado)
            vep.vehiculo_estado_id = vep.Vehiculo_estado.id
        End If
    End Sub

    ''' <summary>
    ''' Saves a vehicle state when it has data or is already stored. For a stored row, the saved
    ''' copy is compared with ClsDiffObject, any differences go to a 'MODIFICACION VUELTA AL AUTO'
    ''' log, and 'ultima_modificacion' is stamped before saving. EstadoFila is cleared after the
    ''' save.
    ''' </summary>
    Public Sub PersistirVueltaAuto(VehEstado As vehiculo_estado)

        With VehEstado
            If .vDatosCargados Or .id > 0 Then
                ' A missing vehiculo_id is taken from the attached Vehiculo.
                If .vehiculo_id = 0 Then
                    .vehiculo_id = .Vehiculo.id
                End If

                If .id > 0 Then
                    Dim estadoVA_vieja As New vehiculo_estado
                    estadoVA_vieja.FillByvehiculo_estado(.id, getConn)
                    If estadoVA_vieja.id > 0 Then
                        Dim differences As ClsDiffObject = New ClsDiffObject(estadoVA_vieja, VehEstado)
                        If differences.lstDiferencias.Count > 0 Then
                            Dim lg As New log("MODIFICACION VUELTA AL AUTO", "vehiculo_estado", differences.vDiferenciasEnLinea)
                            lg.setAdicional("id", .id)
                            lg.Insert(getConn, gettrn)
                        End If

                        ' Stamped whenever the stored row was found, even when no differences were
                        ' logged.
                        .setAdicional("ultima_modificacion", FechaHora)
                    End If
                End If

                .InsertUpdate(getConn, gettrn)

                .EstadoFila = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Equipment counterpart of the vehicle link overload: the state is stored only when the link
    ''' has a row state, and the state's id is then copied into the link.
    ''' </summary>
    Public Sub PersistirEstadoEquipo(eep As equipo_estado_operacion)
        If eep.EstadoFila <> Nothing Then
            PersistirEstadoEquipo(eep.Equipo_estado)
            eep.equipo_estado_id = eep.Equipo_estado.id
        End If
    End Sub

    ''' <summary>
    ''' Equipment counterpart of PersistirVueltaAuto: it fills equipo_id when missing, logs
    ''' ClsDiffObject differences as 'MODIFICACION ESTADO EQUIPO', stamps 'ultima_modificacion' for
    ''' stored rows, saves, and then clears EstadoFila.
    ''' </summary>
    Public Sub PersistirEstadoEquipo(EquipoEstado As equipo_estado)

        With EquipoEstado
            If .vDatosCargados Or .id > 0 Then
                If .equipo_id = 0 Then
                    .equipo_id = .Equipo.id
                End If

                If .id > 0 Then
                    Dim estadoEquipo_vieja As New equipo_estado
                    estadoEquipo_vieja.FillByequipo_estado(.id, getConn)
                    If estadoEquipo_vieja.id > 0 Then
                        Dim differences As ClsDiffObject = New ClsDiffObject(estadoEquipo_vieja, EquipoEstado)
                        If differences.lstDiferencias.Count > 0 Then
                            Dim lg As New log("MODIFICACION ESTADO EQUIPO", "equipo_estado", differences.vDiferenciasEnLinea)
                            lg.setAdicional("id", EquipoEstado.id)
                            lg.Insert(getConn, gettrn)
                        End If

                        EquipoEstado.setAdicional("ultima_modificacion", FechaHora)
                    End If
                End If

                EquipoEstado.InsertUpdate(getConn, gettrn)

                EquipoEstado.EstadoFila = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Older save path. On an update it deletes every stored line and inserts the current ones
    ''' again, so the line ids change. A new budget takes the session user and branch, and lines
    ''' with no currency take moneda_id.
    ''' </summary>
    <Obsolete("Usar PersistirPresupuesto(), que hace inserta/modifica sin eliminar el presupuesto existente.")>
    Public Sub PersistirPresupuesto(moneda_id As Integer)
        Dim Pres_vieja As New presupuesto
        ' Only a budget marked 'U' that has an id takes the delete-and-insert path. A budget with
        ' id 0 is inserted. Any other stored budget keeps its header as it is, while its lines are
        ' still inserted below.
        If Presupuesto.EstadoFila = "U" And Presupuesto.id > 0 Then
            Pres_vieja.FillBypresupuesto(Presupuesto.id, getConn)
            For Each pl As presupuesto_linea In Pres_vieja.lstPresupuestoLinea
                pl.Delete(getConn, gettrn)
            Next
            Presupuesto.Update(getConn, gettrn)
        Else
            If Presupuesto.id = 0 Then
                'esta inserbtando
                With Presupuesto
                    .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                    If .NroRepetido Then  'numero de factura repetido (ej: se pasó a una nueva sucursal (+ de un punto de venta), cambió el punto de venta y repetimos los numeros de factura
                        ' The prefix here comes from the session branch's nro, while
                        ' PersistirPresupuesto keeps the prefix already in the number.
                        .nro_presupuesto = CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, , True) & "-" & CerosAIzq(.ReturnLastNro(), 8, , True)
                    End If

                    .Insert(getConn, gettrn)
                End With
            End If
        End If

        'el update va porque tengo que actualizarlo con el id de la cabecera y el pto de vta
        For Each l In Presupuesto.lstPresupuestoLinea
            l.presupuesto_id = Presupuesto.id

            If l.moneda_id = 0 Then
                l.moneda_id = moneda_id
            End If
            l.Insert(getConn, gettrn)
        Next

        If Presupuesto.EstadoFila = "U" Then
            Dim v_log As String = ""
            If Pres_vieja.entidad_id <> Presupuesto.entidad_id Then
                v_log &= "Cliente: " & Pres_vieja.vCliente & "->" & Presupuesto.vCliente & " | "
            End If
            If Pres_vieja.usuario_id <> Presupuesto.usuario_id Then
                v_log &= "Vendedor: " & Pres_vieja.vUsuario & "->" & Presupuesto.vUsuario & " | "
            End If
            If Pres_vieja.observaciones <> Presupuesto.observaciones Then
                v_log &= "Observaciones: " & Pres_vieja.observaciones & "->" & Presupuesto.observaciones & " | "
            End If
            ' Besides the fields PersistirPresupuesto compares, this path logs a change in the
            ' total quantity across lines. Example: lines of 2 and 3 before and 2 and 4 after give
            ' '# Productos: 5->6 | '.
            If Pres_vieja.lstPresupuestoLinea.Sum(Function(x) x.cantidad) <> Presupuesto.lstPresupuestoLinea.Sum(Function(x) x.cantidad) Then
                v_log &= "# Productos: " & Pres_vieja.lstPresupuestoLinea.Sum(Function(x) x.cantidad) & "->" & Presupuesto.lstPresupuestoLinea.Sum(Function(x) x.cantidad) & " | "
            End If
            If Pres_vieja.vPrecioTotal <> Presupuesto.vPrecioTotal Then
                v_log &= "Total: " & String.Format("{0:c2}", Pres_vieja.vPrecioTotal) & "->" & String.Format("{0:c2}", Presupuesto.vPrecioTotal) & " | "
            End If

            Dim lg As New log("MODIFICACION PRESUPUESTO", "presupuesto", Presupuesto.id, v_log)
            ' The log row is written only when at least one segment was added.
            If lg.log.Length > 0 Then lg.Insert(getConn, gettrn)
        End If
    End Sub
#End Region

#Region "Funciones y métodos compartidos"

    ''' <summary>
    ''' Returns the vehicle state in force up to fechaHasta. An omitted Date is Date.MinValue, which
    ''' equals Nothing, so the default becomes today. A vehicle with no id, no states or no state in
    ''' force gets a new empty vehiculo_estado, never Nothing.
    ''' </summary>
    Public Function getVehiculoEstado(Vehiculo As modEntities.vehiculo, Optional fechaHasta As Date = Nothing) As vehiculo_estado
        Dim vEst As vehiculo_estado
        If Vehiculo.id > 0 AndAlso Vehiculo.lstVehiculoEstado.Count > 0 Then
            If fechaHasta = Nothing Then fechaHasta = FechaHoy
            vEst = vehiculo_estado.getVigenteHasta(Vehiculo.lstVehiculoEstado, fechaHasta)
            If vEst.id > 0 Then
                Return vEst
            End If
        End If
        Return New vehiculo_estado
    End Function

    ''' <summary>
    ''' Same as getVehiculoEstado, for equipment states.
    ''' </summary>
    Public Function getEquipoEstado(Equipo As modEntities.equipo, Optional fechaHasta As Date = Nothing) As equipo_estado
        Dim eqEst As equipo_estado
        If Equipo.id > 0 AndAlso Equipo.lstEquipoEstado.Count > 0 Then
            If fechaHasta = Nothing Then fechaHasta = FechaHoy
            eqEst = equipo_estado.getVigenteHasta(Equipo.lstEquipoEstado, fechaHasta)
            If eqEst.id > 0 Then
                Return eqEst
            End If
        End If
        Return New equipo_estado
    End Function

    ''' <summary>
    ''' Checks whether the lines can be served from stock and, when they can, attaches the stock to
    ''' each line: v_lstProductoStock for stock-tracked products and v_ProductoCantidad for
    ''' quantity-counted ones. It returns False at the first line that cannot be covered, and lines
    ''' already processed keep what was attached to them.
    ''' </summary>
    Public Function CargarProductoStock(lstPresLn As List(Of presupuesto_linea)) As Boolean

        Dim lstProductoStock As New List(Of producto_stk)
        Dim lstTodosProdStock As New List(Of producto_stk)
        Dim lstProductoCantidad As New List(Of producto_cantidad)

        If lstPresLn.Find(Function(x) x.producto_id > 0) Is Nothing Then Return True '--> Las líneas que tienen servicios/trabajos no necesitan armar la relación de productos con stock

        For Each pln As presupuesto_linea In lstPresLn
            ' Lines without a product (work or service lines) are skipped.
            If pln.producto_id = 0 Then Continue For

            ' Each stock-tracked line reloads the units of every stock-tracked product in the list
            ' and assigns them to all such lines, then moves on to the next line.
            If pln.Producto.es_producto_stk Then
                'Cargo todo el stock disponible
                lstTodosProdStock = producto_stk.FillListByParameters(False, lstPresLn.Where(Function(ln) ln.Producto.es_producto_stk).Select(Function(ln) ln.producto_id).ToList(), "", ClsVariablesSesion.Instancia.Sucursal.id, 0, 0, True, 0, "", False, False, Nothing, "VENTA", 0, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)
                For Each pl In lstPresLn.Where(Function(lst) lst.Producto.es_producto_stk)
                    If pl.cantidad > lstTodosProdStock.Where(Function(ps) ps.producto_id = pl.producto_id).ToList.Count Then 'si me pide 3 y sólo tengo 2 para entregar, no aplica
                        Return False
                    End If
                    pl.v_lstProductoStock = lstTodosProdStock.Where(Function(ps) ps.producto_id = pl.producto_id).OrderBy(Function(ps) ps.v_deposito_id).ToList.Take(pl.cantidad).ToList()
                    lstTodosProdStock.RemoveAll(Function(x) pl.v_lstProductoStock.Exists(Function(z) z.id = x.id))
                Next
                Continue For
            End If

            'obtengo los depositos de venta
            Dim lstDepositoVta As New List(Of deposito)
            ' Quantity-counted products are looked up only in the deposits of the session branch's
            ' sectors of type 'VENTA'.
            For Each sector As sector In ClsVariablesSesion.Instancia.Sucursal.lst_Sector.FindAll(Function(x) x.tipo = "VENTA")
                lstDepositoVta.AddRange(sector.lst_Deposito)
            Next

            Dim lstProductoIDs As New List(Of Integer)
            lstProductoIDs.Add(pln.producto_id)

            lstProductoCantidad = producto_cantidad.FillListByProductoDepositoSucursalIds(lstProductoIDs, lstDepositoVta.Select(Function(x) x.id).ToList(), Nothing, getConn)
            'como me traigo los depositos de venta, debería traer todas las cantidades del producto para la sucursal (se presupone que son los padres y los hijos)
            lstProductoCantidad = lstProductoCantidad.OrderByDescending(Function(x) x.cantidad).ToList 'me traigo todos para saber cuánto stock de ese producto tengo
            ' Rows with negative quantity are dropped before summing, so they do not reduce the
            ' total available.
            lstProductoCantidad = lstProductoCantidad.FindAll(Function(x) x.cantidad >= 0)

            ' The sum across all sales deposits must cover the line. Example: deposits holding 3
            ' and 4 and a line asking for 5 give 7, so this check passes.
            If pln.cantidad > lstProductoCantidad.Where(Function(p) p.producto_id = pln.producto_id).Sum(Function(x) x.cantidad) Then
                Return False
            End If

            'Quito las cantidades en donde está el producto que está cargando como un producto_stk asociado
            Dim lstProdStock As New List(Of producto_cantidad)
            ' This takes the lowest deposito_id that alone holds the whole quantity. Stock spread
            ' over several deposits is summed in the check above but is not split across them
            ' here: when no single deposit holds it, the method returns False.
            Dim pcElegido As producto_cantidad = lstProductoCantidad.Where(Function(pc) pc.producto_id = pln.producto_id And pc.cantidad >= pln.cantidad).OrderBy(Function(pc) pc.deposito_id).FirstOrDefault
            If pcElegido Is Nothing Then Return False
            lstProdStock.Add(pcElegido)
            pln.v_ProductoCantidad.AddRange(lstProdStock)

            ' The chosen row's cantidad is overwritten with the line's quantity, so
            ' v_ProductoCantidad records how much to take, not what the deposit holds. Find
            ' returns the first row for the product in v_ProductoCantidad.
            pln.v_ProductoCantidad.Find(Function(x) x.producto_id = pln.producto_id).cantidad = pln.cantidad
            lstProductoCantidad.RemoveAll(Function(z) pln.v_ProductoCantidad.Exists(Function(x) x.producto_id = z.producto_id))

        Next

        Return True
    End Function

    ''' <summary>
    ''' Reads a comma-separated list of rubro ids from the 'RUBROS PRODUCTOS MODIFICABLES'
    ''' parameter. Returns True when the product's rubro, or any of its parent rubros, is in the
    ''' list, and skips entries that are not numeric. Example: '12,40' with a product in rubro 55
    ''' whose parents include 40 gives True; an empty value gives False.
    ''' </summary>
    Shared Function ProductoModificable(Producto As modEntities.producto) As Boolean
        'Si se cargó un número, existe un rubro "padre" que pertenece a los báncos que se indican
        Dim rubros As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", CType(1, ClsEnumerados.Acceso), "SISTEMA")
        If rubros.Trim.Length > 0 Then
            For Each r In rubros.Split(",")
                If IsNumeric(r) Then
                    ' r is a String and is compared with the integer ids through implicit
                    ' conversion.
                    If Producto.rubro_id = r OrElse Producto.Rubro.RubrosPadres.Exists(Function(x) x.id = r) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function


    ''' <summary>
    ''' Both flags come straight from the product's rubro.
    ''' </summary>
    Shared Function ProductoPrecioModificable(Producto As modEntities.producto) As Boolean
        Return Producto.Rubro.vModificarPrecioAdic
    End Function

    Shared Function ProductoDescripcionModificable(Producto As modEntities.producto) As Boolean
        Return Producto.Rubro.vModificarDescripcionAdic
    End Function

    ''' <summary>
    ''' Sorts invoice lines by appending each one to lstModif or lstNoModificables; neither list is
    ''' cleared or created here, so the caller passes both in. A line is modifiable when it is a
    ''' product in a modifiable rubro, a work price whose marca contains 'PRECIO MODIFICABLE', or a
    ''' service that passes the check below.
    ''' </summary>
    Shared Sub ControlarPreciosMofidicables(lstPresupuestoLinea As List(Of factura_linea), ByRef lstModif As List(Of factura_linea), ByRef lstNoModificables As List(Of factura_linea))
        For Each pl As factura_linea In lstPresupuestoLinea
            Dim esTrabCompModif As Boolean = pl.trabajo_precio_id > 0
            ' A product is recognised either through its stock unit's producto_id or through the
            ' line's own producto_id.
            Dim esProductoModif As Boolean = (pl.Producto_stk.producto_id > 0 Or pl.producto_id > 0) AndAlso ClsPresupuesto.ProductoModificable(pl.vProducto)

            '2024-06-05 Yo puedo modificar un trabajo o comprobante que tenga el marcador "PRECIO MODIFICABLE" en la descripción
            Dim esTrbOCmpModificable As Boolean = esTrabCompModif AndAlso pl.TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE")

            Dim servicioImporteCero As Boolean = False
            If pl.servicio_id > 0 Then
                ' Each service line loads its servicio. A stored importe of zero is enough;
                ' otherwise the user needs 'MODIFICAR IMPORTE SERVICIO'. OrElse skips the
                ' permission check when the importe is already zero.
                Dim servicio As New servicio
                servicio.FillByservicio(pl.servicio_id, ClsVariablesSesion.Instancia.getConn)
                ' Descriptive text passed to the permission check.
                Dim strPatronLogNoModifImporteServ As String = "ControlarPreciosMofidicables: Este método evalúa una lista de líneas de presupuesto para determinar cuáles pueden tener su precio modificado.
                    Separa las líneas en dos listas: una para las líneas que se pueden modificar (lstModif) y otra para las que no se pueden modificar (lstNoModificables).
                    Se considera modificable un precio si:
                    - Es un producto y es modificable según su configuración.
                    - Es un trabajo y su precio está marcado como modificable.
                    - Es un servicio que tiene un precio cero o el usuario tiene autorización para modificar el importe del servicio."
                If (Not servicio Is Nothing AndAlso servicio.importe = 0) OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE SERVICIO", True, "", strPatronLogNoModifImporteServ) Then
                    servicioImporteCero = True
                End If
            End If

            If esProductoModif OrElse esTrbOCmpModificable OrElse servicioImporteCero Then
                lstModif.Add(pl)
            Else
                lstNoModificables.Add(pl)
            End If
        Next
        Return
    End Sub

    ''' <summary>
    ''' Stricter variant: every line is modifiable when the user holds 'MODIFICAR IMPORTE LINEA
    ''' FACTURA'; otherwise only service lines that pass the zero-importe or service-permission
    ''' check. Results are appended to the ByRef lists, as in ControlarPreciosMofidicables.
    ''' </summary>
    Shared Sub ControlarModifPrecios(lstPresupuestoLinea As List(Of factura_linea), ByRef lstModif As List(Of factura_linea), ByRef lstNoModificables As List(Of factura_linea))
        For Each pl As factura_linea In lstPresupuestoLinea
            'Tengo un permiso para modificar importes preestablecido
            Dim esModifPrecio As Boolean = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE LINEA FACTURA", True, "", "Creado dinamicamente, agregar descripcion")
            Dim servicioImporteCero As Boolean = False
            If pl.servicio_id > 0 Then
                Dim servicio As New servicio
                servicio.FillByservicio(pl.servicio_id, ClsVariablesSesion.Instancia.getConn)
                If (Not servicio Is Nothing AndAlso servicio.importe = 0) OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE SERVICIO", True, "", "Creado dinamicamente, agregar descripcion") Then
                    servicioImporteCero = True
                End If
            End If

            If esModifPrecio OrElse servicioImporteCero Then
                lstModif.Add(pl)
            Else
                lstNoModificables.Add(pl)
            End If
        Next
        Return
    End Sub

    ''' <summary>
    ''' Adds a line to Presupuesto for a work price (tp) or a product (p) and leaves that line in
    ''' PresupuestoLinea. When tp has an id it decides the price and currency; a product line is
    ''' always priced in Pesos from vPrecioVta.
    ''' </summary>
    Public Sub AgregarLinea(Optional tp As trabajo_precio = Nothing, Optional p As producto = Nothing)
        If tp Is Nothing Then tp = New trabajo_precio
        If p Is Nothing Then p = New producto()
        ' Clearing the property makes the next read create a fresh line, which is used unless a
        ' duplicate is accepted below.
        PresupuestoLinea = Nothing

        ' A duplicate has the same trabajo_precio_id and producto_id and is not marked 'D';
        ' descriptions are not compared.
        Dim rep_tp As presupuesto_linea = Presupuesto.lstPresupuestoLinea.Find(Function(x) x.trabajo_precio_id = tp.id And x.producto_id = p.id And Not x.EstadoFila = "D")

        'para ver si está repetido, tiene que ser producto y/o trabajo_precio, no analizo descripción.
        If Not rep_tp Is Nothing AndAlso rep_tp.vPendiente Then
            'si ya se cargó, tengo que avisar si quiere incrementar su cantidad
            Dim label As Object = IIf(rep_tp.trabajo_precio_id > 0, rep_tp.vTrabajoDescripcion, rep_tp.vProductoDescripcion)

            ' On Yes, the existing line grows by one and its discount is scaled from the unit
            ' discount. Example: bonif 50 and quantity 2 to 3 give descuento 150. Cancel abandons
            ' the add. No falls through and creates a separate line for the same item, as does a
            ' duplicate that is no longer pending.
            Dim bonif As Decimal = rep_tp.vDescuentoUnitario
            Dim msg As String = If(bonif <> 0, String.Format(" (Bonif: {0})", String.Format("{0:c}", bonif)), "")
            Dim frm As Form = New FrmConfirmar("Ya existe una línea cargada para: " & label & ". ¿Desea incrementar en 1 su cantidad?", rep_tp.cantidad & " " & rep_tp.descripcion, MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button1, False, False)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            Dim ret As DialogResult = frm.ShowDialog

            If ret = DialogResult.Yes Then
                'pasa a persistir, no seteo en nada
                PresupuestoLinea = rep_tp
                PresupuestoLinea.cantidad += 1
                PresupuestoLinea.descuento = bonif * PresupuestoLinea.cantidad
                Return
            ElseIf ret = DialogResult.Cancel Then
                Return
            End If
        End If

        'Si no pertenece a nada limpio las propiedades
        With PresupuestoLinea
            .trabajo_precio_id = tp.id
            .producto_id = p.id

            'cargo la descripcion
            If .cantidad = 0 Then
                ' A fresh line has quantity 0, so the user is asked for one; closing the dialog
                ' without OK returns before anything is added to the list. Decimal input ('D') is
                ' allowed only for non-stock products when
                ' ClsProductoCantidad.UsaProductoCantidadDecimales is on; otherwise only whole
                ' numbers ('I') are accepted.
                Dim label As Object = IIf(tp.id > 0, .vTrabajoDescripcion, .vDescripcionOriginal)
                .descripcion = label
                Dim tipoCantidad As Char = "I"
                If Not p.es_producto_stk AndAlso ClsProductoCantidad.UsaProductoCantidadDecimales Then tipoCantidad = "D"
                Dim frm As Form = New FrmIngresar("Cantidad a agregar para: " & label & ".", "Cantidad", 1, tipoCantidad, 0, True, True)
                ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                Dim ret As DialogResult = frm.ShowDialog
                If ret <> Windows.Forms.DialogResult.OK Then
                    Return
                End If
                ' The dialog leaves the entered value in Tag.
                .cantidad = frm.Tag
            End If

            If tp.id > 0 Then

                .trabajo_precio_id = tp.id
                .TrabajoPrecio = tp
                .moneda_id = tp.moneda_id
                .precio = tp.precio

            ElseIf p.id > 0 Then

                .producto_id = p.id
                .Producto = p
                .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos '--> Siempre se carga en Pesos y ya se convierte luego
                .precio = p.vPrecioVta

            End If

            ' The same object stays in PresupuestoLinea, so later edits through the property
            ' change the line inside the list.
            Presupuesto.lstPresupuestoLinea.Add(PresupuestoLinea)
        End With
    End Sub

    ''' <summary>
    ''' Returns a product only when the text matches exactly one; zero or several matches give
    ''' Nothing.
    ''' </summary>
    Public Function getProducto(texto As String) As modEntities.producto
        Dim lst_prod As List(Of modEntities.producto) = modEntities.producto.FillListByFilter(getConn, "", texto, "", 0, "", Nothing, "", 0, 0, False, 0, True, False, Nothing, Date.MinValue, False, Nothing, Date.MinValue, "", 0, "", False, Nothing, Nothing, 0)
        If lst_prod.Count = 1 Then Return lst_prod.First
        Return Nothing
    End Function
    ''' <summary>
    ''' Blank text returns Nothing without a query; otherwise only a single match is returned.
    ''' </summary>
    Public Function getTrabajoPrecio(texto As String) As modEntities.trabajo_precio
        If texto.Trim.Length > 0 Then
            Dim lst_tp As List(Of modEntities.trabajo_precio) = modEntities.trabajo_precio.FillListByFilter(getConn, False, texto)
            If lst_tp.Count = 1 Then Return lst_tp.First
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Lines already taken into a work order (vPendiente False) cannot be edited; the user is told
    ''' so and False is returned.
    ''' </summary>
    Public Function SePuedeModificarLinea() As Boolean
        If Not PresupuestoLinea.vPendiente Then
            MessageBox.Show("No se puede modificar la línea porque ya se la ha agregado a una orden de trabajo.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows or mails the budget using the report configured for its point of sale. When stored
    ''' PDFs are enabled, a first print builds the report and may upload it, while a reprint tries
    ''' the stored PDF first and builds the report only when none comes back. Mailing always builds
    ''' a fresh report.
    ''' </summary>
    Public Sub ImprimirPresupuestoConfigurado(ByRef frmSender As Form, enviarPorMail As Boolean, reimprimiendo As Boolean)
        Dim preguntaIVA As Boolean = cfg_Configuracion.Param_PREGUNTA_IVA_EN_COMPROBANTE_PRESUPUESTO
        Dim NombrePresupuesto As String = GetNombrePresupuestoConfigurado()
        Dim frm As New FrmConsultaReports

        'Si no se envía por mail, lo abro en una ventana
        If Not enviarPorMail Then
            Dim rpt As Object
            Dim pdfRpt As modEntities.foto

            ' The parameter is read as a number, and only the value 1 enables the stored-PDF path;
            ' any other value always builds a fresh report.
            If CDbl(parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Indica si guarda los comprobantes OT/PRESUPUESTO/RECIBO en el webService")) = 1 Then
                If Not reimprimiendo Then
                    'Si no está reimprimendo, siempre genero el reporte
                    rpt = getReportePresupuesto(NombrePresupuesto, preguntaIVA)
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then
                        pdfRpt = SubirPDFPresupuesto(rpt)
                    End If
                Else
                    'Si está reimprimiendo, primero intento obtener el PDF, y, si no se puede, genero el reporte
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then
                        pdfRpt = ObtenerPDFPresupuesto()
                    End If
                End If

                ' Reached on a reprint with no stored PDF, or when the upload was not made. The
                ' report is built only if it was not built already.
                If pdfRpt Is Nothing Then
                    If rpt Is Nothing Then
                        'Genero el reporte si no se generó antes
                        rpt = getReportePresupuesto(NombrePresupuesto, preguntaIVA)
                    End If
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then
                        pdfRpt = SubirPDFPresupuesto(rpt)
                    End If
                End If
            Else
                rpt = getReportePresupuesto(NombrePresupuesto, preguntaIVA)
            End If

            ' A built report is preferred for display, so the PDF viewer opens only on a reprint
            ' that found a stored PDF.
            If Not rpt Is Nothing Then
                'Mostrar reporte
                frm.ReportViewer1.Report = rpt
                frm.ReportViewer1.RefreshReport()
                frm.Show()
            ElseIf Not pdfRpt Is Nothing Then
                'Se almacenó en la nube PDF, muestro visualizador de PDF
                'Pregunto si quiere mostrar también la vuelta al auto
                If reimprimiendo AndAlso Me.Presupuesto.VehiculoEstadoPresupuesto.presupuesto_id > 0 AndAlso
                    MessageBox.Show("¿Desea visualizar la Vuelta Al Auto?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                    ' The vehicle-state copy uses the NORTARIO report with True, the flag
                    ' ImprimirPresupuesto sets when amounts are hidden, and 'IVA INCLUIDO'. It is
                    ' wrapped in a foto that is shown but never inserted, and it takes the stored
                    ' PDF's place for this viewing.
                    Dim rptVueltaAuto As New rptPresupuestoNORTARIO(ClsVariablesSesion.Instancia)
                    rptVueltaAuto.CargarDatos(Presupuesto, True, "IVA INCLUIDO")
                    Dim strFilename As String = String.Format("PRES-VUELTAAUTO {0}.pdf", Presupuesto.nro_presupuesto)
                    pdfRpt = New modEntities.foto With {.EstadoFila = "N"c}
                    pdfRpt.setAdicional("NOMBRE", strFilename)
                    pdfRpt.setAdicional("PATH", modImagenes.ClsImagenFoto.PathAUtilizar)
                    pdfRpt.vArchivoAGuardar = ClsReportes.ReporteToPDFBytes(rptVueltaAuto, strFilename, False)
                    pdfRpt.foto = pdfRpt.vArchivoAGuardar
                    pdfRpt.fotoReal = pdfRpt.foto
                    pdfRpt.presupuesto_id = Presupuesto.id

                    MostrarPDFPresupuesto(pdfRpt)
                Else
                    MostrarPDFPresupuesto(pdfRpt)
                End If
            Else
                MessageBox.Show("No se pudo generar el reporte del comprobante.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            ' After confirmation, the report goes to EnviarPlantilla with the 'PRESUPUESTO'
            ' template for the budget's entity. The mail characteristic is recorded only when that
            ' call reports the mail as sent.
            If MessageBox.Show("¿Está seguro de que desea enviar el comprobante por mail?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lstReportes As New List(Of Telerik.Reporting.Report)
                Dim rpt As Object = getReportePresupuesto(NombrePresupuesto, preguntaIVA)
                lstReportes.Add(rpt)
                Dim mailEnviado As Boolean = False
                modEntidad.ClsCampaniaComunicacion.EnviarPlantilla(Presupuesto.entidad_id, "PRESUPUESTO", lstReportes, mailEnviado)
                If mailEnviado Then
                    ActualizarCaracteristicaEnvioMail(Presupuesto.id)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The point of sale's setting takes precedence; an empty or blank value falls back to the
    ''' 'impresion_presupuesto' property stored for 'FrmFacturaExistencia'.
    ''' </summary>
    Private Function GetNombrePresupuestoConfigurado() As String
        Dim NombrePresupuesto As String = Me.Presupuesto.PuntoVenta.vComprobantePresupuestoAdic
        If String.IsNullOrWhiteSpace(NombrePresupuesto) Then
            NombrePresupuesto = formulario_configuracion.vGetPropiedad("FrmFacturaExistencia", "impresion_presupuesto", Nothing, Nothing).ToString
        End If

        Return NombrePresupuesto
    End Function

    ''' <summary>
    ''' Maps a configured name to a report and loads Presupuesto into it. Any name not listed,
    ''' including an empty one, gets the default rptPresupuesto. Under Option Compare Text the Case
    ''' labels match regardless of letter case.
    ''' </summary>
    Private Function getReportePresupuesto(nombrePresupuestoConfigurado As String, Optional preguntaTipoIVA As Boolean = False) As Object
        'Muestro ventana con reporte
        Dim rpt As Object
        Select Case nombrePresupuestoConfigurado
            Case "PRESUPUESTO BRIVILIX"
                Dim rpt_blan As New subReportePresupuestoBrivilix
                rpt_blan.CargarDatos(Presupuesto)
                rpt = rpt_blan
            Case "PRESUPUESTO EME"
                Dim rptPresupuestoEME As New rptPresupuestoEME
                Dim msgTipoIVA As String = ""
                ' EME asks for the IVA type only when the caller requests it, and does not pass
                ' the budget. SIMPLE CLIMA always asks, passes the budget and also collects extra
                ' text.
                If preguntaTipoIVA Then
                    Dim msgTipoOtraInfo As String = ""
                    msgTipoIVA = modServicios.ClsPresupuesto.IngresarTipoReporte(Nothing, msgTipoOtraInfo)
                End If
                rptPresupuestoEME.CargarDatos(Presupuesto, msgTipoIVA)
                rpt = rptPresupuestoEME
            Case "PRESUPUESTO NORTARIO"
                Dim rptPresupuestoNORTARIO As New rptPresupuestoNORTARIO(ClsVariablesSesion.Instancia)
                rptPresupuestoNORTARIO.CargarDatos(Presupuesto, False, "IVA INCLUIDO")
                rpt = rptPresupuestoNORTARIO
            Case "PRESUPUESTO SIMPLE CLIMA"
                Dim rptPresupuestoSimpleCLIMA As New rptPresupuestoSimpleClimaNuevo
                Dim msgTipoIVA As String = ""
                Dim msgTipoOtraInfo As String = ""
                msgTipoIVA = modServicios.ClsPresupuesto.IngresarTipoReporte(Presupuesto, msgTipoOtraInfo)
                rptPresupuestoSimpleCLIMA.CargarDatos(Presupuesto, msgTipoIVA, msgTipoOtraInfo)
                rpt = rptPresupuestoSimpleCLIMA
            Case Else
                Dim rptPresupuesto As New rptPresupuesto
                rptPresupuesto.CargarDatos(Presupuesto, False)
                rpt = rptPresupuesto
        End Select

        Return rpt
    End Function

    ''' <summary>
    ''' Shows the default report as a child of the sender's MDI parent.
    ''' </summary>
    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuesto(ByRef frmSender As Form)

        Dim frmrpt As New FrmConsultaReports
        Dim rpt As New rptPresupuesto

        rpt.CargarDatos(Presupuesto, False)

        frmrpt.MdiParent = frmSender.MdiParent
        frmrpt.ReportViewer1.Report = rpt

        frmrpt.ReportViewer1.RefreshReport()

        frmrpt.Show()

    End Sub

    ''' <summary>
    ''' Imprime el presupuesto con el tipo de IVA elegido: directo a la impresora o en el visor; sin importes muestra solo
    ''' descripción y cantidad.
    ''' </summary>
    Public Sub ImprimirPresupuesto(imprimirDirecto As Boolean, Optional enviarPorMail As Boolean = False, Optional mostrarImportes As Boolean = False, Optional tipoIVA As String = "")
        ' Mailing goes through ImprimirPresupuestoConfigurado, so the configured report is used
        ' and the other arguments do not apply.
        If enviarPorMail Then
            ImprimirPresupuestoConfigurado(Nothing, True, False)
            Exit Sub
        End If
        Dim rpt As New rptPresupuestoNORTARIO(ClsVariablesSesion.Instancia)
        ' Amounts are hidden by passing the inverse of mostrarImportes, and tipoIVA is forwarded
        ' unchanged.
        rpt.CargarDatos(Presupuesto, Not mostrarImportes, tipoIVA)
        If imprimirDirecto Then
            ClsReportes.ImprimirDirecto(rpt, "")
        Else
            Dim frmrpt As New FrmConsultaReports
            frmrpt.ReportViewer1.Report = rpt
            frmrpt.ReportViewer1.RefreshReport()
            frmrpt.Show()
        End If
    End Sub

    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuestoBrivilix(ByRef frmSender As Form)

        Dim frmrpt As New FrmConsultaReports
        Dim rpt_blan As New subReportePresupuestoBrivilix

        rpt_blan.CargarDatos(Presupuesto)

        frmrpt.MdiParent = frmSender.MdiParent
        frmrpt.ReportViewer1.Report = rpt_blan

        frmrpt.ReportViewer1.RefreshReport()

        frmrpt.Show()

    End Sub

    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuestoEme(ByRef frmSender As Form, enviarPorMail As Boolean, mostrarImportes As Boolean, reimprimiendo As Boolean)
        Dim frmrpt As New FrmConsultaReports
        Dim rptPresupuestoEME As New rptPresupuestoEME

        rptPresupuestoEME.CargarDatos(Presupuesto, "IVA INCLUIDO")

        frmrpt.MdiParent = frmSender.MdiParent
        frmrpt.ReportViewer1.Report = rptPresupuestoEME

        frmrpt.ReportViewer1.RefreshReport()

        frmrpt.Show()

    End Sub

    ''' <summary>
    ''' Turns the report into a PDF and stores it as a foto linked to the budget. Its id goes into
    ''' the budget's 'foto_id' extra field so ObtenerPDFPresupuesto can find it on a reprint. The
    ''' method runs in its own transaction, started by IniciarTrn and committed or rolled back here.
    ''' The foto object is returned even when saving fails, so it still holds the PDF bytes.
    ''' </summary>
    Protected Function SubirPDFPresupuesto(ByRef rpt As Report) As modEntities.foto
        ' File name example: a report named 'rptPresupuestoEME' starts with 'rpt', so after
        ' SinCaracteresInvalidos it becomes 'PRES ' plus the budget number plus '.pdf'. A name
        ' such as 'Presupuesto cliente' only gets '.pdf' appended.
        Dim strFilename As String = SinCaracteresInvalidos(rpt.Name, """\/:*?<>|")

        If strFilename.ToLower.StartsWith("rpt") Then strFilename = String.Format("PRES {0}.pdf", Presupuesto.nro_presupuesto)
        If Not strFilename.ToLower.EndsWith(".pdf") Then strFilename &= ".pdf"

        Dim fotoPDF As New modEntities.foto With {.EstadoFila = "N"c}
        fotoPDF.setAdicional("NOMBRE", strFilename)
        fotoPDF.setAdicional("PATH", modImagenes.ClsImagenFoto.PathAUtilizar)
        fotoPDF.vArchivoAGuardar = ClsReportes.ReporteToPDFBytes(rpt, strFilename, False)
        fotoPDF.foto = fotoPDF.vArchivoAGuardar
        fotoPDF.presupuesto_id = Presupuesto.id

        Dim ClsFoto = New modImagenes.ClsImagenFoto

        IniciarTrn()

        Try
            ' When the photo web service is in use, the bytes are set aside so the row is inserted
            ' without them, then restored and sent with SetWsFoto; otherwise the row is inserted
            ' with the bytes.
            Dim bkupArchivo() As Byte = fotoPDF.foto

            If ClsFoto.usaWSFotos Then
                fotoPDF.foto = Nothing
            End If

            fotoPDF.Insert(getConn, gettrn)

            fotoPDF.foto = bkupArchivo

            If ClsFoto.usaWSFotos Then
                modWebServices.ClsFoto.SetWsFoto(fotoPDF, Nothing)
            End If

            ' The budget's Update runs inside this same transaction, so the 'foto_id' link and the
            ' foto row commit or roll back together.
            Presupuesto.setAdicional("foto_id", fotoPDF.id.ToString)
            Presupuesto.Update(getConn, gettrn)

            gettrn.Commit()
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(My.Resources.ERROR_GUARDAR & vbCrLf & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Return fotoPDF
    End Function

    ''' <summary>
    ''' Returns the stored PDF for a reprint. The 'foto_id' extra field must be numeric and
    ''' positive, and the foto must load, before its content is fetched with GetWsFotoReal. In every
    ''' other case it returns Nothing, which makes the caller build the report.
    ''' </summary>
    Protected Function ObtenerPDFPresupuesto() As modEntities.foto
        Dim foto_id As String = Presupuesto.getAdicional("foto_id")
        If IsNumeric(foto_id) AndAlso foto_id > 0 Then
            Dim fot As New modEntities.foto
            fot.FillByfoto(foto_id, getConn)
            If fot.id > 0 Then
                modWebServices.ClsFoto.GetWsFotoReal(fot)
                Return fot
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the viewer modally with a single-element list whose current item is the given foto.
    ''' </summary>
    Protected Sub MostrarPDFPresupuesto(fot As modEntities.foto)
        Dim lst As New List(Of modEntities.foto)
        lst.Add(fot)

        Dim frm As New modImagenes.FrmImagen(lst, fot, True, True)

        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Records a 'PRESUPUESTO.MAIL_ENVIADO' characteristic for the budget, opened and closed at the
    ''' same moment by the session user. A note the user types is used as both the start and end
    ''' observation. Cancelling leaves them unset, but the record is still inserted. Nothing is
    ''' recorded when no characteristic of that type is cached.
    ''' </summary>
    Protected Sub ActualizarCaracteristicaEnvioMail(PresupuestoId As Integer)
        Dim carac As modEntities.caracteristica = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "PRESUPUESTO.MAIL_ENVIADO")

        If Not carac Is Nothing Then
            Dim pres_car As New presupuesto_caracteristica
            Dim frm_mail As Form = New FrmIngresar("Mail Enviado: ", "Obs.", "", "V"c, 0, True, True)
            ClsEstilo.AplicarEstilo(frm_mail, ClsVariablesSesion.Instancia)

            Dim ret As DialogResult = frm_mail.ShowDialog
            If ret = DialogResult.OK Then
                pres_car.observacion_inicio = frm_mail.Tag
                pres_car.observacion_fin = frm_mail.Tag
            End If

            pres_car.inicio = FechaHora
            pres_car.caracteristica_id = carac.id
            pres_car.usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id

            pres_car.fin = FechaHora
            pres_car.usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id

            pres_car.presupuesto_id = PresupuestoId

            pres_car.Insert(getConn, gettrn)
        End If
    End Sub

#End Region

#Region "Funciones / metodos"
    ''' <summary>
    ''' Asks how many units to remove from PresupuestoLinea and subtracts them. Example: quantity 5,
    ''' remove 2, leaves 3; removing 5 leaves 0 and marks the line 'D', so the next
    ''' PersistirPresupuesto deletes it, or skips it if it was never stored. A non-positive answer
    ''' changes nothing and returns False.
    ''' </summary>
    Public Function QuitarLinea() As Boolean

        With PresupuestoLinea
            Dim lbl As Object = IIf(.trabajo_precio_id > 0, .vTrabajoDescripcion, .vProductoDescripcion)
            Dim cant As Integer = ClsFacturaVta.getCantidad(.cantidad, "Quitar", "Indique cuántas unidades de la línea desea quitar")

            If cant > 0 Then
                .cantidad -= cant
                If .cantidad = 0 Then
                    .EstadoFila = "D"c
                End If
                Return True
            Else
                lbl = Nothing
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' True when the session branch has at least one order.
    ''' </summary>
    Public Function ManjeaOrdenTrabajo() As Boolean
        Return modEntities.orden.FillListBySucursal(ClsVariablesSesion.Instancia.Sucursal.id, getConn).Count <> 0
    End Function

    ''' <summary>
    ''' The checks run in order and the first failure sets motivo; deletion is allowed only when
    ''' motivo stays empty. A missing or unsaved budget fails at once.
    ''' </summary>
    Function SePuedeEliminar(ByRef motivo As String) As Boolean
        motivo = ""
        'Que no tenga ordenes de trabajo
        If Presupuesto Is Nothing OrElse Presupuesto.id = 0 Then
            motivo = "No hay un presupuesto seleccionado."
            Return False
        End If
        With Presupuesto
            If Not .v_NoFacturado Then
                motivo = "El presupuesto está marcado como facturado."
            ElseIf .vOrdenesTrabajoNro.Trim.Length > 0 Then
                motivo = "El presupuesto está cargado en una Orden (" & .vOrdenesTrabajoNro & ")."
            ' An annulled prefactura does not block deletion.
            ElseIf .prefactura_id > 0 AndAlso Not .Prefactura.v_estaAnulada Then
                motivo = "El presupuesto tiene una prefactura asociada (" & .Prefactura.nro_prefactura & ")."
            ElseIf .lstOrdenEntrega.Count() > 0 Then
                motivo = "El presupuesto tiene una Orden de Entrega asociada."
            ElseIf .Tramite_linea.tramite_id > 0 Then
                motivo = "El presupuesto proviene de un trámite y debe darse de baja desde el trámite."
            Else
                'Falta revisar que no tenga la factura del presupuesto
                CargarFacturasDeLasLineas()
                ' Invoices are checked only after every other check has passed;
                ' CargarFacturasDeLasLineas fills each line's lstFacturaLinea before v_FacturasNro
                ' is read.
                If .v_FacturasNro.Trim.Length > 0 Then
                    motivo = "El presupuesto ya fue facturado (Factura " & .v_FacturasNro & ")."
                End If
            End If
        End With

        Return motivo.Length = 0
    End Function

    ''' <summary>
    ''' Fetches the invoice lines for all stored budget lines in one query by distinct id and gives
    ''' each line its own subset. Lines with id 0 get no subset, and when there are no stored lines
    ''' the query is skipped.
    ''' </summary>
    Private Sub CargarFacturasDeLasLineas()
        Dim lst_pres_ln_ids As List(Of Integer) = Presupuesto.lstPresupuestoLinea.Where(Function(pl) pl.id > 0).Select(Function(pl) pl.id).Distinct.ToList

        If lst_pres_ln_ids.Count = 0 Then Exit Sub

        Dim lst_ll As List(Of factura_linea) = factura_linea.FillListByPresupuestoLineaIDS(lst_pres_ln_ids)

        For Each pln As presupuesto_linea In Presupuesto.lstPresupuestoLinea
            pln.lstFacturaLinea = lst_ll.FindAll(Function(x) x.presupuesto_linea_id = pln.id)
        Next

    End Sub

    ''' <summary>
    ''' Writes the deletion log first, then deletes characteristics and lines before the header, all
    ''' in the caller's transaction. Children that were never stored (id 0) are skipped. This method
    ''' makes no eligibility checks of its own; those are in SePuedeEliminar.
    ''' </summary>
    Public Sub EliminarPresupuesto()
        With Presupuesto
            Dim msg As String = "ELIMINACION PRESUPUESTO " & .nro_presupuesto & ". Fecha: " & .fechahora & ". Cliente: " & .vCliente & ". Total: " & String.Format("{0:c2}", .vPrecioTotal)
            Dim lg As New log("ELIMINACION PRESUPUESTO", "presupuesto", msg)
            lg.setAdicional("id", .id)
            lg.Insert(getConn, gettrn)

            For Each pc As presupuesto_caracteristica In .lst_PresupuestoCaracteristica
                If pc.id > 0 Then
                    pc.Delete(getConn, gettrn)
                End If
            Next

            For Each pl In .lstPresupuestoLinea
                If pl.id > 0 Then
                    pl.Delete(getConn, gettrn)
                End If
            Next

            .Delete(getConn, gettrn)
        End With
    End Sub

#End Region

End Class
