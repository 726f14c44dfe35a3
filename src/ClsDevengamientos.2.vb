' Finds what is still pending for an accrual run, lets the user pick earlier accruals, and records
' a new accrual with its linked processes. BuscarClientesServicioProceso and
' BuscarComprobantesDevengamientoMasivo first reset the shared result lists, then dispatch to one
' search by service, process or voucher type. Those searches fill lstCliente, lstContrato,
' lstContratoClientesExcluidos, lstFacturas or lstRecibos and return the list they filled.
' PersistirDevengamiento then writes one devengamiento row and one devengamiento_proceso row per
' process id inside a single transaction.
Option Compare Text
Imports modEntidad
Imports modEntities
Imports modFunciones

Public Class ClsDevengamientos
    Inherits modEntities.ClsMain
    Public Property Servicio As servicio
    ''' <summary>
    ''' The getter creates an empty devengamiento on first read, so assigning Nothing and then
    ''' reading gives a fresh instance. PersistirDevengamiento relies on this to start each new
    ''' record.
    ''' </summary>
    Public Property Devengamiento As devengamiento
        Get
            If _Devengamiento Is Nothing Then _Devengamiento = New devengamiento
            Return _Devengamiento
        End Get
        Set(value As devengamiento)
            _Devengamiento = value
        End Set
    End Property
    Private _Devengamiento As devengamiento
    Public Property Devengamiento_Proceso As devengamiento_proceso
        Get
            If _Devengamiento_Proceso Is Nothing Then _Devengamiento_Proceso = New devengamiento_proceso
            Return _Devengamiento_Proceso
        End Get
        Set(value As devengamiento_proceso)
            _Devengamiento_Proceso = value
        End Set
    End Property
    Private _Devengamiento_Proceso As devengamiento_proceso

    Public Structure ObjetoADevengar
        Property id As String
        Property descripcion As String
        Property objeto As Object
    End Structure

    ''' <summary>
    ''' Like the other list properties, a Nothing value is replaced by a new empty list on the next
    ''' read, so assigning Nothing clears the list rather than leaving a null.
    ''' </summary>
    Public Property lstCliente As List(Of cliente)
        Get
            If _lstCliente Is Nothing Then _lstCliente = New List(Of cliente)
            Return _lstCliente
        End Get
        Set(value As List(Of cliente))
            _lstCliente = value
        End Set
    End Property
    Private _lstCliente As List(Of cliente)
    Public Property lstContrato As List(Of contrato)
        Get
            If _lstContratos Is Nothing Then _lstContratos = New List(Of contrato)
            Return _lstContratos
        End Get
        Set(value As List(Of contrato))
            _lstContratos = value
        End Set
    End Property
    Private _lstContratos As List(Of contrato)
    Public Property lstContratoClientesExcluidos As List(Of contrato)
        Get
            If _lstContratosClientesExcluidos Is Nothing Then _lstContratosClientesExcluidos = New List(Of contrato)
            Return _lstContratosClientesExcluidos
        End Get
        Set(value As List(Of contrato))
            _lstContratosClientesExcluidos = value
        End Set
    End Property
    Private _lstContratosClientesExcluidos As List(Of contrato)
    Public Property lstFacturas As List(Of factura)
        Get
            If _lstFacturas Is Nothing Then _lstFacturas = New List(Of factura)
            Return _lstFacturas
        End Get
        Set(value As List(Of factura))
            _lstFacturas = value
        End Set
    End Property
    Private _lstFacturas As List(Of factura)
    Public Property lstRecibos As List(Of recibo)
        Get
            If _lstRecibos Is Nothing Then _lstRecibos = New List(Of recibo)
            Return _lstRecibos
        End Get
        Set(value As List(Of recibo))
            _lstRecibos = value
        End Set
    End Property
    Private _lstRecibos As List(Of recibo)
    Public Property lstDevengamientoProceso As List(Of devengamiento_proceso)
        Get
            If _lstDevengamientoProceso Is Nothing Then _lstDevengamientoProceso = New List(Of devengamiento_proceso)
            Return _lstDevengamientoProceso
        End Get
        Set(value As List(Of devengamiento_proceso))
            _lstDevengamientoProceso = value
        End Set
    End Property
    Private _lstDevengamientoProceso As List(Of devengamiento_proceso)

#Region "Busquedas"

    ''' <summary>
    ''' Has no declared return type, so it returns Object: a List(Of cliente), a List(Of contrato)
    ''' or Nothing. A service with a nonzero id takes priority over Proc. Under Option Compare Text,
    ''' "contrato" in any casing matches the CONTRATO case, and any other non-empty Proc falls
    ''' through to Nothing.
    ''' </summary>
    Public Function BuscarClientesServicioProceso(vencimiento As Date, Srv As servicio, Proc As String, clienteSelecc As cliente)

        ' The searches append with Add, so the lists are cleared first to keep results from an
        ' earlier call from piling up.
        lstCliente = Nothing
        lstContrato = Nothing
        lstContratoClientesExcluidos = Nothing

        If Not Srv Is Nothing AndAlso Srv.id <> 0 Then
            Return BuscarClientesServicio(Srv, vencimiento)
        Else
            If Proc <> "" Then
                Select Case Proc
                    Case "CONTRATO"
                        'BUSCAR COMPROBANTES PARA PROCESO CONTRATO
                        Return BuscarClientesContrato(vencimiento, clienteSelecc)
                End Select
            End If
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' For each client category whose vServicioIDAdic equals the service id, walks that category's
    ''' active clients and keeps those with no invoice returned for this due date, category and
    ''' service. A client linked to two such categories is added once per category.
    ''' </summary>
    Public Function BuscarClientesServicio(Srv As servicio, vencimiento As Date) As List(Of cliente)

        Servicio = Srv

        'CLIENTE CATEGORIAS.
        Dim lstCC As List(Of modEntities.cliente_categoria) _
            = modEntities.ClsEnumerados.Instancia.lstClienteCategoria.FindAll(Function(x) x.vServicioIDAdic = Srv.id)

        'VERIFICAR CLIENTES DE LAS CATEGORIAS 
        lstCliente = Nothing
        For Each ObjCat In lstCC
            If ObjCat Is Nothing Then Continue For
            For Each CliCat In cliente_cliente_cat.FillListByCategoria(ObjCat.id, getConn).Where(Function(x) Not x.Cliente.baja)
                Dim vRetorno As List(Of factura) = New List(Of factura)
                vRetorno = factura.FillListByClienteServicio(vencimiento, CliCat.entidad_id, CliCat.cliente_categoria_id, "AMBOS", Srv.id, getConn)
                ' An empty invoice list means the client has not yet been billed for this service
                ' and date, so only those clients become candidates.
                If vRetorno.Count = 0 Then
                    lstCliente.Add(CliCat.Cliente)
                End If
            Next
        Next

        Return lstCliente

    End Function

    ''' <summary>
    ''' clienteSelecc must not be Nothing, because its entidad_id filters the active contracts,
    ''' which are also limited to the session's branch. CargarRelaciones runs before the loop reads
    ''' each contract's Cliente and vUltimaFactura.
    ''' </summary>
    Public Function BuscarClientesContrato(vencimiento As Date, clienteSelecc As cliente) As List(Of contrato)
        'CONTRATOS ACTIVOS
        Dim lstContratosActivos As List(Of contrato) = contrato.FillListByActivos(getConn, entidad_id:=clienteSelecc.entidad_id, sucursal_id:=ClsVariablesSesion.Instancia.Sucursal.id)

        contrato.CargarRelaciones(lstContratosActivos)

        'VERIFICAR FACTURAS DESDE EL VENCIMIENTO DEL CONTRATO
        'PARA EL ULTIMO AGREGAR UN DIA.

        For Each Ctr In lstContratosActivos
            Dim vDesde As Date = Me.FirstDay(vencimiento).AddDays(1)
            ' Contracts of clients not marked baja split in two. Those with no invoice from
            ' vUltimaFactura for the due date are to be accrued, and those with one are listed as
            ' excluded. Contracts of clients marked baja go into neither list.
            If Not Ctr.Cliente.Entidad.baja AndAlso
                    Not Ctr.vUltimaFactura(vencimiento).Any Then
                lstContrato.Add(Ctr)
            Else
                If Not Ctr.Cliente.Entidad.baja Then
                    'LISTA DE CONTRATOS DE CLIENTES EXCLUIDOS.
                    lstContratoClientesExcluidos.Add(Ctr)
                End If
            End If
        Next

        ' Both lists are rebuilt sorted by client name, so the properties end up holding new list
        ' instances.
        lstContrato = lstContrato.OrderBy(Function(x) x.Cliente.ApeyNom).ToList
        lstContratoClientesExcluidos = lstContratoClientesExcluidos.OrderBy(Function(x) x.Cliente.ApeyNom).ToList
        Return lstContrato
    End Function

    ''' <summary>
    ''' Also returns Object: the invoice list, the receipt list, or Nothing when tipoComprobante
    ''' matches neither text (compared case-insensitively). Invoices and receipts are cleared first
    ''' so a previous search's results do not remain.
    ''' </summary>
    Public Function BuscarComprobantesDevengamientoMasivo(desde As Date, hasta As Date, tipoComprobante As String)

        lstFacturas = Nothing
        lstRecibos = Nothing

        If tipoComprobante = "FACTURACION MASIVA" Then
            'BUSCAR COMPROBANTES PARA FACTURACION MASIVA
            Return BuscarDevengamientoFacturacionMasiva(desde, hasta)
        ElseIf tipoComprobante = "GENERACION DE RECIBOS" Then
            Return BuscarDevengamientoGeneracionDeRecibos(desde, hasta)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Loads FACTURACION MASIVA accruals in the date range, lets the user choose one in a grid, and
    ''' then loads the invoices of every process linked to it.
    ''' </summary>
    Public Function BuscarDevengamientoFacturacionMasiva(desde As Date, hasta As Date)

        Dim Devengamientos As List(Of devengamiento) = New List(Of devengamiento)

        'OBTENER DEVENGAMIENTOS TIPO FACTURACION MASIVA.
        Dim lstDev As List(Of devengamiento) _
            = devengamiento.FillListByParameters(ClsVariablesSesion.Instancia.getConn, desde, hasta, "FACTURACION MASIVA")

        ' Each row shows the accrual's date, type and user name, and keeps the devengamiento
        ' itself as the fourth value.
        Dim lstDevGrilla As List(Of ab(Of Date, String, String, devengamiento)) = lstDev _
            .Select(Function(d) New ab(Of Date, String, String, devengamiento)(d.fechahora, d.tipo, d.Usuario.ApeyNom, d)).ToList

        'MOSTRAR DEVENGAMIENTOS DE FACTURACION MASIVA PARA ELEGIR.
        Dim f As FrmGrillaConBuscador = New FrmGrillaConBuscador(lstDevGrilla, "Devengamientos encontrados")

        modEstilos.ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)

        ' The dialog's Tag is taken as the chosen devengamiento. On cancel nothing is added, and
        ' the id list passed on below is empty.
        If f.ShowDialog = DialogResult.OK Then
            'AGREGAR DEVENGAMIENTO ELEGIDO
            Devengamientos.Add(f.Tag)
        End If
        ' A form shown with ShowDialog is not disposed when closed, so it is disposed here, after
        ' its Tag has been read.
        f.Dispose()

        ' Holds at most one id, because at most one accrual is added above.
        Dim lstDevId As List(Of Integer) = Devengamientos.Select(Function(d) d.id).Distinct.Distinct.ToList

        Dim lstDevPro As List(Of devengamiento_proceso) _
            = devengamiento_proceso.FillListByDevengamientoIds(lstDevId, ClsVariablesSesion.Instancia.getConn)

        ' Several links can point to the same process, so the ids are made distinct before the
        ' invoices are fetched by process.
        Dim lstProcesoId As List(Of Integer) = lstDevPro.Select(Function(p) p.proceso_id).Distinct.Distinct.ToList

        'TRAER LAS FACTURAS.
        lstFacturas = factura.FillListByProcesoIds(lstProcesoId, ClsVariablesSesion.Instancia.getConn)

        Return lstFacturas
    End Function
    ''' <summary>
    ''' Same flow as the mass-invoicing search, but it filters accruals of type GENERACION DE
    ''' RECIBOS and loads receipts instead of invoices.
    ''' </summary>
    Public Function BuscarDevengamientoGeneracionDeRecibos(desde As Date, hasta As Date)

        Dim Devengamientos As List(Of devengamiento) = New List(Of devengamiento)

        'OBTENER DEVENGAMIENTOS TIPO GENERACION DE RECIBOS.
        Dim lstDev As List(Of devengamiento) _
            = devengamiento.FillListByParameters(ClsVariablesSesion.Instancia.getConn, desde, hasta, "GENERACION DE RECIBOS")

        Dim lstDevGrilla As List(Of ab(Of Date, String, String, devengamiento)) = lstDev _
            .Select(Function(d) New ab(Of Date, String, String, devengamiento)(d.fechahora, d.tipo, d.Usuario.ApeyNom, d)).ToList

        'MOSTRAR DEVENGAMIENTOS DE GENERACION DE RECIBOS PARA ELEGIR.
        Dim f As FrmGrillaConBuscador = New FrmGrillaConBuscador(lstDevGrilla, "Devengamientos encontrados")

        modEstilos.ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)

        ' On OK the Tag is added as the chosen accrual. On cancel the later lookups receive an
        ' empty id list.
        If f.ShowDialog = DialogResult.OK Then
            'AGREGAR DEVENGAMIENTO ELEGIDO
            Devengamientos.Add(f.Tag)
        End If
        ' Disposed only after Tag has been read, because a dialog form stays alive after closing.
        f.Dispose()

        Dim lstDevId As List(Of Integer) = Devengamientos.Select(Function(d) d.id).Distinct.Distinct.ToList

        Dim lstDevPro As List(Of devengamiento_proceso) _
            = devengamiento_proceso.FillListByDevengamientoIds(lstDevId, ClsVariablesSesion.Instancia.getConn)

        ' Each distinct process id of the chosen accrual is used once to fetch its receipts.
        Dim lstProcesoId As List(Of Integer) = lstDevPro.Select(Function(p) p.proceso_id).Distinct.Distinct.ToList

        'TRAER LOS RECIBOS.
        lstRecibos = recibo.FillListByProcesoIds(lstProcesoId, ClsVariablesSesion.Instancia.getConn)

        Return lstRecibos
    End Function
