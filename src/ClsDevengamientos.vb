' Builds the set of clients or contracts to bill for a service up to a due date, and records and
' looks up the accrual runs that link billing processes together. BuscarClientesServicioProceso
' picks between a full rebuild from the service's categories and a contract search for one client.
' AgregarCliente and AgregarClientesPorDni instead add to the current list through
' PrepararListaServicio, which clears shared state only when the service changes. Three
' dictionaries keyed by client id hold the state that CategoriaDe, ImporteDe and the caller read:
' already-issued vouchers, category text and imported amounts. Option Compare Text makes string
' comparisons such as Proc = "CONTRATO" case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modEstilos

''' <summary>
''' Members called through MyBase (FirstDay, getConn) come from ClsMain. Every list property below
''' returns an empty instance when its field is Nothing, so assigning Nothing to a field resets that
''' list.
''' </summary>
Public Class ClsDevengamientos : Inherits ClsMain
    Private _lstCliente As List(Of cliente)
    Private _lstContratos As List(Of contrato)
    Private _lstContratosClientesExcluidos As List(Of contrato)
    Private _servicio As servicio
    Private _lstFacturas As List(Of factura)
    Private _lstRecibos As List(Of recibo)
    ''' <summary>
    ''' Holds the header row written by PersistirDevengamiento, which clears this field first so the
    ''' getter creates a fresh row.
    ''' </summary>
    Private _Devengamiento As devengamiento
    ''' <summary>
    ''' Holds only the last link row inserted by PersistirDevengamiento's loop.
    ''' </summary>
    Private _Devengamiento_Proceso As devengamiento_proceso
    Private _lstDevengamientoProceso As List(Of devengamiento_proceso)

    Public Property Servicio As servicio
        Get
            Return _servicio
        End Get
        Set(value As servicio)
            _servicio = value
        End Set
    End Property

    Public Property Devengamiento As devengamiento
        Get
            If _Devengamiento Is Nothing Then
                _Devengamiento = New devengamiento()
            End If
            Return _Devengamiento
        End Get
        Set(value As devengamiento)
            _Devengamiento = value
        End Set
    End Property

    Public Property Devengamiento_Proceso As devengamiento_proceso
        Get
            If _Devengamiento_Proceso Is Nothing Then
                _Devengamiento_Proceso = New devengamiento_proceso()
            End If
            Return _Devengamiento_Proceso
        End Get
        Set(value As devengamiento_proceso)
            _Devengamiento_Proceso = value
        End Set
    End Property

    Public Property lstCliente As List(Of cliente)
        Get
            If _lstCliente Is Nothing Then
                _lstCliente = New List(Of cliente)
            End If
            Return _lstCliente
        End Get
        Set(value As List(Of cliente))
            _lstCliente = value
        End Set
    End Property

    Public Property lstContrato As List(Of contrato)
        Get
            If _lstContratos Is Nothing Then
                _lstContratos = New List(Of contrato)
            End If
            Return _lstContratos
        End Get
        Set(value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property

    Public Property lstContratoClientesExcluidos As List(Of contrato)
        Get
            If _lstContratosClientesExcluidos Is Nothing Then
                _lstContratosClientesExcluidos = New List(Of contrato)
            End If
            Return _lstContratosClientesExcluidos
        End Get
        Set(value As List(Of contrato))
            _lstContratosClientesExcluidos = value
        End Set
    End Property

    Public Property lstFacturas As List(Of factura)
        Get
            If _lstFacturas Is Nothing Then
                _lstFacturas = New List(Of factura)
            End If
            Return _lstFacturas
        End Get
        Set(value As List(Of factura))
            _lstFacturas = value
        End Set
    End Property

    Public Property lstRecibos As List(Of recibo)
        Get
            If _lstRecibos Is Nothing Then
                _lstRecibos = New List(Of recibo)
            End If
            Return _lstRecibos
        End Get
        Set(value As List(Of recibo))
            _lstRecibos = value
        End Set
    End Property

    Public Property lstDevengamientoProceso As List(Of devengamiento_proceso)
        Get
            If _lstDevengamientoProceso Is Nothing Then
                _lstDevengamientoProceso = New List(Of devengamiento_proceso)
            End If
            Return _lstDevengamientoProceso
        End Get
        Set(value As List(Of devengamiento_proceso))
            _lstDevengamientoProceso = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a List(Of cliente) from the service path, a List(Of contrato) from the contract
    ''' path, or Nothing, so the caller must check the type. The client and contract lists are
    ''' cleared first, so results never pile up across searches.
    ''' </summary>
    Public Function BuscarClientesServicioProceso(ByVal vencimiento As Date, ByVal Srv As servicio, ByVal Proc As String, ByVal clienteSelecc As cliente)
        _lstCliente = Nothing
        _lstContratos = Nothing
        _lstContratosClientesExcluidos = Nothing
        ' A service with id 0 counts as no service, and then only Proc decides the path; a real
        ' service always wins over Proc.
        If Srv IsNot Nothing AndAlso Srv.id <> 0 Then
            Return BuscarClientesServicio(Srv, vencimiento)
        Else
            If Proc <> "" Then
                If Proc = "CONTRATO" Then
                    ' clienteSelecc is dereferenced inside BuscarClientesContrato, so this path
                    ' needs a selected client.
                    Return BuscarClientesContrato(vencimiento, clienteSelecc)
                End If
            End If
        End If
        Return Nothing
    End Function

    ' Clientes ya facturados en el período (key=entidad_id)
    ' para detectar duplicados y mostrar NroComprobante.
    Private _dicYaFacturados As New Dictionary(Of Integer, String)
    Public Property dicYaFacturados As Dictionary(Of Integer, String)
        Get
            Return _dicYaFacturados
        End Get
        Set(value As Dictionary(Of Integer, String))
            _dicYaFacturados = value
        End Set
    End Property

    ''' <summary>
    ''' True when no category is tied to the current service. It widens BuscarClientesServicio to
    ''' every category and changes the fallback in ImporteDe.
    ''' </summary>
    Private _ServicioSinCategoria As Boolean
    Public Property ServicioSinCategoria As Boolean
        Get
            Return _ServicioSinCategoria
        End Get
        Set(value As Boolean)
            _ServicioSinCategoria = value
        End Set
    End Property

    Private _dicCategoria As New Dictionary(Of Integer, String)
    Public Property dicCategoria As Dictionary(Of Integer, String)
        Get
            Return _dicCategoria
        End Get
        Set(value As Dictionary(Of Integer, String))
            _dicCategoria = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "" for a Nothing client and for a client with no entry, for example one whose
    ''' category links match no known category.
    ''' </summary>
    Public Function CategoriaDe(ByVal c As cliente) As String
        Dim categ As String = ""
        If c IsNot Nothing AndAlso _dicCategoria.TryGetValue(c.id, categ) Then Return categ
        Return ""
    End Function

    Public Property dicImporte As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' An imported amount for the client takes priority. Otherwise a service without categories
    ''' returns Nothing, which as a Decimal is 0, and any other service falls back to the client's
    ''' vImporteCuota. For example, a file row giving 1500 for client 7 yields 1500 even if the
    ''' cuota differs.
    ''' </summary>
    Public Function ImporteDe(ByVal c As cliente) As Decimal
        Dim imp As Decimal
        If _dicImporte.TryGetValue(c.id, imp) Then
            Return imp
        ElseIf ServicioSinCategoria Then
            Return Nothing
        Else
            Return c.vImporteCuota
        End If
    End Function

    ''' <summary>
    ''' Filters the shared category list by vServicioIDAdic. An empty result is what marks a service
    ''' as having no categories.
    ''' </summary>
    Public Shared Function CategoriasDelServicio(servicioId As Integer) As List(Of cliente_categoria)
        Return (From cat In ClsEnumerados.Instancia.lstClienteCategoria
                Where cat.vServicioIDAdic = servicioId).ToList
    End Function

    ''' <summary>
    ''' Lets repeated single or file-based additions for the same service build up one list. A
    ''' different service, or an empty list, resets the clients, contracts and all three
    ''' dictionaries, and recomputes ServicioSinCategoria.
    ''' </summary>
    Private Sub PrepararListaServicio(ByVal Srv As servicio)
        ' Cuando ya se abrió la lista para ESTE servicio no se recarga.
        If lstCliente.Any AndAlso Servicio IsNot Nothing AndAlso Servicio.id = Srv.id Then Return
        _lstCliente = Nothing
        _lstContratos = Nothing
        _dicYaFacturados = New Dictionary(Of Integer, String)
        _dicImporte = New Dictionary(Of Integer, Decimal)
        _dicCategoria = New Dictionary(Of Integer, String)
        Servicio = Srv
        _ServicioSinCategoria = Not CategoriasDelServicio(Srv.id).Any
    End Sub

    ' Incorpora un cliente individual a la lista del servicio.
    ' Devuelve Nothing si se agregó, o un mensaje con el motivo si no.
    Public Function AgregarCliente(ByVal cli As cliente, ByVal Srv As servicio, ByVal vencimiento As Date) As String
        ' Validation runs before PrepararListaServicio, so a rejected client never clears the list
        ' that is already built. The function returns Nothing on success and a readable reason
        ' otherwise.
        If cli Is Nothing OrElse cli.id <= 0 Then Return "No se seleccionó ningún asociado."
        If cli.baja Then Return cli.ApeyNom & " está dado de baja."
        PrepararListaServicio(Srv)
        ' Duplicates are detected by id, not by reference, so a freshly loaded copy of a listed
        ' client is still rejected.
        If lstCliente.Exists(Function(x) x.id = cli.id) Then Return cli.ApeyNom & " ya está en la lista."
        lstCliente.Add(cli)
        ' Uses the client's own category links rather than the service's categories. Ids missing
        ' from the shared list are dropped, and Distinct collapses repeated categories, so two
        ' links to the same category show one description.
        _dicCategoria(cli.id) = String.Join(", ", (From x In cli.lst_ClienteClienteCat
                                                    Let cat = ClsEnumerados.Instancia.lstClienteCategoria.Find(Function(y) y.id = x.cliente_categoria_id)
                                                    Where cat IsNot Nothing Select cat.descripcion).Distinct)
        ' Queries only this client, then merges the result into the dictionary instead of
        ' replacing it, so flags for clients already in the list are kept.
        For Each kv In factura.ComprobantesDelServicioEnPeriodo(Srv.id, MyBase.FirstDay(vencimiento), vencimiento, {cli.id}.ToList, MyBase.getConn)
            _dicYaFacturados(kv.Key) = kv.Value
        Next
        Return Nothing
    End Function

    ' Resultado de una importación por DNI.
    Public Class ResultadoImportacion
        ''' <summary>
        ''' Only agregados holds client objects; every other list holds display text for the import
        ''' report.
        ''' </summary>
        Public Property agregados As New List(Of cliente)
        Public Property yaEstaban As New List(Of String)
        Public Property noEncontrados As New List(Of String)
        Public Property deBaja As New List(Of String)
        Public Property repetidosEnSistema As New List(Of String)
        Public Property invalidos As New List(Of String)
    End Class

    ' Una fila leída del archivo a importar. dni = 0 significa que la fila
    ' no trae un dni válido y se reporta como inválida con su textoDni.
    ' importe (opcional): si tiene valor se usa como valor de la cuota
    ' para el cliente de esa fila.
    Public Class FilaImportada
        Public Property linea As Integer
        Public Property textoDni As String = ""
        ''' <summary>
        ''' Unsigned, so a negative document cannot be stored; the importer leaves 0 for rows it
        ''' could not parse.
        ''' </summary>
        Public Property dni As UInteger
        Public Property importe As Decimal? = Nothing
    End Class

    ' Agrega a la lista del servicio todos los clientes (activos) cuyo DNI aparece en el archivo importado.
    Public Function AgregarClientesPorDni(ByVal filas As List(Of FilaImportada), ByVal Srv As servicio, ByVal vencimiento As Date) As ResultadoImportacion
        Dim res As New ResultadoImportacion
        PrepararListaServicio(Srv)

        ' Rows with dni 0 are reported with their line number and raw text, and then play no
        ' further part.
        For Each f In filas.Where(Function(x) x.dni = 0).ToList
            res.invalidos.Add("línea " & f.linea & ": '" & f.textoDni & "'")
        Next
        ' For a UInteger this is the same as dni <> 0, so every row lands in exactly one of the
        ' two groups.
        Dim dnis As List(Of FilaImportada) = filas.Where(Function(x) CLng(x.dni) > 0).ToList
        If Not dnis.Any Then Return res

        ' All distinct DNIs are fetched in one query. Grouping by nro_documento keeps several
        ' clients who share a DNI together, so ambiguity can be detected below.
        Dim lstDNis As List(Of UInteger) = dnis.Select(Function(x) x.dni).Distinct.ToList
        Dim dicClientesPorDni As Dictionary(Of UInteger, List(Of cliente)) = modEntities.cliente.FillListByClienteDnis(lstDNis, MyBase.getConn(), False).
            GroupBy(Function(x) CUInt(x.nro_documento)).ToDictionary(Function(g) g.Key, Function(g) g.ToList)

        Dim dnisAgregados As New HashSet(Of UInteger)
        For Each Fila In dnis
            ' HashSet.Add returns False for a DNI already seen, so only the first row per DNI is
            ' processed and its importe is the one used. For example, if rows 3 and 9 both carry
            ' 30111222, row 9 is skipped without being reported.
            If dnisAgregados.Add(Fila.dni) = False Then Continue For
            Dim encontrados As List(Of cliente) = Nothing
            If dicClientesPorDni.TryGetValue(Fila.dni, encontrados) = False Then
                res.noEncontrados.Add(Fila.dni.ToString)
                Continue For
            End If

            ' A client counts as active only if both baja is False and baja_cliente still has its
            ' default value. Import is stricter here than BuscarClientesServicio, which checks
            ' baja alone.
            Dim activos As List(Of cliente) = encontrados.FindAll(Function(x) x.baja = False AndAlso x.baja_cliente = Nothing)
            ' No active match is reported with the first match's name. More than one active match
            ' is reported as ambiguous and nobody is added.
            If activos.Count = 0 Then
                res.deBaja.Add(Fila.dni & " " & encontrados.First.ApeyNom)
                Continue For
            ElseIf activos.Count > 1 Then
                res.repetidosEnSistema.Add(Fila.dni & " (" & activos.Count & " asociados activos con ese DNI)")
                Continue For
            End If
            Dim cli As cliente = activos.First
            If lstCliente.Exists(Function(x) x.id = cli.id) Then
                res.yaEstaban.Add(Fila.dni & " " & cli.ApeyNom)
            Else
                lstCliente.Add(cli)
                res.agregados.Add(cli)
            End If
            ' Runs for clients that were already in the list too, so a file can set or override
            ' amounts without adding anyone.
            If Fila.importe.HasValue Then _dicImporte(cli.id) = Fila.importe.Value
        Next

        ' Categories and already-issued vouchers are loaded only for newly added clients. Links
        ' are fetched for every known category and filtered in memory to the added ids. An added
        ' client with no links gets no category entry, so CategoriaDe returns "" for them.
        If res.agregados.Any Then
            Dim idsIncorporados As List(Of Integer) = res.agregados.Select(Function(x) x.id).ToList
            Dim categoriasIds As List(Of Integer) = ClsEnumerados.Instancia.lstClienteCategoria.Select(Function(x) x.id).ToList
            For Each grp In modEntities.cliente_cliente_cat.FillListByCategoriaIds(categoriasIds, MyBase.getConn()).
                                Where(Function(x) idsIncorporados.Contains(x.entidad_id)).
                                GroupBy(Function(x) x.entidad_id)
                _dicCategoria(grp.Key) = String.Join(", ", (From x In grp
                                                            Let cat = ClsEnumerados.Instancia.lstClienteCategoria.Find(Function(y) y.id = x.cliente_categoria_id)
                                                            Where cat IsNot Nothing Select cat.descripcion).Distinct)
            Next
            For Each kv In factura.ComprobantesDelServicioEnPeriodo(Srv.id, MyBase.FirstDay(vencimiento), vencimiento, idsIncorporados, MyBase.getConn)
                _dicYaFacturados(kv.Key) = kv.Value
            Next
        End If

        Return res
    End Function

    ''' <summary>
    ''' Rebuilds everything for the service from scratch. Because Servicio is set and the list is
    ''' filled, later AgregarCliente calls for the same service extend this list instead of
    ''' resetting it.
    ''' </summary>
    Public Function BuscarClientesServicio(ByVal Srv As servicio, ByVal vencimiento As Date) As List(Of cliente)
        Servicio = Srv
        _lstCliente = Nothing
        _dicYaFacturados = New Dictionary(Of Integer, String)
        _dicImporte = New Dictionary(Of Integer, Decimal)
        Dim categorias As List(Of cliente_categoria) = CategoriasDelServicio(Srv.id)
        _ServicioSinCategoria = Not categorias.Any
        ' With no service categories, every category is used, so any client linked to at least one
        ' category is included.
        If _ServicioSinCategoria Then
            ' Servicio sin categorías: tomar a todos los asociados activos.
            categorias = ClsEnumerados.Instancia.lstClienteCategoria
        End If

        Dim lstCliente_CliCateg As List(Of cliente_cliente_cat) = cliente_cliente_cat.FillListByCategoriaIds(categorias.Select(Function(x) x.id).Distinct.ToList, MyBase.getConn())
        Dim lstId As List(Of Integer) = lstCliente_CliCateg.Select(Function(x) x.entidad_id).Distinct.ToList
        ' Categoría(s) del cliente dentro del servicio (key=entidad_id)
        _dicCategoria = lstCliente_CliCateg.GroupBy(Function(x) x.entidad_id).ToDictionary(Function(g) g.Key, Function(g) String.Join(", ", (From x In g
                                                                                                                                             Let cat = categorias.Find(Function(y) y.id = x.cliente_categoria_id)
                                                                                                                                             Where cat IsNot Nothing Select cat.descripcion).Distinct))

        ' Only clients with baja = False are kept, ordered by name; baja_cliente is not checked on
        ' this path.
        For Each cli In cliente.FillListByEntidadIdsCliente(lstId, MyBase.getConn(), False).Where(Function(x) x.baja = False).OrderBy(Function(x) x.ApeyNom)
            lstCliente.Add(cli)
        Next

        ' Replaces the dictionary outright rather than merging, in line with the full rebuild.
        _dicYaFacturados = factura.ComprobantesDelServicioEnPeriodo(Srv.id, MyBase.FirstDay(vencimiento), vencimiento, lstCliente.Select(Function(x) x.id).ToList, MyBase.getConn)
        Return lstCliente
    End Function

    ''' <summary>
    ''' Loads the selected client's active contracts for the session's branch. CargarRelaciones
    ''' fills Cliente and Entidad, which the loop reads.
    ''' </summary>
    Public Function BuscarClientesContrato(ByVal vencimiento As Date, ByVal clienteSelecc As cliente) As List(Of contrato)
        Dim lstContratosActivos As List(Of contrato) = contrato.FillListByActivos(ClsVariablesSesion.Instancia.getConn, Nothing, clienteSelecc.entidad_id, ClsVariablesSesion.Instancia.Sucursal.id, Date.MinValue, Date.MinValue)
        contrato.CargarRelaciones(lstContratosActivos, Nothing, Nothing, Nothing, Nothing)

        For Each Cnt In lstContratosActivos
            Dim vDesde As Date = MyBase.FirstDay(vencimiento).AddDays(1)
            ' A contract whose entity is not dropped goes to lstContrato if vUltimaFactura finds
            ' nothing for the due date, and to the excluded list otherwise. Contracts whose entity
            ' is dropped appear in neither list.
            If Not Cnt.Cliente.Entidad.baja AndAlso Not Cnt.vUltimaFactura(vencimiento).Any Then
                ' Results are appended to the existing lists. They start empty only because
                ' BuscarClientesServicioProceso clears them, so calling this method directly twice
                ' would duplicate entries.
                lstContrato.Add(Cnt)
            Else
                If Not Cnt.Cliente.Entidad.baja Then
                    lstContratoClientesExcluidos.Add(Cnt)
                End If
            End If
        Next

        ' Sorting builds new lists and reassigns them to the backing fields through the
        ' properties.
        lstContrato = lstContrato.OrderBy(Function(x) x.Cliente.ApeyNom).ToList
        lstContratoClientesExcluidos = lstContratoClientesExcluidos.OrderBy(Function(x) x.Cliente.ApeyNom).ToList
        Return Me.lstContrato
    End Function

    ''' <summary>
    ''' Clears both voucher lists, then dispatches on the type text, which compares
    ''' case-insensitively. Any other type returns Nothing.
    ''' </summary>
    Public Function BuscarComprobantesDevengamientoMasivo(desde As Date, hasta As Date, tipoComprobante As String)
        _lstFacturas = Nothing
        _lstRecibos = Nothing
        If tipoComprobante = "FACTURACION MASIVA" Then
            Return BuscarDevengamientoFacturacionMasiva(desde, hasta)
        Else
            If tipoComprobante = "GENERACION DE RECIBOS" Then
                Return BuscarDevengamientoGeneracionDeRecibos(desde, hasta)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows runs of this type in the date range. The user's choice is read back from frm.Tag, and
    ''' cancelling leaves lstDev empty, so the later lookups receive empty id lists.
    ''' </summary>
    Public Function BuscarDevengamientoFacturacionMasiva(desde As Date, hasta As Date)
        Dim lstDev As New List(Of devengamiento)
        Dim lstDevVisible = modEntities.devengamiento.FillListByParameters(modEntities.ClsVariablesSesion.Instancia.getConn, desde, hasta, "FACTURACION MASIVA").Select(Function(d) New With {.Fecha = d.fechahora, .Tipo = d.tipo, .Responsable = d.Usuario.ApeyNom, .Objeto = d}).ToList
        Dim frm As New FrmGrillaConBuscador(lstDevVisible, "Devengamientos encontrados", False, False)
        modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim dev As devengamiento = CType(frm.Tag, devengamiento)
            lstDev.Add(dev)
        End If
        ' ShowDialog does not dispose a modal form when it closes, so it is disposed explicitly.
        frm.Dispose()
        ' Obtener las facturas
        Dim lstDevFacturas As List(Of devengamiento_proceso) = devengamiento_proceso.FillListByDevengamientoIds(lstDev.Select(Function(x) x.id).Distinct.Distinct.ToList, modEntities.ClsVariablesSesion.Instancia.getConn)
        ' Two hops: from the run to its link rows, then from their proceso_id values to the
        ' invoices.
        lstFacturas = factura.FillListByProcesoIds(lstDevFacturas.Select(Function(x) x.proceso_id).Distinct.Distinct.ToList, modEntities.ClsVariablesSesion.Instancia.getConn)
        Return lstFacturas
    End Function

    ''' <summary>
    ''' Mirrors BuscarDevengamientoFacturacionMasiva, but resolves the selected run's processes to
    ''' receipts.
    ''' </summary>
    Public Function BuscarDevengamientoGeneracionDeRecibos(desde As Date, hasta As Date)
        Dim lstDev As New List(Of devengamiento)
        Dim lstDevVisible = modEntities.devengamiento.FillListByParameters(modEntities.ClsVariablesSesion.Instancia.getConn, desde, hasta, "GENERACION DE RECIBOS").Select(Function(d) New With {.Fecha = d.fechahora, .Tipo = d.tipo, .Responsable = d.Usuario.ApeyNom, .Objeto = d}).ToList
        Dim frm As New FrmGrillaConBuscador(lstDevVisible, "Devengamientos encontrados", False, False)
        modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim dev As devengamiento = CType(frm.Tag, devengamiento)
            lstDev.Add(dev)
        End If
        frm.Dispose()
        ' Obtener los recibos
        Dim lstDevRecibos As List(Of devengamiento_proceso) = devengamiento_proceso.FillListByDevengamientoIds(lstDev.Select(Function(x) x.id).Distinct.Distinct.ToList, modEntities.ClsVariablesSesion.Instancia.getConn)
        lstRecibos = recibo.FillListByProcesoIds(lstDevRecibos.Select(Function(x) x.proceso_id).Distinct.Distinct.ToList, modEntities.ClsVariablesSesion.Instancia.getConn)
        Return lstRecibos
    End Function

    ''' <summary>
    ''' The header and all link rows are written in one transaction, so either all of them are saved
    ''' or none are.
    ''' </summary>
    Public Sub PersistirDevengamiento(ByVal tipoDevengamiento As String, ByVal lstProcesosIds As List(Of Integer))
        IniciarTrn()
        Try
            _Devengamiento = Nothing
            ' The header must be inserted first because each link row copies Devengamiento.id.
            With Me.Devengamiento
                .EstadoFila = "N"c
                .fechahora = modEntities.ClsVariablesSesion.Instancia.FechaHora
                .tipo = tipoDevengamiento
                .usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                .Insert(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
            End With

            ' One link row is inserted per id in lstProcesosIds, with no de-duplication. An empty
            ' list saves a header with no links.
            For Each idProc In lstProcesosIds
                _Devengamiento_Proceso = New devengamiento_proceso()
                With Me.Devengamiento_Proceso
                    .devengamiento_id = Me.Devengamiento.id
                    .proceso_id = idProc
                    .Insert(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                End With
            Next

            gettrn.Commit()
        Catch ex As Exception
            ' After the rollback the error is shown but not rethrown, so the caller cannot tell
            ' that the save failed.
            gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error en el Devengamiento." & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs an id and a description text with an arbitrary object.
    ''' </summary>
    Public Structure ObjetoADevengar
        Public Property id As String
        Public Property descripcion As String
        Public Property objeto As Object
    End Structure

End Class
