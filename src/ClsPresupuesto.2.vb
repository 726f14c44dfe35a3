' Handles the quote (presupuesto) that the user is working on. It loads filtered lists of quotes
' with their lines. It saves a quote together with its vehicle or equipment, their state records
' and the quote lines, and writes change logs. It checks stock for the lines and sorts invoice
' lines by whether their price may be edited. It adds and removes lines through dialogs, prints or
' mails the configured report and stores its PDF, and checks and performs deletion. All of these
' methods share the lazily created entity properties, above all Presupuesto and PresupuestoLinea.
' The persistence methods write through getConn and gettrn and never start or commit a
' transaction, so the caller owns it. Option Compare Text makes every string =, <> and Select Case
' in the file case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modReportes
Imports modImagenes
Imports modPermisos
Imports modEstilos
Imports modStock
Imports modWebServices
Imports modEntidad
Imports Telerik.Reporting

''' <summary>
''' Holds the working state for one quote screen. Each entity property creates an empty instance on
''' its first read, so callers never receive Nothing from a getter.
''' </summary>
Public Class ClsPresupuesto
    Inherits ClsMain

#Region "Atributos"
    ''' <summary>
    ''' Backing field for Cliente. Assigning Nothing only resets it, because the next read of
    ''' Cliente builds a new empty cliente.
    ''' </summary>
    Private _Cliente As cliente
    Public Property Cliente() As cliente
        Get
            If _Cliente Is Nothing Then _Cliente = New cliente
            Return _Cliente
        End Get
        Set(ByVal value As cliente)
            _Cliente = value
        End Set
    End Property

    Private _ClienteSucursal As cliente_sucursal
    Public Property ClienteSucursal() As cliente_sucursal
        Get
            If _ClienteSucursal Is Nothing Then _ClienteSucursal = New cliente_sucursal
            Return _ClienteSucursal
        End Get
        Set(ByVal value As cliente_sucursal)
            _ClienteSucursal = value
        End Set
    End Property

    Private _Vehiculo As vehiculo
    Public Property Vehiculo() As vehiculo
        Get
            If _Vehiculo Is Nothing Then _Vehiculo = New vehiculo
            Return _Vehiculo
        End Get
        Set(ByVal value As vehiculo)
            _Vehiculo = value
        End Set
    End Property

    Private _VehiculoEstado As vehiculo_estado
    Public Property VehiculoEstado() As vehiculo_estado
        Get
            If _VehiculoEstado Is Nothing Then _VehiculoEstado = New vehiculo_estado
            Return _VehiculoEstado
        End Get
        Set(ByVal value As vehiculo_estado)
            _VehiculoEstado = value
        End Set
    End Property

    Private _Equipo As equipo
    Public Property Equipo() As equipo
        Get
            If _Equipo Is Nothing Then _Equipo = New equipo
            Return _Equipo
        End Get
        Set(ByVal value As equipo)
            _Equipo = value
        End Set
    End Property

    Private _EquipoEstado As equipo_estado
    Public Property EquipoEstado() As equipo_estado
        Get
            If _EquipoEstado Is Nothing Then _EquipoEstado = New equipo_estado
            Return _EquipoEstado
        End Get
        Set(ByVal value As equipo_estado)
            _EquipoEstado = value
        End Set
    End Property
    ''' <summary>
    ''' The quote on which every persistence, printing and deletion method in this class works. Its
    ''' getter never returns Nothing, so even SePuedeEliminar's Nothing test can only fail through
    ''' the id check.
    ''' </summary>
    Private _Presupuesto As presupuesto
    Public Property Presupuesto() As presupuesto
        Get
            If _Presupuesto Is Nothing Then _Presupuesto = New presupuesto
            Return _Presupuesto
        End Get
        Set(ByVal value As presupuesto)
            _Presupuesto = value
        End Set
    End Property

    ''' <summary>
    ''' The line currently being edited. AgregarLinea assigns Nothing here so that its next read
    ''' creates a fresh line, and QuitarLinea and SePuedeModificarLinea act on whatever line is held
    ''' here.
    ''' </summary>
    Private _PresupuestoLinea As presupuesto_linea
    Public Property PresupuestoLinea() As presupuesto_linea
        Get
            If _PresupuestoLinea Is Nothing Then _PresupuestoLinea = New presupuesto_linea
            Return _PresupuestoLinea
        End Get
        Set(ByVal value As presupuesto_linea)
            _PresupuestoLinea = value
        End Set
    End Property

    Private _ProductoCantidad As producto_cantidad
    Public Property ProductoCantidad() As producto_cantidad
        Get
            If _ProductoCantidad Is Nothing Then _ProductoCantidad = New producto_cantidad
            Return _ProductoCantidad
        End Get
        Set(ByVal value As producto_cantidad)
            _ProductoCantidad = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list sorted by razon_social from the shared enumerated cache. Callers may add
    ''' to or remove from the result without altering the cache, although the proveedor objects
    ''' themselves are the same instances.
    ''' </summary>
    Function getListaProveedores() As List(Of proveedor)
        Dim lst As New List(Of proveedor)
        Dim lst_ord As IOrderedEnumerable(Of proveedor)
        lst_ord = From p As proveedor In ClsEnumerados.Instancia.lst_Proveedor Order By p.razon_social
        lst.AddRange(lst_ord)
        Return lst
    End Function
    ''' <summary>
    ''' Same pattern as getListaProveedores, for the cached branches sorted by nombre.
    ''' </summary>
    Function getListaSucursales() As List(Of sucursal)
        Dim lst As New List(Of sucursal)
        Dim lst_ord As IOrderedEnumerable(Of sucursal)
        lst_ord = From s As sucursal In ClsEnumerados.Instancia.lst_Sucursal Order By s.nombre
        lst.AddRange(lst_ord)
        Return lst
    End Function

    ''' <summary>
    ''' Result of the Cargar* methods. Each load replaces the whole list instead of appending to it.
    ''' </summary>
    Private _lst_presupuesto As List(Of presupuesto)
    Public Property lst_Presupuesto() As List(Of presupuesto)
        Get
            If _lst_presupuesto Is Nothing Then
                _lst_presupuesto = New List(Of presupuesto)
            End If
            Return _lst_presupuesto
        End Get
        Set(ByVal value As List(Of presupuesto))
            _lst_presupuesto = value
        End Set
    End Property

    Private _lstPresupuestoLinea As List(Of presupuesto_linea)
    Public Property lstPresupuestoLinea() As List(Of presupuesto_linea)
        Get
            If _lstPresupuestoLinea Is Nothing Then _lstPresupuestoLinea = New List(Of presupuesto_linea)
            Return _lstPresupuestoLinea
        End Get
        Set(ByVal value As List(Of presupuesto_linea))
            _lstPresupuestoLinea = value
        End Set
    End Property
    ''' <summary>
    ''' Pairs of line id and quote id that CargarPresupuestosPendientes must leave out even when
    ''' those lines are still pending.
    ''' </summary>
    Private _lstBlackPresupLinea As List(Of presupuesto_linea)
    Public Property lstBlackPresupLinea() As List(Of presupuesto_linea)
        Get
            If _lstBlackPresupLinea Is Nothing Then _lstBlackPresupLinea = New List(Of presupuesto_linea)
            Return _lstBlackPresupLinea
        End Get
        Set(ByVal value As List(Of presupuesto_linea))
            _lstBlackPresupLinea = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Carga los presupuestos del último año con líneas pendientes.
    ''' </summary>
    Public Sub CargarPresupuestosPendientes()
        ' The window runs from one year before today through today. It uses the current Cliente,
        ' Vehiculo and Equipo properties, keeps only quotes whose lines are not all in orders
        ' (SinOT True), and passes sinTramite True to the query.
        CargarPresupuestos(FechaHoy.AddYears(-1), FechaHoy, Cliente,
                           Vehiculo, True, Equipo:=Equipo, sinTramite:=True)

        'En la lista actual recorrer los presupuestos para quitar las relaciones con 
        'las líneas que no estén pendientes o que estén en 'lstBlackPresupLinea', y eliminar los presupuestos que no tengan líneas.
        For Each p As presupuesto In (From pr As presupuesto In lst_Presupuesto Select pr).ToList
            p.lstPresupuestoLinea.RemoveAll(Function(x) Not x.vPendiente OrElse lstBlackPresupLinea.Exists(Function(y) y.id = x.id _
                                                        And y.presupuesto_id = x.presupuesto_id))
            ' Removing from lst_Presupuesto inside the loop is possible only because the loop
            ' walks a ToList snapshot. Enumerating lst_Presupuesto directly would throw once it
            ' changes.
            If p.lstPresupuestoLinea.Count = 0 Then lst_Presupuesto.Remove(p)
        Next

    End Sub

    ''' <summary>
    ''' Carga los presupuestos en el rango de fechas indicado. Si se envían parámetros, los complementa.
    ''' </summary>
    ''' <param name="SinOT">True: sólo los que no tienen todas sus líneas en OT/OP. False: Sólo los que sí tienen. Nothing: Todos sin filtrar.</param>
    ''' <param name="sucursal_id">Opcional. 0 por defecto para "todas".</param>
    ''' <param name="Equipo">Opcional. Nothing por defecto.</param>
    Public Sub CargarPresupuestos(desde As Date, hasta As Date, Cliente As cliente,
                                  Optional Vechiculo As vehiculo = Nothing, Optional SinOT As Boolean? = False,
                                  Optional sucursal_id As Integer = 0,
                                  Optional lstRubros As List(Of rubro) = Nothing,
                                  Optional lstCaracteristica As List(Of caracteristica) = Nothing,
                                  Optional Equipo As equipo = Nothing,
                                  Optional ClienteSucursal As cliente_sucursal = Nothing,
                                  Optional sinTramite As Boolean? = Nothing)
        ' Each optional entity is reduced to its id, and 0 is sent to the query when the entity
        ' was not given.
        Dim vIdVeh As Integer = 0
        If Vechiculo IsNot Nothing Then vIdVeh = Vechiculo.id
        Dim vIdEq As Integer = 0
        Dim vIdClienteSuc As Integer = 0
        If Equipo IsNot Nothing Then vIdEq = Equipo.id
        If ClienteSucursal IsNot Nothing Then vIdClienteSuc = ClienteSucursal.id
        Dim lstRubrosIds As List(Of Integer) = Nothing
        ' Stays Nothing when no rubros are given, and the query receives it that way.
        If lstRubros IsNot Nothing Then lstRubrosIds = (From r As rubro In lstRubros Select r.id).ToList
        ' Cliente is dereferenced with no check, so callers must pass a cliente object, even an
        ' empty one. SinOT is also forwarded to the query itself.
        lst_Presupuesto = modEntities.presupuesto.FillListByFiltros(desde, hasta, sucursal_id, Cliente.id, vIdVeh, SinOT, lstRubrosIds,
                                         lstCaracteristica, vIdEq, vIdClienteSuc, sinTramite)

        ' Relations must be loaded before the SinOT filter below, because that filter reads each
        ' quote's lines and their active orders.
        modEntities.presupuesto.CargarRelaciones(lst_Presupuesto)

        'Filtrar los presupuestos con SinOT 
        If SinOT IsNot Nothing Then
            ' The list is rebuilt here only when SinOT is True. When it is False the list stays
            ' exactly as FillListByFiltros returned it.
            Dim vLstPres As List(Of presupuesto) = New List(Of presupuesto)
            Dim vAgregar As Object
            If SinOT = True Then
                ' A quote is kept only if none of its lines has an active production order or work
                ' order, and a quote with no lines is kept. For example, if a quote has three
                ' lines and the second has one active work order, the quote is dropped.
                For Each pres As presupuesto In lst_Presupuesto
                    vAgregar = True
                    For Each pl As presupuesto_linea In pres.lstPresupuestoLinea
                        If pl.vLstOrdenProductoActivos.Count > 0 Or pl.vLstOrdenTrabajoActivos.Count > 0 Then
                            vAgregar = False
                            Exit For
                        End If
                    Next
                    If CBool(vAgregar) Then vLstPres.Add(pres)
                Next
                lst_Presupuesto = vLstPres
            End If
        End If

    End Sub

    Public Sub CargarPresupuestosPorVehiculo(desde As Date, hasta As Date, Vehiculo As vehiculo)
        ' Loads every quote of the vehicle through the session connection, and the desde and hasta
        ' parameters take no part in the query.
        lst_Presupuesto = modEntities.presupuesto.FillListByVehiculo(Vehiculo.id, ClsVariablesSesion.Instancia.getConn)
        ' Both bounds are inclusive. If hasta carries no time part, quotes timed later that same
        ' day fall outside the range.
        lst_Presupuesto = lst_Presupuesto.FindAll(Function(x) x.fechahora >= desde AndAlso x.fechahora <= hasta)
    End Sub