#End Region

#Region "PERSISTIR"
    ''' <summary>
    ''' IniciarTrn opens the transaction that every insert below shares, so the header and its links
    ''' are committed or rolled back together. An empty id list stores the header alone, and a
    ''' repeated id stores a repeated link.
    ''' </summary>
    Public Sub PersistirDevengamiento(tipoDevengamiento As String, lstProcesosIds As List(Of Integer))
        'PERSISTIR LOS DATOS DE DEVENGAMIENTO.
        IniciarTrn()
        Try
            ' Clearing the field makes the lazy getter hand out a new devengamiento, so an
            ' instance from an earlier call is never reused.
            Devengamiento = Nothing
            With Devengamiento
                .EstadoFila = "N"c
                .fechahora = ClsVariablesSesion.Instancia.FechaHora
                .tipo = tipoDevengamiento
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                ' The header is inserted first because each link below copies Devengamiento.id,
                ' which it reads after this insert.
                .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                For Each id In lstProcesosIds
                    ' A new link object is created per process id, so after the loop the property
                    ' holds the last one.
                    Devengamiento_Proceso = New devengamiento_proceso
                    With Devengamiento_Proceso
                        .devengamiento_id = Devengamiento.id
                        .proceso_id = id
                        .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    End With

                Next
            End With

            gettrn.Commit()
        Catch ex As Exception
            ' Any failure rolls back the header and all links. The error is only shown in a
            ' message box and not rethrown, so the caller cannot tell whether the save succeeded.
            gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error en el Devengamiento." & vbCrLf & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
End Class
