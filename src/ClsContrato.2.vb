' Holds the contract being edited, together with its client, services, exceptions, deliveries and
' result lists, and writes it to the database through PersistirContrato in one transaction. That
' method saves the contract row first, then its child collections. Each child's EstadoFila decides
' the action: "D" deletes, "N" marks a new row, and other values update. Products added to or
' removed from the contract produce "COMODATO" stock movements, either per serialized unit or as
' batched quantity updates. Other methods list contracts near or past expiry and clients with
' upcoming birthdays, apply daily cutoff times to order exceptions, take an exception out of an
' existing production order, and show the printed contract.
Option Compare Text
Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modProduccion
Imports modReportes
Imports modStock
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting

Public Class ClsContrato : Inherits ClsMain


    Private _Contrato As contrato

    Private _Cliente As cliente

    Private _ContratoServicio As contrato_servicio
    Private _ContratoExcepcion As contrato_excepcion
    Private _ContratoExcepAux As contrato_excepcion
    Private _ContratoEntrega As contrato_entrega
    Private _ClienteSucursal As cliente_sucursal


    Private _Servicio As servicio

    Public Property Conciliado As Boolean?

    ''' <summary>
    ''' The entity properties below create an empty instance on the first read when unset, so
    ''' callers never get Nothing. Assigning Nothing only makes the next read return a fresh empty
    ''' object.
    ''' </summary>
    Public Property Contrato As contrato
        Get
            If _Contrato Is Nothing Then _Contrato = New contrato
            Return _Contrato
        End Get
        Set(value As contrato)
            _Contrato = value
        End Set
    End Property

    Public Property ContratoServicio As contrato_servicio
        Get
            If _ContratoServicio Is Nothing Then _ContratoServicio = New contrato_servicio
            Return _ContratoServicio
        End Get
        Set(value As contrato_servicio)
            _ContratoServicio = value
        End Set
    End Property

    Public Property ContratoExcepcion As contrato_excepcion
        Get
            If _ContratoExcepcion Is Nothing Then _ContratoExcepcion = New contrato_excepcion
            Return _ContratoExcepcion
        End Get
        Set(value As contrato_excepcion)
            _ContratoExcepcion = value
        End Set
    End Property

    Public Property ContratoExcepAux As contrato_excepcion
        Get
            If _ContratoExcepAux Is Nothing Then _ContratoExcepAux = New contrato_excepcion
            Return _ContratoExcepAux
        End Get
        Set(value As contrato_excepcion)
            _ContratoExcepAux = value
        End Set
    End Property

    Public Property ContratoEntrega As contrato_entrega
        Get
            If _ContratoEntrega Is Nothing Then _ContratoEntrega = New contrato_entrega
            Return _ContratoEntrega
        End Get
        Set(value As contrato_entrega)
            _ContratoEntrega = value
        End Set
    End Property

    Public Property Cliente As cliente
        Get
            If _Cliente Is Nothing Then _Cliente = New cliente
            Return _Cliente
        End Get
        Set(value As cliente)
            _Cliente = value
        End Set
    End Property

    Public Property ClienteSucursal As cliente_sucursal
        Get
            If _ClienteSucursal Is Nothing Then _ClienteSucursal = New cliente_sucursal
            Return _ClienteSucursal
        End Get
        Set(value As cliente_sucursal)
            _ClienteSucursal = value
        End Set
    End Property

    Public Property Servicio As servicio
        Get
            If _Servicio Is Nothing Then _Servicio = New servicio
            Return _Servicio
        End Get
        Set(value As servicio)
            _Servicio = value
        End Set
    End Property

    ''' <summary>
    ''' Cached cutoff time for modification exceptions, read from the parameter table on first use.
    ''' </summary>
    Private _HoraLimiteModificacion As TimeSpan
    Public ReadOnly Property HoraLimiteModificacion() As TimeSpan
        Get
            ' Comparing a TimeSpan with Nothing tests for zero, so a zero result is never cached
            ' and the parameter is read again on every access. That includes the 00:00:00 fallback
            ' used when the value does not parse; a value such as "10:00" is kept after the first
            ' read.
            If _HoraLimiteModificacion = Nothing Then
                Dim valorHora As String = modEntities.parametro.GetValor("HORARIO LIMITE MODIFICACION PEDIDO", "10:00", "Horario límite para cargar una excepción de modificación para la paroducción del día en curso.")
                If Not TimeSpan.TryParse(valorHora, _HoraLimiteModificacion) Then
                    _HoraLimiteModificacion = TimeSpan.Parse("00:00:00")
                End If
            End If
            Return _HoraLimiteModificacion
        End Get
    End Property
    Private _HoraLimiteCancelacion As TimeSpan
    Public ReadOnly Property HoraLimiteCancelacion() As TimeSpan
        Get
            ' Same caching as HoraLimiteModificacion, with a default of "9:30" passed to GetValor;
            ' a zero result is again re-read on each access.
            If _HoraLimiteCancelacion = Nothing Then
                Dim valorHora As String = modEntities.parametro.GetValor("HORARIO LIMITE CANCELACION PEDIDO", "9:30", "Horario límite para cargar una excepción de cancelación para la paroducción del día en curso.")
                If Not TimeSpan.TryParse(valorHora, _HoraLimiteCancelacion) Then
                    _HoraLimiteCancelacion = TimeSpan.Parse("00:00:00")
                End If
            End If
            Return _HoraLimiteCancelacion
        End Get
    End Property

    Public Property lstServicio As List(Of servicio)
        Get
            If _lstServicio Is Nothing Then _lstServicio = New List(Of servicio)
            Return _lstServicio
        End Get
        Set(value As List(Of servicio))
            _lstServicio = value
        End Set
    End Property
    Private _lstServicio As List(Of servicio)

    Public Property lstClienteSucursal As List(Of cliente_sucursal)
        Get
            If _lstClienteSucursal Is Nothing Then _lstClienteSucursal = New List(Of cliente_sucursal)
            Return _lstClienteSucursal
        End Get
        Set(value As List(Of cliente_sucursal))
            _lstClienteSucursal = value
        End Set
    End Property
    Private _lstClienteSucursal As List(Of cliente_sucursal)

    Public Property lstContratos As List(Of contrato)
        Get
            ' An empty list assigned here is swapped for a new empty instance on the next read, so
            ' callers holding the old reference will not see later additions.
            If _lstContratos Is Nothing OrElse _lstContratos.Count = 0 Then _lstContratos = New List(Of contrato)
            Return _lstContratos
        End Get
        Set(value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property
    Private _lstContratos As New List(Of contrato)

    Public Property lstContratosProxVencer As List(Of contrato)
        Get
            ' No Nothing check here; the getter relies on the field initializer and on callers
            ' assigning real lists.
            If _lstContratosProxVencer.Count = 0 Then _lstContratosProxVencer = New List(Of contrato)
            Return _lstContratosProxVencer
        End Get
        Set(value As List(Of contrato))
            _lstContratosProxVencer = value
        End Set
    End Property
    Private _lstContratosProxVencer As New List(Of contrato)

    Public Property lstContratosVencidos As List(Of contrato)
        Get
            If _lstContratosVencidos.Count = 0 Then _lstContratosVencidos = New List(Of contrato)
            Return _lstContratosVencidos
        End Get
        Set(value As List(Of contrato))
            _lstContratosVencidos = value
        End Set
    End Property
    Private _lstContratosVencidos As New List(Of contrato)

    Public Property lstCliente As List(Of cliente)
        Get
            If _lstCliente Is Nothing Then _lstCliente = New List(Of cliente)
            Return _lstCliente
        End Get
        Set(value As List(Of cliente))
            _lstCliente = value
        End Set
    End Property
    Private _lstCliente As New List(Of cliente)

    ''' <summary>
    ''' Replaces lstContratos with the contracts of one client whose dates fall in the given range,
    ''' as filtered by FillListByFilterClienteFecha.
    ''' </summary>
    Public Sub buscarContratos(cliente As Integer, desde As DateTime, hasta As DateTime)
        lstContratos = contrato.FillListByFilterClienteFecha(getConn, cliente, desde, hasta)
    End Sub
    ''' <summary>
    ''' Expired contracts are loaded before the filter runs, because the filter removes from the
    ''' upcoming list any contract whose id is also expired, which makes the two lists disjoint. For
    ''' example, upcoming ids 3, 5, 8 and expired id 5 leave upcoming as 3 and 8.
    ''' </summary>
    Public Sub buscarContratosVencimiento(dias As Integer)
        lstContratosProxVencer = contrato.FillListByProximosAVencer(ClsVariablesSesion.Instancia.getConn, dias)
        lstContratosVencidos = contrato.FillListByVencidos(ClsVariablesSesion.Instancia.getConn)
        lstContratosProxVencer = lstContratosProxVencer.Where(Function(c) Not lstContratosVencidos.Exists(Function(x) x.id = c.id)).ToList
    End Sub
    Public Sub buscarClientesAñosCumplidos()
        ' Resetting to Nothing makes the getter hand out a new empty list, so the result is empty
        ' when the age-warning parameter is Nothing.
        lstCliente = Nothing
        Dim param As String = modEntities.cfg_Configuracion.Param_ADVERTENCIA_EDADES
        If param IsNot Nothing Then
            'Parámetro DIAS AVISO ALERTA CUMPLEANIOS: cantidad de dias antes de los cumpleaños que se va a advertir.
            Dim dias_aviso_alerta_cumpleanios As Integer = cfg_Configuracion.Param_DIAS_AVISO_ALERTA_CUMPLEANIOS
            ' The warning window runs from the start of the day that lies
            ' dias_aviso_alerta_cumpleanios days before today, up to today.
            Dim fechaDesde As DateTime = FuncUtiles.FechaHoraDesdeInicio(ClsVariablesSesion.Instancia.FechaHoy.AddDays(-dias_aviso_alerta_cumpleanios))

            Dim lst As List(Of entidad) = entidad.FillListByCumpleanos(fechaDesde, ClsVariablesSesion.Instancia.FechaHoy, param, ClsVariablesSesion.Instancia.getConn)
            For Each ent In lst

                'Fecha del cumpleaños dentro del período de aviso.
                Dim FechaCumple = DateSerial(fechaDesde.Year, ent.fecha_nacimiento.Month, ent.fecha_nacimiento.Day)
                ' A birthday that falls earlier in the year than the window start is moved to the
                ' following year, which covers windows crossing New Year: a window starting late
                ' in December catches an early-January birthday in the next year. DateSerial turns
                ' a 29 February birthday in a non-leap year into 1 March.
                If FechaCumple < fechaDesde Then FechaCumple = DateSerial(fechaDesde.Year + 1, ent.fecha_nacimiento.Month, ent.fecha_nacimiento.Day)

                ' A client is added only when a contract matches that client at the computed
                ' birthday date; each match loads the client by a single-id list.
                Dim lstContratos As List(Of contrato) = contrato.FillListByFiltersClienteFechaCumpl(ClsVariablesSesion.Instancia.getConn, ent.id, FechaCumple)

                If lstContratos.Any Then
                    Dim lstIds As New List(Of Integer)
                    lstIds.Add(ent.id)
                    Me.lstCliente.AddRange(cliente.FillListByClienteIds(lstIds, ClsVariablesSesion.Instancia.getConn))
                End If

            Next
        End If
    End Sub


    ''' <summary>
    ''' Saves the whole contract graph in one transaction and returns True on commit. Any exception
    ''' rolls back, shows the message and returns False. finalizarContrato returns every product row
    ''' to stock; generarLog records service price changes.
    ''' </summary>
    Public Function PersistirContrato(Optional finalizarContrato As Boolean = False, Optional generarLog As Boolean = False) As Boolean


        Dim lst_productos As New List(Of producto_cantidad)
        Dim lst_productos_Ex As New List(Of producto_cantidad)
        ' All writes below share gettrn, so the commit at the end makes them visible together.
        IniciarTrn()
        Try
            With Contrato
                ' The contract is written before its children so that new child rows can copy
                ' Contrato.id.
                If .EstadoFila = "D" Then
                    .Delete(getConn, gettrn)
                Else
                    .InsertUpdate(getConn, gettrn)
                End If
            End With

            Dim msg As String = ""
            Dim lstIds As New List(Of Integer)
            For Each cs As contrato_servicio In Contrato.lstContratoServicio
                If cs.EstadoFila = "D" Then
                    cs.Delete(getConn, gettrn)
                Else
                    cs.contrato_id = Contrato.id
                    ' fecha_alta is stamped only on rows marked "N", so existing services keep
                    ' their original creation time.
                    If cs.EstadoFila = "N" Then
                        cs.fecha_alta = ClsVariablesSesion.Instancia.FechaHora
                    End If
                    cs.InsertUpdate(getConn, gettrn)

                    If generarLog Then
                        ' A price change is detected by comparing the previous price held in
                        ' vPrecioAntAux with importe. For example, 100 changed to 120 appends
                        ' "Servicio: X. Precio Ant.: $100. Precio Act.: $120." and the service id.
                        If cs.vPrecioAntAux <> cs.importe Then 'modificóon el Precio de un servicio
                            msg &= String.Format("Servicio: {0}. Precio Ant.: ${1}. Precio Act.: ${2}. ", If(cs.descripcion <> "", cs.descripcion, cs.Servicio.descripcion), cs.vPrecioAntAux, cs.importe)
                            lstIds.Add(cs.servicio_id)
                        End If
                    End If
                End If
            Next

            ' One log row per save gathers every price change. Its extra field joins the changed
            ' service ids with "|", for example "4|9".
            If generarLog AndAlso msg <> "" Then
                Dim mensajeLog As String = String.Format("MODIFICACION PRECIO SERVICIO CONTRATO {0}. Fecha {1}. ", Contrato.numero, ClsVariablesSesion.Instancia.FechaHora) & msg
                Dim log As log = New log("MODIFICACION PRECIO SERVICIO CONTRATO", "contrato", Contrato.id, mensajeLog)
                log.setAdicional("contrato_id", Contrato.id)
                log.setAdicional("contrato_servicio_servicio_id", String.Join("|", lstIds.Select(Function(id) id).ToList))
                log.Insert(getConn, gettrn)
            End If


            For Each ce As contrato_entrega In Contrato.lstContratoEntrega
                If ce.EstadoFila = "D" Then
                    ce.Delete(getConn, gettrn)
                Else
                    ce.contrato_id = Contrato.id
                    ce.InsertUpdate(getConn, gettrn)
                End If
            Next

            For Each cp As contrato_producto_stk In Contrato.lstContratoProductoStk
                ' Rows being deleted, or all rows when finalizing, are returned to stock. A
                ' serialized unit gets an "INGRESO COMODATO" movement in the deposit of its last
                ' movement. A plain product adds a quantity-1 entry per row, so three rows return
                ' three units.
                If cp.EstadoFila = "D" Or finalizarContrato Then
                    If cp.producto_stk_id > 0 AndAlso cp.Producto.es_producto_stk Then
                        Dim mov As New movimiento
                        With mov
                            .producto_stk_id = cp.producto_stk_id
                            .movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO COMODATO", "INGRESO")
                            .deposito_id = .Producto_stk.vUltimoMovimiento.deposito_id
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .Insert(getConn, gettrn)
                        End With
                    ElseIf cp.producto_id > 0 AndAlso Not cp.Producto.es_producto_stk Then
                        Dim pc As producto_cantidad = cp.ProductoCantidad.Clone
                        pc.cantidad = 1
                        lst_productos_Ex.Add(pc)
                    End If
                    ' Only rows already stored (id > 0) are deleted. When finalizing, the rows
                    ' stay and only the stock comes back.
                    If cp.EstadoFila = "D" AndAlso cp.id > 0 Then
                        cp.Delete(getConn, gettrn)
                    End If
                ElseIf cp.EstadoFila = "N" Then
                    cp.contrato_id = Contrato.id
                    cp.Insert(getConn, gettrn)
                    If cp.producto_stk_id > 0 AndAlso cp.Producto.es_producto_stk Then
                        Dim mov As New movimiento
                        With mov
                            .producto_stk_id = cp.producto_stk_id
                            .movimiento_estado_id = movimiento_estado.getIdEstado("COMODATO", "EGRESO")
                            .deposito_id = .Producto_stk.vUltimoMovimiento.deposito_id
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .Insert(getConn, gettrn)
                        End With
                    ElseIf cp.producto_id > 0 AndAlso Not cp.Producto.es_producto_stk Then

                        Dim pc As producto_cantidad = cp.ProductoCantidad.Clone
                        pc.cantidad = 1
                        ' Unlike the return list, this list skips an entry that Contains already
                        ' finds, under producto_cantidad's own equality.
                        If Not lst_productos.Contains(pc) Then lst_productos.Add(pc)

                    End If

                End If
            Next


            ' The stock quantity updates run once, after the loop, with the contract passed along:
            ' egress for added products and ingress for returned ones.
            If lst_productos.Any Then
                modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "COMODATO", False, lst_productos, Contrato, False, 0)
            End If
            If lst_productos_Ex.Any Then
                modStock.ClsProductoCantidad.ActualizarStock("INGRESO", "INGRESO COMODATO", False, lst_productos_Ex, Contrato, False, 0)
            End If

            For Each ce As contrato_entidad In Contrato.lstContratoEntidad
                If ce.EstadoFila = "D" Then
                    ce.Delete(getConn, gettrn)
                Else
                    ' Each entity kept on the contract first has the relations of its client
                    ' persisted through a separate ClsCliente, using the entity's relation list.
                    Dim Cliente As ClsCliente = New ClsCliente
                    Cliente.Cliente = ce.Entidad.Cliente
                    Cliente.Cliente.lst_Relacion = ce.Entidad.lst_Relacion
                    Cliente.PersistirRelaciones()

                    ce.contrato_id = Contrato.id
                    ' Unlike services, new entities are recognized by id = 0 rather than by
                    ' EstadoFila.
                    If ce.id = 0 Then
                        ce.fecha_alta = ClsVariablesSesion.Instancia.FechaHora
                    End If
                    ce.InsertUpdate(getConn, gettrn)
                End If
            Next


            ' The contract's own client relations are saved last, just before the commit.
            Dim ClsCliente As ClsCliente = New ClsCliente
            ClsCliente.Cliente = Contrato.Cliente
            ClsCliente.PersistirRelaciones()
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the branch with the current getConn and gettrn; this method neither starts, commits
    ''' nor rolls back a transaction.
    ''' </summary>
    Public Sub PersistirClienteSucursal()
        With ClienteSucursal
            .InsertUpdate(getConn, gettrn)
        End With
    End Sub

    ''' <summary>
    ''' Deletes or upserts the current exception on the existing connection and transaction, without
    ''' starting or committing one. It then drops the contract's exception list so that list does
    ''' not keep the state from before the save.
    ''' </summary>
    Public Sub PersistirContratoServicioExcepcion()
        With ContratoExcepcion
            If .EstadoFila = "D" Then
                .Delete(getConn, gettrn)
            Else
                .InsertUpdate(getConn, gettrn)
            End If
        End With
        ContratoExcepcion.Contrato.lstContratoExcepcion = Nothing
    End Sub


    ''' <summary>
    ''' Only adds a new row in memory; nothing reaches the database until PersistirContrato runs.
    ''' </summary>
    Public Sub AgregarProducto(Ps As producto_stk, Observacion As String)

        Dim ce As New contrato_producto_stk
        ce.EstadoFila = "N"
        ce.producto_stk_id = Ps.id
        ce.ProductoStk = Ps
        ce.observacion = Observacion
        Contrato.lstContratoProductoStk.Add(ce)
    End Sub

    Public Sub AgregarProductoExistencia(pe As npProductoExistencia, Observacion As String, codigo As String)
        Dim Cantidad As Decimal = pe.cantidad
        ' The loop is bounded by a Decimal, so it creates one row per whole unit: a quantity of 3
        ' gives three rows, 2.5 gives two, and zero or less gives none.
        For i = 1 To Cantidad
            Dim ce As New contrato_producto_stk
            With ce
                .EstadoFila = "N"
                ' A row with a serialized unit later produces its own stock movement. A row with
                ' only a product is counted as quantity 1 in the batched stock update.
                If pe.producto_stk_id > 0 Then
                    .producto_id = pe.producto_id
                    .producto_stk_id = pe.producto_stk_id
                    .ProductoStk = pe.ProductoStk
                Else
                    .producto_id = pe.producto_id
                    .Producto = pe.Producto
                End If
                .deposito_id = pe.deposito_id
                .observacion = Observacion
                .codigo = codigo
            End With
            Contrato.lstContratoProductoStk.Add(ce)
        Next
    End Sub

    ''' <summary>
    ''' When not modifying, a new row is always appended, even if the entity is already on the
    ''' contract. When modifying, only the days of grace and the relation text of an existing row
    ''' for that entity change; if none exists, nothing happens.
    ''' </summary>
    Public Sub AgregarEntidad(entidad As entidad, diasCarencia As Integer, relacion As String, seEstaModificando As Boolean)
        If Not seEstaModificando Then
            Dim ce As New contrato_entidad
            With ce
                .EstadoFila = "N"
                .entidad_id = entidad.id
                .Entidad = entidad
                .dias_carencia = diasCarencia
                .Contrato = Contrato
                .vRelacionAdic = relacion
            End With

            Contrato.lstContratoEntidad.Add(ce)
        Else
            If Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = entidad.id) Then
                With Contrato.lstContratoEntidad.Find(Function(x) x.entidad_id = entidad.id)
                    .dias_carencia = diasCarencia
                    .vRelacionAdic = relacion
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the relation text of the first link from origin to destination, or "" when no link
    ''' exists.
    ''' </summary>
    Public Function VerificarRelacionEntreEntidades(entidadOrigen As entidad, entidadDestino As entidad) As String
        If entidadOrigen.lst_Relacion.Exists(Function(x) x.entidad_id_Destino = entidadDestino.id) Then
            Return entidadOrigen.lst_Relacion.Find(Function(x) x.entidad_id_Destino = entidadDestino.id).relacion
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns False when the user declines, or fails authorization, for an exception entered today
    ''' past the cutoff time. Exceptions for other dates always pass.
    ''' </summary>
    Public Function ExcepcionATiempo() As Boolean
        With ContratoExcepcion
            Dim FechaHora As DateTime = modEntities.ClsMain.FechaHora
            If .fecha.Date = modEntities.ClsMain.FechaHoy.Date Then
                ' These times are read straight from the parameters and passed to TimeSpan.Parse,
                ' which throws on an unparsable value, whereas the cached properties above fall
                ' back to 00:00.
                Dim HorarioCancelacion As String = modEntities.parametro.GetValor("HORARIO LIMITE CANCELACION PEDIDO", "9:30", "Horario límite para cargar una excepción de cancelación para la paroducción del día en curso.")
                Dim HorarioModificacion As String = modEntities.parametro.GetValor("HORARIO LIMITE MODIFICACION PEDIDO", "10:00", "Horario límite para cargar una excepción de modificación para la paroducción del día en curso.")

                ' A positive quantity counts as a modification. Zero or less counts as a
                ' cancellation, which has its own earlier cutoff.
                If .cantidad > 0 Then

                    ' At or after the cutoff the user is asked, with No as the default. With a
                    ' "10:00" cutoff, 09:59 passes silently and 10:00 prompts.
                    If FechaHora.TimeOfDay >= TimeSpan.Parse(HorarioModificacion) Then
                        If MessageBox.Show("El horario límite para modificar el contrato es " & HorarioModificacion & ". ¿Desea modificarlo de todos modos? Deberá ser autorizado.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            Dim FrmAuto As FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR CONTRATO FUERA DE HORARIO", "")
                            ' Because of OrElse, the authorization dialog is shown only when the
                            ' current user does not already hold the permission. The empty Then
                            ' branch lets execution reach Return True.
                            If usuario_autorizado.EstaAutorizado("MODIFICAR CONTRATO FUERA DE HORARIO", "Permite hacer modificaciones a un contrato pasado el horario límite.", 0) OrElse FrmAuto.ShowDialog() = DialogResult.OK Then
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End If

                Else

                    If FechaHora.TimeOfDay >= TimeSpan.Parse(HorarioCancelacion) Then
                        If MessageBox.Show("El horario límite para cancelar el contrato es " & HorarioCancelacion & ". ¿Desea cancelarlo de todos modos? Deberá ser autorizado.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            Dim FrmAuto As FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "CANCELAR CONTRATO FUERA DE HORARIO", "")
                            If usuario_autorizado.EstaAutorizado("CANCELAR CONTRATO FUERA DE HORARIO", "Permite cancelar un contrato pasado el horario límite.", 0) OrElse FrmAuto.ShowDialog() = DialogResult.OK Then
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If

            End If
        End With
        Return True

    End Function

    ''' <summary>
    ''' Always first removes this contract and service from any production order for the exception
    ''' date. When the exception still has a positive quantity and an order exists for that date, it
    ''' then opens that order with the exception so the user can set the dishes. The message shown
    ''' depends on whether a removal happened.
    ''' </summary>
    Public Sub AgregarQuitarExcepcionAOrden()
        With ContratoExcepcion
            Dim QuitadoDeOrden As Boolean = QuitarExcepcionDeOrden()
            If .cantidad > 0 Then
                Dim lst As List(Of orden_produccion) = orden_produccion.FillListByFilters(.fecha, .fecha, ClsVariablesSesion.Instancia.getConn)
                If lst.Count > 0 Then
                    Dim OrdenProduccion As orden_produccion = lst.First
                    Dim Mensaje As String = ""
                    If QuitadoDeOrden Then
                        Mensaje = "Configure los platos a elaborar en la orden de producción Nro " & OrdenProduccion.nro_orden & "."
                    Else

                        Mensaje = "Ya existe la orden de producción Nro " & OrdenProduccion.nro_orden & " cargada para el día. La excepción se agregará automáticamente. Configure los platos a elaborar."
                    End If
                    MessageBox.Show(Mensaje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Dim FrmOrden As FrmOrdenProduccion = New FrmOrdenProduccion(OrdenProduccion, ContratoExcepcion)
                    FrmOrden.ShowDialog()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Takes the first production order of the exception's date and finds the lines holding
    ''' calendar products for the same contract and service. Those are removed in their own
    ''' transaction. Returns True only after a successful commit, and False when nothing matched or
    ''' an error was rolled back.
    ''' </summary>
    Public Function QuitarExcepcionDeOrden() As Boolean
        Dim lst As List(Of orden_produccion) = orden_produccion.FillListByFilters(ContratoExcepcion.fecha, ContratoExcepcion.fecha, ClsVariablesSesion.Instancia.getConn)
        If lst.Count > 0 Then
            Dim OrdenProduccion As orden_produccion = lst.First
            Dim OP = OrdenProduccion.lstOrdenProduccionLinea.Find(Function(x) x.lstContratoCalendarioProducto.Exists(Function(y) y.contrato_id = ContratoExcepcion.contrato_id And y.Calendario_producto.Menu_plato.Menu.servicio_id = ContratoExcepcion.servicio_id))
            If OP IsNot Nothing Then
                MessageBox.Show("Ya existe la orden de producción " & OP.Orden_produccion.nro_orden & " cargada para el día para este contrato. Será quitado de la producción.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim QuitadoExitosamente As Boolean = False
                IniciarTrn()
                Try
                    For Each OPL In OrdenProduccion.lstOrdenProduccionLinea.FindAll(Function(x) x.lstContratoCalendarioProducto.Exists(Function(y) y.contrato_id = ContratoExcepcion.contrato_id And y.Calendario_producto.Menu_plato.Menu.servicio_id = ContratoExcepcion.servicio_id))

                        For Each ccp In OPL.lstContratoCalendarioProducto.FindAll(Function(y) y.contrato_id = ContratoExcepcion.contrato_id And y.Calendario_producto.Menu_plato.Menu.servicio_id = ContratoExcepcion.servicio_id)
                            If ccp IsNot Nothing Then

                                With OPL
                                    ' Each matching share is subtracted from the line before its
                                    ' row is deleted. A line asking for 50 with a share of 20 is
                                    ' updated to 30; with a share of 50 it reaches 0 and the line
                                    ' is deleted below.
                                    .cantidad_solicitada -= ccp.cantidad
                                End With
                                ccp.Delete(getConn, gettrn)
                            End If
                        Next
                        If OPL.cantidad_solicitada > 0 Then
                            OPL.Update(getConn, gettrn)
                        Else
                            OPL.Delete(getConn, gettrn)
                        End If
                    Next
                    gettrn.Commit()
                    QuitadoExitosamente = True
                Catch ex As Exception
                    gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                If QuitadoExitosamente Then
                    MessageBox.Show("Se ha quitado exitósamente el contrato de la orden de producción.")
                    Return True
                End If
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Delegates the quantity prompt to ClsProductoExistencia and returns its result unchanged.
    ''' </summary>
    Public Function SolicitarCantidades(pe As npProductoExistencia, tipoNumero As String, siemprePedirCantidadComun As Boolean, Optional cantMax As Decimal = 0, Optional Mensaje As String = "") As Decimal
        Return ClsProductoExistencia.SolicitarCantidades(pe, tipoNumero, siemprePedirCantidadComun, cantMax, Mensaje)
    End Function

    ''' <summary>
    ''' Chooses the report layout from the voucher type; any type not listed only shows a notice and
    ''' prints nothing.
    ''' </summary>
    Public Function ImprimirContrato(tipoComprobante As String)
        Select Case tipoComprobante
            Case "CONTRATO ELNERA"
                Me.ImprimirContratoElnera()
            Case "CONTRATO SYRIBEX"
                Me.ImprimirContratoSyribex()

            Case Else
                MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
        End Select
    End Function

    ''' <summary>
    ''' Loads the contract into its report, places the report in the viewer of a new report form,
    ''' refreshes it and shows the form without blocking.
    ''' </summary>
    Public Function ImprimirContratoElnera()
        Dim ReportForm As New FrmConsultaReports
        Dim ReportComprobante As New rptContrato
        ReportComprobante.CargarDatos(Contrato)

        TryCast(ReportForm.ReportViewer1, Telerik.ReportViewer.WinForms.ReportViewerBase).Report = ReportComprobante
        TryCast(ReportForm.ReportViewer1, Telerik.ReportViewer.WinForms.ReportViewerBase).RefreshReport()
        ReportForm.Show()
    End Function

    ''' <summary>
    ''' Same flow as ImprimirContratoElnera, with the rptContratoSyribex layout.
    ''' </summary>
    Public Function ImprimirContratoSyribex()
        Dim ReportForm As New FrmConsultaReports
        Dim ReportComprobante As New rptContratoSyribex
        ReportComprobante.CargarDatos(Contrato)

        TryCast(ReportForm.ReportViewer1, Telerik.ReportViewer.WinForms.ReportViewerBase).Report = ReportComprobante
        TryCast(ReportForm.ReportViewer1, Telerik.ReportViewer.WinForms.ReportViewerBase).RefreshReport()
        ReportForm.Show()
    End Function

End Class