#Region "Persistencia"

    ''' <summary>
    ''' Builds a readable change description by comparing against the stored quote, then saves the
    ''' header, any new vehicle or equipment state links and every line. It writes one log entry
    ''' when something changed. Everything runs on the caller's connection and transaction.
    ''' </summary>
    Public Sub PersistirPresupuesto()
        Dim observacion As String = ""
        With Presupuesto
            'Antes de persistir verificar el nro 
            If .id = 0 Then
                If .usuario_id = 0 Then .usuario_id = ClsVariablesSesion.Instancia.Usuario.id

                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            End If

            'Aqui verificamos si el nro está repetido, tomando el último nro
            If .NroRepetido() Then
                ' Keeps the existing prefix (the text before the first dash) and takes the
                ' sequence part from ReturnLastNro. For "12-77" the prefix is "12". With no dash,
                ' posGuion becomes 0 and the prefix is empty.
                Dim ultimoNro = .ReturnLastNro()
                Dim posGuion As Integer = .nro_presupuesto.IndexOf("-")
                If posGuion < 0 Then posGuion = 0
                Dim pvNro = .nro_presupuesto.Substring(0, posGuion)

                ' Reconstruir nro_presupuesto con el mismo formato
                .nro_presupuesto = modFunciones.FuncUtiles.CerosAIzq(pvNro, 4, "0", True) & "-" &
                       modFunciones.FuncUtiles.CerosAIzq(ultimoNro, 8, "0", True)
            End If

            ' For an existing quote, the stored copy is read fresh by id to describe what changed.
            ' Under Option Compare Text, observaciones that differ only in letter case are not
            ' logged as a change.
            If .id > 0 Then
                'Fue modificación. Controlamos
                Dim PresupuestoOriginal As New presupuesto
                PresupuestoOriginal.FillBypresupuesto(.id, getConn)
                If PresupuestoOriginal.id > 0 Then
                    'Descriptores
                    If PresupuestoOriginal.entidad_id <> .entidad_id Then
                        observacion = "Cliente: " & PresupuestoOriginal.vCliente & "->" & .vCliente & " | "
                    End If
                    If PresupuestoOriginal.usuario_id <> .usuario_id Then
                        observacion &= "Vendedor: " & PresupuestoOriginal.vUsuario & "->" & .vUsuario & " | "
                    End If
                    If PresupuestoOriginal.observaciones <> .observaciones Then
                        observacion &= "Observaciones: " & PresupuestoOriginal.observaciones & "->" & .observaciones & " | "
                    End If
                    ' Totals are written in currency format with two decimals, using the current
                    ' culture.
                    If PresupuestoOriginal.vPrecioTotal <> .vPrecioTotal Then
                        observacion &= "Total: " & String.Format("{0:c2}", PresupuestoOriginal.vPrecioTotal) & "->" & String.Format("{0:c2}", .vPrecioTotal) & " | "
                    End If
                End If
            End If

            'Ahora sí persistimos al Pres
            .InsertUpdate(getConn, gettrn)

            'Si nos trajeron una caracteristica_vehiculo_estado, la persistimos aquí
            If .VehiculoEstadoPresupuesto.presupuesto_id = 0 And Presupuesto.VehiculoEstadoPresupuesto.vehiculo_estado_id > 0 Then
                ' A vehicle state link is written only when it carries a state id and no quote
                ' yet. Its quote id is copied after InsertUpdate, so a newly inserted quote
                ' already has its id here.
                .VehiculoEstadoPresupuesto.presupuesto_id = .id
                .VehiculoEstadoPresupuesto.Insert(getConn, gettrn)
            End If
            'Si nos trajeron una caracteristica_equipo_estado, la persistimos aquí
            If .EquipoEstadoPresupuesto.presupuesto_id = 0 And Presupuesto.EquipoEstadoPresupuesto.equipo_estado_id > 0 Then
                ' Same rule as the vehicle link, applied to the equipment state link.
                .EquipoEstadoPresupuesto.presupuesto_id = .id
                .EquipoEstadoPresupuesto.Insert(getConn, gettrn)
            End If

            'Ahora persistimos las lineas que van cambiando
            For Each pl As presupuesto_linea In .lstPresupuestoLinea
                ' Lines receive the quote id only after the header has been saved. A moneda_id of
                ' 0 defaults to 1.
                pl.presupuesto_id = Presupuesto.id
                If pl.moneda_id = 0 Then pl.moneda_id = 1
                ' "D" marks a line for deletion. Every other row state inserts or updates the
                ' line.
                Select Case CChar(pl.EstadoFila)
                    Case "D"
                        ' A "D" line with id 0 was never stored, so it is skipped and nothing is
                        ' written or logged for it.
                        If pl.id > 0 Then 'al ser una actualizacion, es posible que esten modificando nuevamente
                            'Antes de borrarla, quitamos las referencias a OT/OP
                            Dim vOrdenesVinc As String = ""
                            ' Linked production and work orders are detached (presupuesto_linea_id
                            ' set to 0) before the line is deleted. vOrdenesVinc keeps only the
                            ' last order number seen, so with two linked orders the log names only
                            ' the second one.
                            For Each op As orden_producto_stk In pl.lstOrdenProducto
                                vOrdenesVinc = op.Orden.nro_orden
                                op.presupuesto_linea_id = 0
                                op.Update(getConn, gettrn)
                            Next
                            For Each ot As orden_trabajo In pl.lstOrdenTrabajo
                                vOrdenesVinc = ot.Orden.nro_orden
                                ot.presupuesto_linea_id = 0
                                ot.Update(getConn, gettrn)
                            Next
                            pl.Delete(getConn, gettrn)
                            observacion &= "Línea eliminada: " & pl.cantidad & " " & pl.descripcion & If(String.IsNullOrWhiteSpace(vOrdenesVinc), "", ". OT anteriormente vinculada: " & vOrdenesVinc) & " | "
                        End If
                    Case Else
                        If pl.id > 0 Then
                            'Observación de línea
                            Dim plx As New presupuesto_linea
                            ' The stored line supplies the old quantity for the log. The
                            ' description shown on both sides of the arrow comes from the line in
                            ' memory.
                            plx.FillBypresupuesto_linea(pl.id, getConn)
                            If plx.id > 0 Then
                                observacion &= "Línea modificada: " & plx.cantidad & " " & pl.descripcion & "->" & pl.cantidad & " " & pl.descripcion & " | "
                            End If
                        ElseIf Presupuesto.id > 0 Then
                            observacion &= "Línea agregada: " & pl.cantidad & " " & pl.descripcion & " | "
                        End If

                        pl.InsertUpdate(getConn, gettrn)

                End Select
            Next
        End With

        'Registro log
        If observacion.Trim.Length > 0 Then
            Dim lg = New log("MODIFICACION PRESUPUESTO",
                            "presupuesto", observacion)
            lg.setAdicional("id", CStr(Presupuesto.id))
            lg.Insert(getConn, gettrn)
        End If

    End Sub

    ''' <summary>
    ''' Saves the vehicle, its client link and its state record when vehicle data was entered, then
    ''' always saves the quote. This order lets PersistirPresupuesto link the state that was just
    ''' saved.
    ''' </summary>
    Public Sub PersistirPresupuestoVehiculo()

        With Presupuesto
            If .Vehiculo.vDatosCargados Then

                ' Saving a vehicle through a quote always leaves it active.
                If Not .Vehiculo.activo Then .Vehiculo.activo = True
                ' InsertUpdate's return value becomes the quote's vehiculo_id.
                .vehiculo_id = .Vehiculo.InsertUpdate(getConn, gettrn)

                If .Cliente.id > 0 Then
                    ' A missing client-vehicle link is inserted. A link that was dropped is
                    ' reactivated by resetting baja to its type's default value from dbCOLUMNS.
                    ' After either write the cached list is cleared.
                    Dim cv As cliente_vehiculo = .Vehiculo.lstClienteVehiculo.Find(Function(x) x.cliente_id = .Cliente.id)
                    If cv Is Nothing Then
                        cv = New cliente_vehiculo
                        cv.cliente_id = .Cliente.id
                        cv.vehiculo_id = .Vehiculo.id
                        cv.Insert(getConn, gettrn)
                        .Vehiculo.lstClienteVehiculo = Nothing
                    Else
                        If cv.vDadoDeBaja Then
                            cv.baja = dbCOLUMNS.getDefaultValue(cv.baja.GetType)
                            cv.Update(getConn, gettrn)
                            .Vehiculo.lstClienteVehiculo = Nothing
                        End If
                    End If
                End If
                ' Points the state at the saved vehicle before it is persisted.
                ' PersistirVueltaAuto then copies the state id into the link that
                ' PersistirPresupuesto inserts.
                .VehiculoEstadoPresupuesto.Vehiculo_estado.vehiculo_id = .vehiculo_id
                PersistirVueltaAuto(.VehiculoEstadoPresupuesto)
            End If
            PersistirPresupuesto()
        End With
    End Sub

    ''' <summary>
    ''' Same flow as PersistirPresupuestoVehiculo for equipment. Here a missing client link is
    ''' inserted, but an existing one is never reactivated and activo is not touched.
    ''' </summary>
    Public Sub PersistirPresupuestoEquipo()

        With Presupuesto
            If .Equipo.vDatosCargados Then

                .equipo_id = .Equipo.InsertUpdate(getConn, gettrn)

                If .Cliente.id > 0 Then
                    If Not .Equipo.lstClienteEquipo.Exists(Function(x) x.cliente_id = .Cliente.id) Then
                        Dim ce As New cliente_equipo
                        ce.cliente_id = .Cliente.id
                        ce.equipo_id = .Equipo.id
                        ce.Insert(getConn, gettrn)
                        .Equipo.lstClienteEquipo = Nothing
                    End If
                End If
                .EquipoEstadoPresupuesto.Equipo_estado.equipo_id = .equipo_id
                PersistirEstadoEquipo(.EquipoEstadoPresupuesto)

            End If
            PersistirPresupuesto()
        End With
    End Sub

    ''' <summary>
    ''' A row state that equals Nothing as a Char means nothing changed. Any other state saves the
    ''' underlying vehiculo_estado first and copies its new id into the link, which
    ''' PersistirPresupuesto writes later.
    ''' </summary>
    Public Sub PersistirVueltaAuto(vep As vehiculo_estado_presupuesto)
        Select Case CChar(vep.EstadoFila)
            Case Nothing  'No hay nada que batir
            Case Else
                'Persistimos el original
                PersistirVueltaAuto(vep.Vehiculo_estado)
                vep.vehiculo_estado_id = vep.Vehiculo_estado.id
        End Select
    End Sub

    ''' <summary>
    ''' Writes the state only when data was entered or it already exists. For an existing record it
    ''' logs the field differences found by ClsDiffObject against the stored copy before updating.
    ''' </summary>
    Public Sub PersistirVueltaAuto(VehEstado As vehiculo_estado)
        With VehEstado
            If .vDatosCargados Or .id > 0 Then
                ' Falls back to the attached Vehiculo's id when no vehiculo_id was set.
                If .vehiculo_id = 0 Then .vehiculo_id = .Vehiculo.id
                If .id > 0 Then
                    Dim vfrmBase As New vehiculo_estado
                    vfrmBase.FillByvehiculo_estado(.id, getConn)
                    If vfrmBase.id > 0 Then
                        Dim diffe As New ClsDiffObject(vfrmBase, VehEstado)
                        If diffe.lstDiferencias.Count > 0 Then
                            Dim lg As log = New log("MODIFICACION VUELTA AL AUTO",
                                                            "vehiculo_estado", diffe.vDiferenciasEnLinea)
                            lg.setAdicional("id", CStr(.id))
                            lg.Insert(getConn, gettrn)
                        End If
                        ' Set whenever the stored record is found, even if no difference was
                        ' logged.
                        .setAdicional("ultima_modificacion", CStr(FechaHora))
                    End If
                End If

                .InsertUpdate(getConn, gettrn)
                ' Clearing the row state marks the record as saved.
                .EstadoFila = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Equipment version of the vehicle state link method: unchanged links are skipped, and
    ''' otherwise the state is saved before its id is copied.
    ''' </summary>
    Public Sub PersistirEstadoEquipo(eep As equipo_estado_operacion)
        Select Case CChar(eep.EstadoFila)
            Case Nothing  'No hay nada que batir
            Case Else
                'Persistimos el original
                PersistirEstadoEquipo(eep.Equipo_estado)
                eep.equipo_estado_id = eep.Equipo_estado.id
        End Select
    End Sub
    ''' <summary>
    ''' Equipment version of the vehicle state save, with the same diff logging, ultima_modificacion
    ''' stamp and row-state reset.
    ''' </summary>
    Public Sub PersistirEstadoEquipo(EquipoEstado As equipo_estado)
        With EquipoEstado
            If .vDatosCargados Or .id > 0 Then
                If .equipo_id = 0 Then .equipo_id = .Equipo.id
                If .id > 0 Then
                    Dim vfrmBase As New equipo_estado
                    vfrmBase.FillByequipo_estado(.id, getConn)
                    If vfrmBase.id > 0 Then
                        Dim diffe As New ClsDiffObject(vfrmBase, EquipoEstado)
                        If diffe.lstDiferencias.Count > 0 Then
                            Dim lg As log = New log("MODIFICACION ESTADO EQUIPO",
                                                            "equipo_estado", diffe.vDiferenciasEnLinea)
                            lg.setAdicional("id", CStr(.id))
                            lg.Insert(getConn, gettrn)
                        End If
                        .setAdicional("ultima_modificacion", CStr(FechaHora))
                    End If
                End If
                .InsertUpdate(getConn, gettrn)
                .EstadoFila = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Older strategy that deletes every stored line and reinserts all current lines, instead of
    ''' updating each line by its row state.
    ''' </summary>
    <Obsolete("Usar PersistirPresupuesto(), que hace inserta/modifica sin eliminar el presupuesto existente.")>
    Sub PersistirPresupuesto(moneda_id As Integer)

        Dim presOriginal As New presupuesto
        If CStr(Presupuesto.EstadoFila) = "U" And Presupuesto.id > 0 Then
            'Vamos a tomar el presupuesto original para eliminar las líneas
            'Y volver a cargarlas por completo (es más sencillo que actualizar cada línea)
            presOriginal.FillBypresupuesto(Presupuesto.id, getConn)

            'Eliminando las líneas originales
            For Each pl As presupuesto_linea In presOriginal.lstPresupuestoLinea
                pl.Delete(getConn, gettrn)
            Next
            'Actualizando el presupuesto
            Presupuesto.Update(getConn, gettrn)
        Else
            If Presupuesto.id = 0 Then 'Es inserción
                With Presupuesto
                    .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    'Controlamos que no esté repetido el nro_presupuesto
                    If .NroRepetido() Then .nro_presupuesto = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True) & "-" & FuncUtiles.CerosAIzq(.ReturnLastNro, 8, "0", True)
                    'Damos de alta el presupuesto
                    .Insert(getConn, gettrn)

                End With
            End If
        End If

        'Damos de alta las líneas de presupuesto
        For Each pl As presupuesto_linea In Presupuesto.lstPresupuestoLinea
            pl.presupuesto_id = Presupuesto.id
            ' Lines without a currency take the moneda_id passed in.
            If pl.moneda_id = 0 Then pl.moneda_id = moneda_id
            pl.Insert(getConn, gettrn)
        Next

        'Registramos el log, si hubieron diferencias
        If CStr(Presupuesto.EstadoFila) = "U" Then
            Dim observacion As String = ""
            'Descriptores
            If presOriginal.entidad_id <> Presupuesto.entidad_id Then
                observacion = "Cliente: " & presOriginal.vCliente & "->" & Presupuesto.vCliente & " | "
            End If
            If presOriginal.usuario_id <> Presupuesto.usuario_id Then
                observacion &= "Vendedor: " & presOriginal.vUsuario & "->" & Presupuesto.vUsuario & " | "
            End If
            If presOriginal.observaciones <> Presupuesto.observaciones Then
                observacion &= "Observaciones: " & presOriginal.observaciones & "->" & Presupuesto.observaciones & " | "
            End If
            ' Compares the summed quantity of all lines, for example 3 stored against 5 now, which
            ' is logged as "# Productos: 3->5".
            If presOriginal.lstPresupuestoLinea.Sum(Function(x) x.cantidad) <> Presupuesto.lstPresupuestoLinea.Sum(Function(x) x.cantidad) Then
                observacion &= "# Productos: " & presOriginal.lstPresupuestoLinea.Sum(Function(x) x.cantidad) & "->" & Presupuesto.lstPresupuestoLinea.Sum(Function(x) x.cantidad) & " | "
            End If
            If presOriginal.vPrecioTotal <> Presupuesto.vPrecioTotal Then
                observacion &= "Total: " & String.Format("{0:c2}", presOriginal.vPrecioTotal) & "->" & String.Format("{0:c2}", Presupuesto.vPrecioTotal) & " | "
            End If

            Dim lg As log = New log("MODIFICACION PRESUPUESTO",
                            "presupuesto", Presupuesto.id, CStr(observacion))
            ' The log is inserted only when its text is not empty.
            If lg.log.Length > 0 Then lg.Insert(getConn, gettrn)
        End If
    End Sub

#End Region

#Region "Funciones"
    ''' <summary>
    ''' Busca la vuelta al auto vigente en una fecha pasada por parámetro, o un vehiculo_estado nuevo si no encontró ninguna vigente en esa fecha.
    ''' </summary>
    Function getVehiculoEstado(Vehiculo As vehiculo, Optional fechaHasta As DateTime = Nothing) As vehiculo_estado
        ' Returns a blank vehiculo_estado when the vehicle is unsaved, has no states, or has none
        ' in force at the date. An omitted date (DateTime.MinValue) means today.
        If Vehiculo.id > 0 AndAlso Vehiculo.lstVehiculoEstado.Count > 0 Then
            If fechaHasta = Nothing Then fechaHasta = FechaHoy
            Dim vVehEstado = vehiculo_estado.getVigenteHasta(Vehiculo.lstVehiculoEstado, fechaHasta)
            If vVehEstado.id > 0 Then
                Return vVehEstado
            End If
        End If
        Return New vehiculo_estado
    End Function

    ''' <summary>
    ''' Busca el estado del equipo vigente en una fecha pasada por parámetro, o un equipo_estado nuevo si no encontró ninguno vigente en esa fecha.
    ''' </summary>
    Function getEquipoEstado(Equipo As equipo, Optional fechaHasta As DateTime = Nothing) As equipo_estado
        ' Equipment counterpart of getVehiculoEstado, with the same blank-result and default-date
        ' rules.
        If Equipo.id > 0 AndAlso Equipo.lstEquipoEstado.Count > 0 Then
            If fechaHasta = Nothing Then fechaHasta = FechaHoy
            Dim vEq = equipo_estado.getVigenteHasta(Equipo.lstEquipoEstado, fechaHasta)
            If vEq.id > 0 Then
                Return vEq
            End If
        End If
        Return New equipo_estado
    End Function

    ''' <summary>
    ''' Returns True when every product line can be covered and assigns each line where its units
    ''' come from. It returns False as soon as one line cannot be covered. Lines without a product
    ''' are ignored.
    ''' </summary>
    Public Function CargarProductoStock(lstPresLn As List(Of presupuesto_linea)) As Boolean
        Dim lst_DepositoId As List(Of Integer)
        Dim vlstPS As New List(Of producto_stk)
        Dim vlstProdQuedanConQueReemp As New List(Of producto_stk)
        Dim vlstProdCant As New List(Of producto_cantidad)
        ' Returns True at once when no line has a product, so there is nothing to check.
        If lstPresLn.Find(Function(x) x.producto_id > 0) Is Nothing Then Return True

        For Each pl In lstPresLn
            If pl.producto_id = 0 Then Continue For
            If pl.Producto.es_producto_stk Then
                'Hay que cargar los producto_stk
                vlstPS = producto_stk.FillListByParameters(False, (From lst As presupuesto_linea In lstPresLn Where lst.Producto.es_producto_stk Select lst.producto_id).ToList,
                                                           "", ClsVariablesSesion.Instancia.Sucursal.id, 0, 0, True, 0, "", False, False, Nothing, "VENTA", 0, 0, Nothing,
                                                           False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, 0, Nothing, Nothing)
                'Chequear que siempre haya suficientes disponibles, para cada producto de stock
                For Each x In (From lst As presupuesto_linea In lstPresLn Where lst.Producto.es_producto_stk)
                    ' Needs at least as many individual units as the line's quantity. For example,
                    ' 3 requested with only 2 units available returns False.
                    If x.cantidad > (From ps As producto_stk In vlstPS Where ps.producto_id = x.producto_id).ToList.Count Then Return False
                    x.v_lstProductoStock = (From ps As producto_stk In vlstPS Where ps.producto_id = x.producto_id
                                            Order By ps.v_deposito_id).ToList.Take(x.cantidad).ToList
                    'Estos los retiro para que no pueda reemplazar a otros.
                    vlstPS.RemoveAll(Function(z) x.v_lstProductoStock.Exists(Function(y) y.id = z.id))
                Next
            Else
                'Está cargado por cantidad. Nos fijamos los depósitos que maneja la suc de VTA.
                Dim lstDepos As New List(Of deposito)
                ' For quantity-managed products, only deposits of the session branch's "VENTA"
                ' sectors are searched.
                For Each s As sector In ClsVariablesSesion.Instancia.Sucursal.lst_Sector.FindAll(Function(x) x.tipo = "VENTA")
                    lstDepos.AddRange(s.lst_Deposito)
                Next
                Dim vprop As New List(Of Integer) From {pl.producto_id}
                lst_DepositoId = (From d As deposito In lstDepos Select d.id).ToList

                vlstProdCant = producto_cantidad.FillListByProductoDepositoSucursalIds(vprop, lst_DepositoId, Nothing, getConn)

                'Ordenamos por cantidad, de mayor a menor
                vlstProdCant = (From p As producto_cantidad In vlstProdCant Select p Order By p.cantidad Descending).ToList
                ' Records with negative quantities are dropped before any sums are taken.
                vlstProdCant = vlstProdCant.FindAll(Function(x) x.cantidad >= 0)
                'Esta lista solo se usa para chequear y controlar antes de grabar
                If pl.cantidad > (From p As producto_cantidad In vlstProdCant Where p.producto_id = pl.producto_id).Sum(Function(x) x.cantidad) Then Return False
                Dim lstPCReemp As New List(Of producto_cantidad)
                ' Picks the lowest deposito_id among deposits that hold the full quantity. With a
                ' need of 5 and deposits id 2 holding 3 and id 4 holding 4, the sum 7 passes but
                ' no deposit qualifies, so the method returns False. With a need of 3, deposit 2
                ' is chosen.
                Dim pcElegido As producto_cantidad = (From pc As producto_cantidad In vlstProdCant Where pc.producto_id = pl.producto_id And pc.cantidad >= pl.cantidad Order By pc.deposito_id).FirstOrDefault
                If pcElegido Is Nothing Then Return False
                lstPCReemp.Add(pcElegido)
                pl.v_ProductoCantidad.AddRange(lstPCReemp)
                ' The chosen record's cantidad is overwritten with the amount taken, so
                ' v_ProductoCantidad describes what is drawn rather than what the deposit holds.
                pl.v_ProductoCantidad.Find(Function(x) x.producto_id = pl.producto_id).cantidad = pl.cantidad
                vlstProdCant.RemoveAll(Function(x) pl.v_ProductoCantidad.Exists(Function(z) z.producto_id = x.producto_id))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Indica si el producto pertenece a alguno de los rubros (o sus hijos) configurados como modificables.
    ''' </summary>
    Public Shared Function ProductoModificable(Producto As producto) As Boolean
        ' The parameter holds comma-separated rubro ids. A product matches on its own rubro or on
        ' any parent rubro. With "4,9", a product in rubro 12 whose parent is 9 returns True.
        ' Non-numeric entries are skipped, and an empty value returns False.
        Dim vRubrosModif As String = parametro.GetValor("RUBROS PRODUCTOS MODIFICABLES", "", "Los productos que pertenezcan a estos rubros (o sus hijos) podrán modificarse su descripción y precio en un presupuesto / factura / pre factura. Separados por comas.", ClsEnumerados.Acceso.VTA, "SISTEMA")

        If vRubrosModif.Trim.Length > 0 Then
            Dim vLstIds() As String = vRubrosModif.Split(",")
            For Each strId As String In vLstIds
                If IsNumeric(strId) Then
                    If Producto.rubro_id = strId OrElse Producto.Rubro.RubrosPadres.Exists(Function(x) x.id = strId) Then Return True
                End If
            Next
        End If
        Return False
    End Function
    Public Shared Function ProductoPrecioModificable(Producto As producto) As Boolean
        Return Producto.Rubro.vModificarPrecioAdic
    End Function
    Public Shared Function ProductoDescripcionModificable(Producto As producto) As Boolean
        Return Producto.Rubro.vModificarDescripcionAdic
    End Function

    ''' <summary>
    ''' Sorts each line into lstModif or lstNoModificables, and both lists must already exist
    ''' because items are only added. A line may be edited if it is a product in a modifiable rubro,
    ''' a trabajo whose marca contains "PRECIO MODIFICABLE", or a service with importe 0 or with the
    ''' user's permission.
    ''' </summary>
    Shared Sub ControlarPreciosMofidicables(lstPresupuestoLinea As List(Of factura_linea), ByRef lstModif As List(Of factura_linea), ByRef lstNoModificables As List(Of factura_linea))
        For Each l As factura_linea In lstPresupuestoLinea
            Dim esTrabajo As Boolean = l.trabajo_precio_id > 0

            ' A product is detected either through the linked stock unit or through producto_id.
            Dim esProductoModificable As Boolean = (l.Producto_stk.producto_id > 0 Or l.producto_id > 0) AndAlso ProductoModificable(l.vProducto)

            ' The marca is compared in upper case, so any casing of "PRECIO MODIFICABLE"
            ' qualifies.
            Dim esTrabajonModificable = esTrabajo AndAlso l.TrabajoPrecio.marca.ToUpper.Contains("PRECIO MODIFICABLE")

            Dim esServicio = False
            If l.servicio_id > 0 Then
                ' Si es un servicio pero su precio es cero o tiene autorización, lo puede modificar
                Dim vServicio As New servicio
                vServicio.FillByservicio(l.servicio_id, ClsVariablesSesion.Instancia.getConn)
                Dim esta_desc = "ControlarPreciosMofidicables: Este método evalúa una lista de líneas de presupuesto para determinar cuáles pueden tener su precio modificado.
                    Separa las líneas en dos listas: una para las líneas que se pueden modificar (lstModif) y otra para las que no se pueden modificar (lstNoModificables).
                    Se considera modificable un precio si:
                    - Es un producto y es modificable según su configuración.
                    - Es un trabajo y su precio está marcado como modificable.
                    - Es un servicio que tiene un precio cero o el usuario tiene autorización para modificar el importe del servicio."
                ' A service with a stored importe of 0 is editable without checking permissions.
                ' Otherwise the permission is checked for every service line, with esta_desc
                ' passed as its description.
                If (vServicio IsNot Nothing AndAlso vServicio.importe = 0) OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE SERVICIO", True, "", esta_desc) Then
                    esServicio = True
                End If
            End If

            Dim puedeModificar = If(esProductoModificable OrElse esTrabajonModificable OrElse esServicio, True, False)

            If puedeModificar Then
                lstModif.Add(l)
            Else
                lstNoModificables.Add(l)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The line-price permission is the same for every line, so with it every line goes to
    ''' lstModif. Without it, only services priced at 0 or covered by the service permission do.
    ''' </summary>
    Shared Sub ControlarModifPrecios(lstPresupuestoLinea As List(Of factura_linea), ByRef lstModif As List(Of factura_linea), ByRef lstNoModificables As List(Of factura_linea))
        For Each l As factura_linea In lstPresupuestoLinea
            Dim puedeModificar As Boolean = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE LINEA FACTURA", True, "", "Creado dinamicamente, agregar descripcion")

            Dim esServicio = False
            If l.servicio_id > 0 Then
                ' Si es un servicio pero su precio es cero o tiene autorización, lo puede modificar
                Dim vServicio As New servicio
                vServicio.FillByservicio(l.servicio_id, ClsVariablesSesion.Instancia.getConn)
                If (vServicio IsNot Nothing AndAlso vServicio.importe = 0) OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR IMPORTE SERVICIO", True, "", "Creado dinamicamente, agregar descripcion") Then
                    esServicio = True
                End If
            End If

            If puedeModificar OrElse esServicio Then
                lstModif.Add(l)
            Else
                lstNoModificables.Add(l)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds a work or product line to the quote, or offers to add one unit to an existing pending
    ''' line for the same item. The quantity is asked through a dialog when needed.
    ''' </summary>
    Public Sub AgregarLinea(Optional tp As trabajo_precio = Nothing, Optional p As producto = Nothing)
        'Necesitamos un tp o un P 
        If tp Is Nothing Then tp = New trabajo_precio
        If p Is Nothing Then p = New producto

        ' Resetting to Nothing makes the next read of PresupuestoLinea create a new empty line.
        PresupuestoLinea = Nothing
        ' Lines marked "D" are ignored, and only a pending match leads to the prompt.
        Dim plAnt As presupuesto_linea = Presupuesto.lstPresupuestoLinea.Find(Function(x) x.trabajo_precio_id = tp.id And x.producto_id = p.id And Not CStr(x.EstadoFila) = "D")
        If plAnt IsNot Nothing AndAlso plAnt.vPendiente Then
            Dim etiq = IIf(plAnt.trabajo_precio_id > 0, plAnt.vTrabajoDescripcion, plAnt.vProductoDescripcion)
            Dim bonificacion = plAnt.vDescuentoUnitario
            Dim textoBonificacion = ""
            If bonificacion <> 0 Then textoBonificacion = String.Format(" (Bonif: {0})", String.Format("{0:c}", bonificacion))
            Dim frmc As New FrmConfirmar("Ya existe una línea cargada para: " & etiq & ". ¿Desea incrementar en 1 su cantidad?",
                                         plAnt.cantidad & " " & plAnt.descripcion, MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button1, False, False)
            ClsEstilo.AplicarEstilo(frmc, ClsVariablesSesion.Instancia)
            Dim res As DialogResult = frmc.ShowDialog
            If res = Windows.Forms.DialogResult.Yes Then
                ' On Yes the discount scales with the quantity. A unit discount of 50 with the
                ' quantity going from 2 to 3 sets descuento to 150. No falls through and adds a
                ' separate new line, and Cancel adds nothing.
                PresupuestoLinea = plAnt
                PresupuestoLinea.cantidad += 1
                PresupuestoLinea.descuento = bonificacion * PresupuestoLinea.cantidad
                Exit Sub
            ElseIf res = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        Dim v As Object

        ' This first read creates the new line, because PresupuestoLinea was just set to Nothing.
        With PresupuestoLinea
            .trabajo_precio_id = tp.id
            .producto_id = p.id

            'Inicializadores
            If .cantidad = 0 Then
                'Obtenemos la cantidad
                v = IIf(tp.id > 0, .vTrabajoDescripcion, .vDescripcionOriginal)
                ' The description comes from the trabajo when one is given, otherwise from the
                ' product's original description.
                .descripcion = v
                ' "I" asks for a whole number. Products not tracked by stock unit accept "D"
                ' decimals when ClsProductoCantidad allows it.
                Dim tipo As String = "I"
                If Not p.es_producto_stk Then
                    If ClsProductoCantidad.UsaProductoCantidadDecimales Then tipo = "D"
                End If
                Dim frm As New FrmIngresar("Cantidad a agregar para: " & v & ".", "Cantidad", 1, tipo, 0, True, True)
                ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                ' The entered quantity comes back in the form's Tag. If the dialog is cancelled,
                ' the line is never added to the quote.
                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    .cantidad = frm.Tag
                Else
                    Exit Sub
                End If
            End If
            ' A trabajo takes precedence and brings its own currency and price. A product uses
            ' currency 1 and its sale price. If both ids are 0, the line is added with no price
            ' set.
            If tp.id > 0 Then
                .trabajo_precio_id = tp.id
                .TrabajoPrecio = tp
                .moneda_id = tp.moneda_id
                .precio = tp.precio
            ElseIf p.id > 0 Then
                .producto_id = p.id
                .Producto = p
                .moneda_id = 1 'pesos
                .precio = p.vPrecioVta
            End If

            ' The quantity prompt can return early, so the line is appended to the quote only
            ' after it has a quantity.
            Presupuesto.lstPresupuestoLinea.Add(PresupuestoLinea)
        End With
    End Sub

    Public Function getProducto(texto As String) As producto
        Dim lst As List(Of producto)
        lst = producto.FillListByFilter(getConn, "", texto, "", 0, "", Nothing, "", 0, 0, False, 0, True, False, Nothing, Date.MinValue, False, Nothing,
                                        Date.MinValue, "", 0, "", False, Nothing, Nothing, 0)

        ' A product is returned only on exactly one match. Zero or several matches give Nothing.
        If lst.Count = 1 Then
            Return lst.First
        End If
        Return Nothing
    End Function

    Public Function getTrabajoPrecio(texto As String) As trabajo_precio
        Dim lst As List(Of trabajo_precio)
        ' Blank text returns Nothing without running a query, and as with getProducto only a
        ' single match is returned.
        If texto.Trim.Length > 0 Then
            lst = trabajo_precio.FillListByFilter(getConn, False, texto)

            If lst.Count = 1 Then
                Return lst.First
            End If
        End If
        Return Nothing
    End Function

    Public Function SePuedeModificarLinea() As Boolean
        ' A line that is no longer pending cannot be edited, and the user is told so.
        If Not PresupuestoLinea.vPendiente Then
            MessageBox.Show("No se puede modificar la línea porque ya se la ha agregado a una orden de trabajo.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows the quote's configured report, or its stored PDF on reprint when PDF storage is
    ''' enabled, or mails the report after confirmation.
    ''' </summary>
    Public Sub ImprimirPresupuestoConfigurado(ByRef frmSender As Form, enviarPorMail As Boolean, reimprimiendo As Boolean)
        Dim tmpPreguntarIVA As Boolean = cfg_Configuracion.Param_PREGUNTA_IVA_EN_COMPROBANTE_PRESUPUESTO
        Dim tmpNombrePres As String = GetNombrePresupuestoConfigurado()
        Dim frm As New FrmConsultaReports
        If Not enviarPorMail Then
            Dim resReport
            Dim resFoto As foto
            'Controlar si se está reimprimiendo el comprobante.
            If parametro.GetValor("USA WEBSERVICE FOTOS", 0, "Indica si guarda los comprobantes OT/PRESUPUESTO/RECIBO en el webService") Then
                If Not reimprimiendo Then
                    resReport = getReportePresupuesto(tmpNombrePres, tmpPreguntarIVA)
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then resFoto = SubirPDFPresupuesto(resReport)
                Else
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then resFoto = ObtenerPDFPresupuesto()
                End If
                If resFoto Is Nothing Then
                    If resReport Is Nothing Then resReport = getReportePresupuesto(tmpNombrePres, tmpPreguntarIVA)
                    If cfg_Configuracion.Param_USA_WEBSERVICE_FOTO_PRESUPUESTO Then resFoto = SubirPDFPresupuesto(resReport)
                End If
            Else
                resReport = getReportePresupuesto(tmpNombrePres, tmpPreguntarIVA)
            End If
            ' A built report is always shown first. The stored PDF is shown only when no report
            ' was built, which happens on a reprint whose PDF was found.
            If resReport IsNot Nothing Then
                frm.ReportViewer1.Report = resReport
                frm.ReportViewer1.RefreshReport()
                frm.Show()
            ElseIf resFoto IsNot Nothing Then
                ' On reprint, if the quote has a vehicle state link and the user agrees, a
                ' NORTARIO report with vehicle state is rendered to PDF and shown. The foto object
                ' is built only in memory and is not inserted.
                If reimprimiendo AndAlso Presupuesto.VehiculoEstadoPresupuesto.presupuesto_id > 0 AndAlso
                    MessageBox.Show("¿Desea visualizar la Vuelta Al Auto?", "Atención", MessageBoxButtons.YesNo,
                                    MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Dim r As New rptPresupuestoNORTARIO(ClsVariablesSesion.Instancia)
                    r.CargarDatos(Presupuesto, True, "IVA INCLUIDO")

                    Dim archivoAGuardar As String = String.Format("PRES-VUELTAAUTO {0}.pdf", Presupuesto.nro_presupuesto)
                    Dim fotoAgregar = New foto
                    With fotoAgregar
                        .EstadoFila = "N"
                        .setAdicional("NOMBRE", archivoAGuardar)
                        .setAdicional("PATH", ClsImagenFoto.PathAUtilizar)
                        .vArchivoAGuardar = ClsReportes.ReporteToPDFBytes(r, archivoAGuardar, False)
                        .foto = .vArchivoAGuardar
                        .fotoReal = .foto
                        .presupuesto_id = Presupuesto.id
                    End With
                    resFoto = fotoAgregar
                    Me.MostrarPDFPresupuesto(resFoto)
                Else
                    Me.MostrarPDFPresupuesto(resFoto)
                End If
            Else
                MessageBox.Show("No se pudo generar el reporte del comprobante.", "Atención",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            Dim msgEnviosComp = "¿Está seguro de que desea enviar el comprobante por mail?"
            If MessageBox.Show(msgEnviosComp, "Atención",
                               MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lstRpt As New List(Of Report)

                Dim resReport = getReportePresupuesto(tmpNombrePres, tmpPreguntarIVA)
                lstRpt.Add(resReport)
                Dim detieneFlujo = False
                ' The report goes to the quote's entity through the "PRESUPUESTO" template. When
                ' EnviarPlantilla sets detieneFlujo, the mail characteristic is recorded.
                ClsCampaniaComunicacion.EnviarPlantilla(Presupuesto.entidad_id, "PRESUPUESTO", lstRpt, detieneFlujo)

                If detieneFlujo Then ActualizarCaracteristicaEnvioMail(Presupuesto.id)
            End If
        End If
    End Sub

    Private Function GetNombrePresupuestoConfigurado() As String
        ' The point-of-sale setting wins. The form configuration of FrmFacturaExistencia is used
        ' only when it is blank.
        Dim res = Presupuesto.PuntoVenta.vComprobantePresupuestoAdic
        If String.IsNullOrWhiteSpace(res) Then res = formulario_configuracion.vGetPropiedad("FrmFacturaExistencia", "impresion_presupuesto", Nothing, Nothing)

        Return res
    End Function

    ''' <summary>
    ''' Retorna un tipo de reporte de presupuesto según corresponda, por si está parametrizada una impresión de cliente. Si no hay una configurada, toma el reporte 'PRESUPUESTO'.
    ''' El parámetro preguntaTipoIVA controla cuándo preguntarle antes de crear los reportes que lo puedan requerir.
    ''' </summary>
    Private Function getReportePresupuesto(nombrePresupuestoConfigurado As String, Optional preguntaTipoIVA As Boolean = False)
        ' Because of Option Compare Text these names match in any letter case. Unknown or empty
        ' names get the default rptPresupuesto.
        Select Case nombrePresupuestoConfigurado
            Case "PRESUPUESTO BRIVILIX"
                Dim rpt As New subReportePresupuestoBrivilix
                rpt.CargarDatos(Presupuesto)
                Return rpt
            Case "PRESUPUESTO EME"
                Dim rpt As New rptPresupuestoEME
                Dim TipoIVAIncluir As String = ""
                ' EME asks for the IVA type only when preguntaTipoIVA is set. SIMPLE CLIMA always
                ' asks, and NORTARIO always uses "IVA INCLUIDO".
                If preguntaTipoIVA Then
                    Dim vTipoIVAPreg = ""
                    TipoIVAIncluir = modServicios.ClsPresupuesto.IngresarTipoReporte(Nothing, vTipoIVAPreg)
                End If
                rpt.CargarDatos(Presupuesto, TipoIVAIncluir)
                Return rpt
            Case "PRESUPUESTO NORTARIO"
                Dim r As New rptPresupuestoNORTARIO(ClsVariablesSesion.Instancia)
                r.CargarDatos(Presupuesto, False, "IVA INCLUIDO")
                Return r
            Case "PRESUPUESTO SIMPLE CLIMA"
                Dim rpt As New rptPresupuestoSimpleClimaNuevo
                Dim tipoIVA As String = ""
                Dim tpIVA As String = ""
                tipoIVA = modServicios.ClsPresupuesto.IngresarTipoReporte(Presupuesto, tpIVA)
                rpt.CargarDatos(Presupuesto, tipoIVA, tpIVA)
                Return rpt
            Case Else
                Dim rpt As New rptPresupuesto
                rpt.CargarDatos(Presupuesto, False)
                Return rpt
        End Select
    End Function

    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuesto(ByRef frmSender As Form)
        Dim frm As New FrmConsultaReports
        Dim rpt As New rptPresupuesto
        rpt.CargarDatos(Presupuesto, False)

        With frm
            .MdiParent = frmSender.MdiParent
            .ReportViewer1.Report = rpt
            .ReportViewer1.RefreshReport()
            .Show()
        End With
    End Sub

    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuestoBrivilix(ByRef frmSender As Form)
        Dim frm As New FrmConsultaReports
        Dim rpt As New subReportePresupuestoBrivilix
        rpt.CargarDatos(Presupuesto)

        With frm
            .MdiParent = frmSender.MdiParent
            .ReportViewer1.Report = rpt
            .ReportViewer1.RefreshReport()
            .Show()
        End With
    End Sub

    <Obsolete("Ya no debe usarse, pues el ImprimirPresupuestoConfigurado lo hace mejor.")>
    Public Sub ImprimirPresupuestoEme(ByRef frmSender As Form, enviarPorMail As Boolean, mostrarImportes As Boolean, reimprimiendo As Boolean)
        Dim frm As New FrmConsultaReports
        Dim rpt As New rptPresupuestoEME
        rpt.CargarDatos(Presupuesto, "IVA INCLUIDO")

        With frm
            .MdiParent = frmSender.MdiParent
            .ReportViewer1.Report = rpt
            .ReportViewer1.RefreshReport()
            .Show()
        End With
    End Sub

    Protected Function SubirPDFPresupuesto(ByRef rpt As Report) As foto
        ' Characters not allowed in file names are removed from the report name. A name starting
        ' with "rpt" is replaced by "PRES" plus the quote number. ".pdf" is added when missing, so
        ' "rptPresupuesto" becomes "PRES 0001-00000042.pdf" for that number.
        Dim archivoAGuardar As String = FuncUtiles.SinCaracteresInvalidos(rpt.Name, """\/:*?<>|")

        'Reemplazando el nombre si comienza con 'RPT'
        If archivoAGuardar.ToLower.StartsWith("rpt") Then archivoAGuardar = String.Format("PRES {0}.pdf", Presupuesto.nro_presupuesto)
        If Not archivoAGuardar.ToLower.EndsWith(".pdf") Then archivoAGuardar &= ".pdf"
        Dim fot = New foto
        With fot
            .EstadoFila = "N"
            .setAdicional("NOMBRE", archivoAGuardar)
            .setAdicional("PATH", ClsImagenFoto.PathAUtilizar)
            .vArchivoAGuardar = ClsReportes.ReporteToPDFBytes(rpt, archivoAGuardar, False)
            .foto = .vArchivoAGuardar
            .presupuesto_id = Presupuesto.id
        End With
        Dim imgF = New ClsImagenFoto
        ' Unlike the persistence methods, this one opens its own transaction and commits or rolls
        ' back here. On failure it shows the error and still returns the foto object.
        IniciarTrn()
        Try
            'Graba
            Dim TmpLstFoto As Byte() = fot.foto
            ' When the web service stores photos, the row is inserted without bytes. The bytes are
            ' put back afterwards for the upload and for the caller.
            If imgF.usaWSFotos Then fot.foto = Nothing
            fot.Insert(getConn, gettrn)
            fot.foto = TmpLstFoto

            If imgF.usaWSFotos Then
                ClsFoto.SetWsFoto(fot, Nothing)
            End If
            ' Storing foto_id on the quote is what lets ObtenerPDFPresupuesto find this PDF on a
            ' reprint.
            Presupuesto.setAdicional("foto_id", fot.id.ToString)
            Presupuesto.Update(getConn, gettrn)
            gettrn.Commit()
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show(My.Resources.ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message, "Atención",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return fot
    End Function

    Protected Function ObtenerPDFPresupuesto() As foto
        ' Returns Nothing unless foto_id is a number above 0 and the stored foto exists.
        ' GetWsFotoReal is called on the loaded record before it is returned.
        Dim idfoto = Presupuesto.getAdicional("foto_id")
        'Si hay foto, obtenemos el PDF para visualizar
        If IsNumeric(idfoto) AndAlso CDbl(idfoto) > 0 Then
            Dim fotoAReemprimir As New foto
            fotoAReemprimir.FillByfoto(CInt(idfoto), getConn)
            If fotoAReemprimir.id > 0 Then
                Call ClsFoto.GetWsFotoReal(fotoAReemprimir)
                Return fotoAReemprimir
            End If
        End If
        Return Nothing
    End Function

    Protected Sub MostrarPDFPresupuesto(fot As foto)
        'Visualización del PDF
        Dim vEmpty As New List(Of foto) : vEmpty.Add(fot)
        Dim frm = New FrmImagen(vEmpty, fot, True, True)
        frm.ShowDialog()
    End Sub

    Protected Sub ActualizarCaracteristicaEnvioMail(PresupuestoId As Integer)
        ' Does nothing if no characteristic of type "PRESUPUESTO.MAIL_ENVIADO" exists.
        Dim carEnvioCorreo = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "PRESUPUESTO.MAIL_ENVIADO")
        If carEnvioCorreo IsNot Nothing Then
            Dim p_c = New presupuesto_caracteristica
            Dim frmObs As Form = New FrmIngresar("Mail Enviado: ", "Obs.", "", "V", 0, True, True)
            ClsEstilo.AplicarEstilo(frmObs, ClsVariablesSesion.Instancia)
            ' Cancelling the observation dialog still records the characteristic, only without an
            ' observation.
            If frmObs.ShowDialog = Windows.Forms.DialogResult.OK Then
                p_c.observacion_inicio = CStr(frmObs.Tag)
                p_c.observacion_fin = CStr(frmObs.Tag)
            End If

            ' Start and end share one timestamp and user, recording the mail as an instant event.
            ' It is written on the caller's transaction.
            With p_c
                .inicio = FechaHora
                .caracteristica_id = carEnvioCorreo.id
                .usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id
                .fin = FechaHora
                .usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id
                .presupuesto_id = PresupuestoId
            End With
            p_c.Insert(getConn, gettrn)
        End If
    End Sub
#End Region

    Function QuitarLinea() As Boolean
        Dim pl As presupuesto_linea = PresupuestoLinea
        Dim etiq = IIf(pl.trabajo_precio_id > 0, pl.vTrabajoDescripcion, pl.vProductoDescripcion)
        ' The current quantity passes through CInt, so decimal quantities are rounded before they
        ' are offered as the limit.
        Dim cant = ClsFacturaVta.getCantidad(CInt(PresupuestoLinea.cantidad), "Quitar", "Indique cuántas unidades de la línea desea quitar")
        If cant > 0 Then
            PresupuestoLinea.cantidad -= cant
            ' Removing every unit marks the line "D", so the next PersistirPresupuesto deletes it,
            ' or skips it if it was never saved. Choosing 0 returns False.
            If PresupuestoLinea.cantidad = 0 Then
                pl.EstadoFila = "D"
            End If
            Return True
        End If
        pl = Nothing
        Return False
    End Function

    Function ManjeaOrdenTrabajo() As Boolean
        ' The order count is converted to Boolean, so any order in the session branch gives True.
        Return orden.FillListBySucursal(ClsVariablesSesion.Instancia.Sucursal.id, getConn).Count
    End Function

    ''' <summary>
    ''' Runs the checks in order and stops at the first one that fails, returning its reason through
    ''' motivo. An empty motivo comes with True.
    ''' </summary>
    Function SePuedeEliminar(ByRef motivo As String) As Boolean
        motivo = ""
        If Presupuesto Is Nothing OrElse Presupuesto.id = 0 Then
            motivo = "No hay un presupuesto seleccionado."
            Return False
        End If
        With Presupuesto
            'Verificamos que no esté facturado.
            If Not .v_NoFacturado Then
                motivo = "El presupuesto está marcado como facturado."
                Return False
            End If

            'Verificamos que no esté en ningún OT/OP
            If .vOrdenesTrabajoNro.Trim.Length > 0 Then
                motivo = "El presupuesto está cargado en una Orden (" & .vOrdenesTrabajoNro & ")."
                Return False
            End If

            'Verificamos que no esté en ninguna prefactura
            If .prefactura_id > 0 AndAlso Not .Prefactura.v_estaAnulada Then
                motivo = "El presupuesto tiene una prefactura asociada (" & .Prefactura.nro_prefactura & ")."
                Return False
            End If

            'Verificamos que no esté en ninguna Orden de Entrega
            If .lstOrdenEntrega.Count > 0 Then
                motivo = "El presupuesto tiene una Orden de Entrega asociada."
                Return False
            End If

            'Verificamos que no provenga de un trámite
            If .Tramite_linea.tramite_id > 0 Then
                motivo = "El presupuesto proviene de un trámite y debe darse de baja desde el trámite."
                Return False
            End If

            'Verificamos que ninguna de sus líneas esté en factura.
            'Antes cargamos las facturas.
            CargarFacturasDeLasLineas()
            ' v_FacturasNro depends on the invoice lines that CargarFacturasDeLasLineas attached
            ' just before.
            If .v_FacturasNro.Trim.Length > 0 Then
                motivo = "El presupuesto ya fue facturado (Factura " & .v_FacturasNro & ")."
                Return False
            End If

        End With
        Return True
    End Function

    Private Sub CargarFacturasDeLasLineas()
        ' One query covers every saved line. If no line has been saved, the method exits and
        ' leaves each line's lstFacturaLinea as it was.
        Dim vPLIDS = (From pl As presupuesto_linea In Presupuesto.lstPresupuestoLinea Where pl.id > 0 Select pl.id).Distinct.ToList
        If vPLIDS.Count = 0 Then Exit Sub
        Dim vLstFL = factura_linea.FillListByPresupuestoLineaIDS(vPLIDS)
        'Emparejamos
        For Each pl As presupuesto_linea In Presupuesto.lstPresupuestoLinea
            ' Each line gets only the invoice lines whose presupuesto_linea_id equals its own id.
            pl.lstFacturaLinea = vLstFL.FindAll(Function(x) x.presupuesto_linea_id = pl.id)
        Next
    End Sub

    ''' <summary>
    ''' Writes the log first, then deletes characteristics and lines before the quote itself, so
    ''' children go before their parent. Entries with id 0 are skipped, and the caller's transaction
    ''' is used.
    ''' </summary>
    Sub EliminarPresupuesto()
        With Presupuesto
            'Registramos la eliminación
            Dim vObs = "ELIMINACION PRESUPUESTO " & .nro_presupuesto & ". Fecha: " & .fechahora & ". Cliente: " & .vCliente & ". Total: " & String.Format("{0:c2}", .vPrecioTotal)
            Dim lg = New log("ELIMINACION PRESUPUESTO", "presupuesto", vObs)
            lg.setAdicional("id", CStr(.id))
            lg.Insert(getConn, gettrn)
            'Eliminamos relaciones
            For Each pc In .lst_PresupuestoCaracteristica
                If (pc.id > 0) Then pc.Delete(getConn, gettrn)
            Next
            'Líneas
            For Each pl In .lstPresupuestoLinea
                If (pl.id > 0) Then pl.Delete(getConn, gettrn)
            Next
            'Eliminamos el presupuesto
            .Delete(getConn, gettrn)
        End With

    End Sub

End Class
