' Holds the working state of a sales invoice: the client, invoice, lines, taxes, payments, fiscal
' batches, stock and related documents, plus printer objects and a few cached settings. Most
' object and list properties create an empty instance the first time they are read while unset, so
' callers can chain through them without null checks. Assigning Nothing makes the next read build
' a fresh instance, and getSaldosAFavorCliente relies on that to produce a separate pago per
' account. Settings flags and lookups such as ServicioSenia and DepositoOrden call
' parametro.GetValor only on their first read and then keep the result for the life of the
' instance. Derived lists such as lstProdBajaEnNotaCredito and lstPlanFinEmpresa are computed from
' Factura or session data on first read and do not follow later changes to that data.
Option Compare Text
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modFiscal
Imports modFunciones

Partial Public Class ClsFacturaVta : Inherits modEntities.ClsMain

    ''' <summary>
    ''' Plain auto-property with no lazy default, so it is Nothing until a caller assigns it.
    ''' </summary>
    Public Property Entidad As entidad
    ''' <summary>
    ''' Private auto-property used as the backing store of Reserva below, in place of a plain field.
    ''' </summary>
    Private Property _Reserva As reserva

	''' <summary>
	''' Does nothing; every member object is created later on demand by its getter.
	''' </summary>
	Public Sub New()

	End Sub

    ''' <summary>
    ''' Lazy pattern shared by most properties here: an unset value is replaced by a new empty
    ''' cliente on read. Assigning Nothing does not leave it null; the next read creates another
    ''' empty one.
    ''' </summary>
    Public Property Cliente As cliente
		Get
			If _Cliente Is Nothing Then _Cliente = New cliente
			Return _Cliente
		End Get
		Set(value As cliente)
			_Cliente = value
		End Set
	End Property

    ''' <summary>
    ''' Typed ClsFiscal, which is separate from the fiscal entity held by the Fiscal property
    ''' further down.
    ''' </summary>
    Public Property iFiscal As ClsFiscal
		Get
			If _iFiscal Is Nothing Then _iFiscal = New ClsFiscal
			Return _iFiscal
		End Get
		Set(value As ClsFiscal)
			_iFiscal = value
		End Set
	End Property

	Public Property Pedido As pedido
		Get
			If _Pedido Is Nothing Then _Pedido = New pedido
			Return _Pedido
		End Get
		Set(value As pedido)
			_Pedido = value
		End Set
	End Property

    Public Property Lote As lote
		Get
			If _Lote Is Nothing Then _Lote = New lote
			Return _Lote
		End Get
		Set(value As lote)
			_Lote = value
		End Set
	End Property

    Public Property Factura As factura
		Get
			If _Factura Is Nothing Then _Factura = New factura
			Return _Factura
		End Get
		Set(value As factura)
			_Factura = value
		End Set
	End Property

	''' <summary>
	''' FacturaDeNota, FacturaDeGarantias and FacturaDeProductos each hold their own factura,
	''' independent of Factura, so assigning one never changes the others.
	''' </summary>
	Public Property FacturaDeNota As factura
        Get
            If _FacturaDeNota Is Nothing Then _FacturaDeNota = New factura
            Return _FacturaDeNota
        End Get
        Set(value As factura)
            _FacturaDeNota = value
        End Set
    End Property

    Public Property FacturaLinea As factura_linea
        Get
            If _FacturaLinea Is Nothing Then _FacturaLinea = New factura_linea
            Return _FacturaLinea
        End Get
        Set(value As factura_linea)
            _FacturaLinea = value
        End Set
    End Property


    Public Property FacturaImpuesto As factura_impuesto
        Get
            If _FacturaImpuesto Is Nothing Then _FacturaImpuesto = New factura_impuesto
            Return _FacturaImpuesto
        End Get
        Set(value As factura_impuesto)
            _FacturaImpuesto = value
        End Set
	End Property

	Public Property PagoRetencion As pago_retencion
		Get
			If _PagoRetencion Is Nothing Then _PagoRetencion = New pago_retencion
			Return _PagoRetencion
		End Get
		Set(value As pago_retencion)
			_PagoRetencion = value
		End Set
	End Property


    Public Property FacturaDeGarantias As factura
        Get
            If _FacturaDeGarantias Is Nothing Then _FacturaDeGarantias = New factura
            Return _FacturaDeGarantias
        End Get
        Set(value As factura)
            _FacturaDeGarantias = value
        End Set
    End Property

    Public Property FacturaDeProductos As factura
        Get
            If _FacturaDeProductos Is Nothing Then _FacturaDeProductos = New factura
            Return _FacturaDeProductos
        End Get
        Set(value As factura)
            _FacturaDeProductos = value
        End Set
    End Property
    Public Property Prefactura As prefactura
        Get
            If _Prefactura Is Nothing Then _Prefactura = New prefactura
            Return _Prefactura
        End Get
        Set(value As prefactura)
            _Prefactura = value
        End Set
    End Property
    Public Property Contrato As contrato
        Get
            If _Contrato Is Nothing Then _Contrato = New contrato
            Return _Contrato
        End Get
        Set(value As contrato)
            _Contrato = value
        End Set
    End Property
    Public Property PrefacturaLinea As prefactura_linea
        Get
            If _PrefacturaLinea Is Nothing Then _PrefacturaLinea = New prefactura_linea
            Return _PrefacturaLinea
        End Get
        Set(value As prefactura_linea)
            _PrefacturaLinea = value
        End Set
    End Property

    Public Property Producto_cantidad As producto_cantidad
        Get
            If _Producto_cantidad Is Nothing Then _Producto_cantidad = New producto_cantidad
            Return _Producto_cantidad
        End Get
        Set(value As producto_cantidad)
            _Producto_cantidad = value
        End Set
    End Property

    Public Property Producto As producto
		Get
			If _Producto Is Nothing Then _Producto = New producto
			Return _Producto
		End Get
		Set(value As producto)
			_Producto = value
		End Set
	End Property

	Public Property Pago As pago
		Get
			If _Pago Is Nothing Then _Pago = New pago
			Return _Pago
		End Get
		Set(value As pago)
			_Pago = value
		End Set
    End Property
    Public Property Fiscal As fiscal
        Get
            If _Fiscal Is Nothing Then _Fiscal = New fiscal
            Return _Fiscal
        End Get
        Set(value As fiscal)
            _Fiscal = value
        End Set
    End Property

    Public Property FiscalLote As fiscal_lote
        Get
            If _FiscalLote Is Nothing Then _FiscalLote = New fiscal_lote
            Return _FiscalLote
        End Get
        Set(value As fiscal_lote)
            _FiscalLote = value
        End Set
    End Property

    Public Property FiscalLoteLinea As fiscal_lote_linea
        Get
            If _FiscalLoteLinea Is Nothing Then _FiscalLoteLinea = New fiscal_lote_linea
            Return _FiscalLoteLinea
        End Get
        Set(value As fiscal_lote_linea)
            _FiscalLoteLinea = value
        End Set
    End Property

    ''' <summary>
    ''' The two printer driver objects are created only when first read, so a session that never
    ''' touches one of them never builds it.
    ''' </summary>
    Public Property ManFiscalHasar As ClsFiscalHasarForm
        Get
            If _ManFiscalHasar Is Nothing Then _ManFiscalHasar = New ClsFiscalHasarForm
            Return _ManFiscalHasar
        End Get
        Set(value As ClsFiscalHasarForm)
            _ManFiscalHasar = value
        End Set
    End Property
    Public Property ManFiscalEpson As ClsFiscalEPSONTICKET
        Get
            If _ManFiscalEpson Is Nothing Then _ManFiscalEpson = New ClsFiscalEPSONTICKET
            Return _ManFiscalEpson
        End Get
        Set(value As ClsFiscalEPSONTICKET)
            _ManFiscalEpson = value
        End Set
    End Property
    Public Property PromocionLinea As promocion_linea
		Get
			If _PromocionLinea Is Nothing Then _PromocionLinea = New promocion_linea
			Return _PromocionLinea
		End Get
		Set(value As promocion_linea)
			_PromocionLinea = value
		End Set
	End Property

	Public Property ProductoStk As producto_stk
		Get
			If _ProductoStk Is Nothing Then _ProductoStk = New producto_stk
			Return _ProductoStk
		End Get
		Set(value As producto_stk)
			_ProductoStk = value
		End Set
	End Property

	''' <summary>
	''' No lazy default here: it returns Nothing until a value is assigned.
	''' </summary>
	Public Property descripcionLog As String
		Get
			Return _descripcionLog
		End Get
		Set(value As String)
			_descripcionLog = value
		End Set
	End Property

    ''' <summary>
    ''' Resolved once: after the first read the backing field is never Nothing again, and there is
    ''' no setter to reset it. If nothing matches, callers get an empty servicio, not Nothing.
    ''' </summary>
    Public ReadOnly Property ServicioSenia As servicio
        Get
            If _ServicioSenia Is Nothing Then
                _ServicioSenia = New servicio

                ' First choice is a service whose Descripcion equals "SENIA", ignoring case
                ' because of Option Compare Text.
                Dim s As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(r) r.Descripcion = "SENIA")
                If s IsNot Nothing Then
                    _ServicioSenia = s
                Else
                    ' Fallback only when no such description exists: the hidden parameter gives a
                    ' service id, with "1" as the default.
                    Dim hasServSen As String = parametro.GetValor("SERVICIO SENA", "1", "Servicio para tomar Señas", ClsEnumerados.Acceso.Oculto)
                    ' A non-numeric parameter value skips the lookup and leaves the empty
                    ' servicio. For "5", the service with id 5 is used if lstServicio contains it.
                    If IsNumeric(hasServSen) Then
                        Dim serv As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(r) r.id = hasServSen)
                        If serv IsNot Nothing Then
                            _ServicioSenia = serv
                        End If

                    End If
                End If
            End If
            Return _ServicioSenia
        End Get
    End Property

    Public Property ProductoExistencia As npProductoExistencia
		Get
            If _ProductoExistencia Is Nothing Then _ProductoExistencia = New npProductoExistencia
			Return _ProductoExistencia
		End Get
		Set(value As npProductoExistencia)
			_ProductoExistencia = value
		End Set
	End Property

    Public Property Presupuesto As presupuesto
        Get
            If _Presupuesto Is Nothing Then _Presupuesto = New presupuesto
            Return _Presupuesto
        End Get
        Set(value As presupuesto)
            _Presupuesto = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the private _Reserva auto-property, with the same lazy creation as the other
    ''' properties.
    ''' </summary>
    Public Property Reserva As reserva
        Get
            If _Reserva Is Nothing Then _Reserva = New reserva
            Return _Reserva
        End Get
        Set(value As reserva)
            _Reserva = value
        End Set

    End Property

    Public Property CajaOperacionFiltro As caja_operacion
        Get
            If _CajaOperacionFiltro Is Nothing Then _CajaOperacionFiltro = New caja_operacion
            Return _CajaOperacionFiltro
        End Get
        Set(value As caja_operacion)
            _CajaOperacionFiltro = value
        End Set
    End Property

    ''' <summary>
    ''' Cached in a nullable field, so the parameter is read only on the first call. The result is
    ''' True only when the stored value equals "1". With the default "0" or any other text it is
    ''' False.
    ''' </summary>
    Public ReadOnly Property UsaVentaAgil As Boolean
        Get
            If Not _UsaVentaAgil.HasValue Then _UsaVentaAgil = "1" = parametro.GetValor("USA VENTA AGIL", "0",
               "1=El sistema usa una pantalla de Venta Agil. 0=Utiliza una pantalla de ventas convnecional.", ClsEnumerados.Acceso.SoloLectura, "VENTA")
            Return _UsaVentaAgil
        End Get
    End Property

    ''' <summary>
    ''' Same one-time read as UsaVentaAgil, against its own parameter key.
    ''' </summary>
    Public ReadOnly Property UsaVentaDePedido As Boolean
        Get
            If Not _UsaVentaDePedido.HasValue Then _UsaVentaDePedido = "1" = parametro.GetValor("USA VENTA DE PEDIDO", "0",
               "1=El sistema usa una pantalla de Venta que genera un pedido internamente, esta pantalla lo usan Almacen Centro o Kiosco Sur por ejemplo. 0=Utiliza una pantalla de ventas convnecional.", ClsEnumerados.Acceso.SoloLectura, "VENTA")
            Return _UsaVentaDePedido
        End Get
    End Property

    ''' <summary>
    ''' Unlike the two flags above, this one has a setter. Once a value is assigned, HasValue is
    ''' true and the parameter is no longer consulted.
    ''' </summary>
    Public Property UsaProductoCantidad As Boolean
		Get
			If Not _UsaProductoCantidad.HasValue Then _UsaProductoCantidad = "1" = parametro.GetValor("USA PRODUCTO_CANTIDAD", "0",
			   "1=El sistema usa Producto Cantidad. 0=Utiliza Producto-Stk.", ClsEnumerados.Acceso.SoloLectura, "VENTA")
			Return _UsaProductoCantidad
		End Get
		Set(value As Boolean)
			_UsaProductoCantidad = value
		End Set
	End Property

    Private Property _lstProdBajaEnNotaCredito As List(Of producto)
    ''' <summary>
    ''' lstUsuario and most of the lists below return a new empty list when unset, so callers can
    ''' Add to them directly.
    ''' </summary>
    Public Property lstUsuario() As List(Of usuario)
        Get
            If _lstUsuario Is Nothing Then _lstUsuario = New List(Of usuario)
            Return _lstUsuario
        End Get
        Set(ByVal value As List(Of usuario))
            _lstUsuario = value
        End Set
    End Property

    ''' <summary>
    ''' lstPedido and lstPedidoNoFact have no lazy default, so they return Nothing until assigned.
    ''' Callers must check before iterating.
    ''' </summary>
    Public Property lstPedido As List(Of pedido)
        Set(value As List(Of pedido))
            _lstPedido = value
        End Set
        Get
            Return _lstPedido
        End Get
    End Property

    Public Property lstPedidoNoFact As List(Of pedido)
        Set(value As List(Of pedido))
            _lstPedidoNoFact = value
        End Set
        Get
            Return _lstPedidoNoFact
        End Get
    End Property

    Public Property lstFactura As List(Of factura)
		Get
			If _lstFactura Is Nothing Then _lstFactura = New List(Of factura)
			Return _lstFactura
		End Get
		Set(value As List(Of factura))
			_lstFactura = value
		End Set
	End Property
	Public Property lstFacturaLinea As List(Of factura_linea)
		Get
			If _lstFacturaLinea Is Nothing Then _lstFacturaLinea = New List(Of factura_linea)
			Return _lstFacturaLinea

		End Get
		Set(value As List(Of factura_linea))
			_lstFacturaLinea = value
		End Set
	End Property

	Public Property LstPreFacturas As List(Of prefactura)
		Get
			If _LstPreFacturas Is Nothing Then _LstPreFacturas = New List(Of prefactura)
			Return _LstPreFacturas
		End Get
		Set(value As List(Of prefactura))
			_LstPreFacturas = value
		End Set
	End Property


	''' <summary>
	''' Non-generic IList with no lazy default: elements come back as Object and the property is
	''' Nothing until set.
	''' </summary>
	Public Property lstPedidoDetalle As IList
		Get
			Return _lstPedidoDetalle
		End Get
		Set(value As IList)
			_lstPedidoDetalle = value
		End Set
	End Property




	Public Property lstZona As List(Of zona)
		Get
			If _lstZona Is Nothing Then _lstZona = New List(Of zona)
			Return _lstZona
		End Get
		Set(value As List(Of zona))
			_lstZona = value
		End Set
	End Property

    Public Property lstMarca As List(Of marca)
        Get
            If _lstMarca Is Nothing Then _lstMarca = New List(Of marca)
            Return _lstMarca
        End Get
        Set(value As List(Of marca))
            _lstMarca = value
        End Set
    End Property

    Public Property lstClienteCategoria As List(Of cliente_categoria)
        Get
            If _lstClienteCategoria Is Nothing Then _lstClienteCategoria = New List(Of cliente_categoria)
            Return _lstClienteCategoria
        End Get
        Set(value As List(Of cliente_categoria))
            _lstClienteCategoria = value
        End Set
    End Property

    Public Property lstNCAnticipos As List(Of factura)
        Get
            If _lstNCAnticipos Is Nothing Then _lstNCAnticipos = New List(Of factura)
            Return _lstNCAnticipos
        End Get
        Set(value As List(Of factura))
            _lstNCAnticipos = value
        End Set
    End Property

    Public Property lstOrden As List(Of orden)
        Get
            If _lstOrden Is Nothing Then _lstOrden = New List(Of orden)
            Return _lstOrden
        End Get
        Set(value As List(Of orden))
            _lstOrden = value
        End Set
    End Property

    Public Property lstPresupuesto As List(Of presupuesto)
        Get
            If _lstPresupuesto Is Nothing Then _lstPresupuesto = New List(Of presupuesto)
            Return _lstPresupuesto
        End Get
        Set(value As List(Of presupuesto))
            _lstPresupuesto = value
        End Set
    End Property

    Public Property lst_Producto_stk() As List(Of producto_stk)
        Get
            If _lst_Producto_stk Is Nothing Then _lst_Producto_stk = New List(Of producto_stk)
            Return _lst_Producto_stk
        End Get
        Set(ByVal value As List(Of producto_stk))
            _lst_Producto_stk = value
        End Set
    End Property

    Public Property lst_PromocionesSeleccionada() As List(Of promocion_linea)
        Get
            If _lst_PromocionesSeleccionada Is Nothing Then _lst_PromocionesSeleccionada = New List(Of promocion_linea)
            Return _lst_PromocionesSeleccionada
        End Get
        Set(ByVal value As List(Of promocion_linea))
            _lst_PromocionesSeleccionada = value
        End Set
    End Property

    Public Property lstPagoRetencion As List(Of pago_retencion)
		Get
			If _lstPagoRetencion Is Nothing Then _lstPagoRetencion = New List(Of pago_retencion)
			Return _lstPagoRetencion
		End Get
		Set(value As List(Of pago_retencion))
			_lstPagoRetencion = value
		End Set
	End Property


    Public Property lstOrdenCaracteristica As List(Of orden_caracteristica)
        Get
            If _lstOrdenCaracteristica Is Nothing Then _lstOrdenCaracteristica = New List(Of orden_caracteristica)
            Return _lstOrdenCaracteristica
        End Get
        Set(value As List(Of orden_caracteristica))
            _lstOrdenCaracteristica = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and resolved once. The parameter is read with the current session's Sucursal id,
    ''' and the empty deposito created first is kept unless a matching one is found.
    ''' </summary>
    Public ReadOnly Property DepositoOrden As deposito
        Get
            If _depositoOrden Is Nothing Then

                _depositoOrden = New deposito

                Dim hasDep As String = parametro.GetValor("DEPOSITO ORDEN TRABAJO", "0", "Identificador del depósito donde se colocan los productos de stock asociados a una orden de trabajo.",
                                                          ClsVariablesSesion.Instancia.Sucursal.id)
                ' Only a numeric value above zero triggers a lookup, so the default "0" leaves the
                ' empty deposito. For "3", deposito 3 is used when lst_Deposito contains it.
                If IsNumeric(hasDep) AndAlso CInt(hasDep) > 0 Then
                    Dim d As deposito = ClsEnumerados.Instancia.lst_Deposito.Find(Function(dep) dep.id = hasDep)
                    If d IsNot Nothing Then
                        _depositoOrden = d
                    End If
                End If
            End If
            Return _depositoOrden
        End Get
    End Property

    Public Property lstContrato As List(Of contrato)
        Get
            If _lstContrato Is Nothing Then _lstContrato = New List(Of contrato)
            Return _lstContrato
        End Get
        Set(value As List(Of contrato))
            _lstContrato = value
        End Set
    End Property
    Public Property lstContratoServicio As List(Of contrato_servicio)
        Get
            If _lstContratoServicio Is Nothing Then _lstContratoServicio = New List(Of contrato_servicio)
            Return _lstContratoServicio
        End Get
        Set(value As List(Of contrato_servicio))
            _lstContratoServicio = value
        End Set
    End Property

    Public Property lstRemito As List(Of remito)
        Get
            If _lstRemito Is Nothing Then _lstRemito = New List(Of remito)
            Return _lstRemito
        End Get
        Set(value As List(Of remito))
            _lstRemito = value
        End Set
    End Property
    Public Property lstRemitoLinea As List(Of remito_linea)
        Get
            If _lstRemitoLinea Is Nothing Then _lstRemitoLinea = New List(Of remito_linea)
            Return _lstRemitoLinea
        End Get
        Set(value As List(Of remito_linea))
            _lstRemitoLinea = value
        End Set
    End Property
    ''' <summary>
    ''' Reading this may create Factura. The list is built once from its lines and cached; to
    ''' recompute it after the lines change, assign Nothing first.
    ''' </summary>
    Public Property lstProdBajaEnNotaCredito As List(Of producto)
        Get
            ' Keeps lines whose EstadoFila is not "d"/"D", that have a positive producto_id, and
            ' whose product has vDadoDeBajo set. A product on two qualifying lines appears twice.
            If _lstProdBajaEnNotaCredito Is Nothing Then _lstProdBajaEnNotaCredito = Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.producto_id > 0 AndAlso l.Producto.vDadoDeBajo).Select(Function(l) l.Producto).ToList
            Return _lstProdBajaEnNotaCredito
        End Get
        Set(value As List(Of producto))
            _lstProdBajaEnNotaCredito = value
        End Set
    End Property

    ''' <summary>
    ''' No lazy default: returns Nothing until a list is assigned.
    ''' </summary>
    Public Property LstPlanesFinanciacion As List(Of planes_financiacion)
        Get
            Return _lstPlanesFinanciacion
        End Get
        Set(value As List(Of planes_financiacion))
            _lstPlanesFinanciacion = value
        End Set
    End Property

    ''' <summary>
    ''' Filtered once from the global plan list by the session Empresa id, then cached. A later
    ''' change of session company is not reflected unless Nothing is assigned.
    ''' </summary>
    Public Property lstPlanFinEmpresa As List(Of planes_financiacion)
        Get
            If _lstPlanFinEmpresa Is Nothing Then
                _lstPlanFinEmpresa = New List(Of planes_financiacion)
                _lstPlanFinEmpresa = ClsEnumerados.Instancia.lst_PlanesFinanciacion.Where(Function(p) p.empresa_id = ClsVariablesSesion.Instancia.Empresa.id).ToList
            End If
            Return _lstPlanFinEmpresa
        End Get
        Set(value As List(Of planes_financiacion))
            _lstPlanFinEmpresa = value
        End Set
    End Property


    ''' <summary>
    ''' Returns one unsaved pago per customer advance-payment account that has a non-zero ledger
    ''' balance. The list is empty when the invoice's client id is zero or negative.
    ''' </summary>
    Public Function getSaldosAFavorCliente(Optional conciliado As Boolean? = Nothing,
                                           Optional lstSucursal As List(Of sucursal) = Nothing) As List(Of pago)

        Dim lstPago As New List(Of pago)
        Dim listaSucursal As List(Of Integer)
        ' Reading Factura.Cliente creates both objects if unset, so an unset client reads as id 0
        ' and the function returns an empty list.
        If Factura.Cliente.id > 0 Then
            listaSucursal = New List(Of Integer)

            ' With no lstSucursal argument, an empty id list is passed to the ledger query, not
            ' Nothing.
            If lstSucursal IsNot Nothing Then
                listaSucursal = lstSucursal.Select(Function(x) x.id).ToList
            End If


            ' Candidate forms have tipo "ANTICIPO" (case-insensitive), moneda_id 1, and an
            ' aplicable text containing "CLIENTE". That last check uses String.Contains, so it is
            ' case-sensitive.
            For Each f In ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "ANTICIPO" And fp.moneda_id = 1 And fp.aplicable.Contains("CLIENTE")).ToList
                ' Balance of the form's ledger account for this client, with the caller's
                ' conciliado filter and branch ids passed straight through.
                Dim _saldoPago = libro_diario.getSaldoAFecha(getConn, f.cuenta_id, Nothing, False, Factura.Cliente.id,
                                                             conciliado,
                                                             listaSucursal, Nothing)

                ' Accounts whose balance is exactly zero produce no entry.
                If _saldoPago <> 0 Then
                    ' Resetting to Nothing makes the getter build a new pago, so each list entry
                    ' is a separate object. Without it, every entry would be the same instance,
                    ' overwritten each pass. As a side effect, Pago ends up pointing at the last
                    ' entry added.
                    Pago = Nothing
                    With Pago
                        .Forma_pago = f
                        .forma_pago_id = f.id
                        .Factura = Factura
                        ' The sign is flipped: a balance of -1500 gives an importe of 1500, and a
                        ' balance of 200 gives -200.
                        .importe = _saldoPago * -1
                        ' EstadoFila "N" marks each pago as a new row.
                        .EstadoFila = "N"
                    End With
                    lstPago.Add(Pago)
                End If
            Next
        End If

        Return lstPago
    End Function

	Dim listaTablas As New List(Of DataTable)

	''' <summary>
	''' Declared WithEvents so its printing events can be handled through Handles clauses in this
	''' partial class.
	''' </summary>
	Dim WithEvents DocImprimirEnBlanco As New Printing.PrintDocument
	''' <summary>
	''' A new PrinterSettings starts out pointing at the system's default printer.
	''' </summary>
	Protected ImpresoraDefault As New Printing.PrinterSettings


    ''' <summary>
    ''' Second print document, also WithEvents, kept apart from the blank-page one so each can have
    ''' its own event handlers.
    ''' </summary>
    Dim WithEvents DocImprimir As New Printing.PrintDocument


    ''' <summary>
    ''' Delegates to a new ClsVentaAgilProdCant on every call. None of this object's state is passed
    ''' along, only the given factura.
    ''' </summary>
    Friend Sub ImprimirComanda(Fac As factura)
        Dim facImp As New ClsVentaAgilProdCant
        facImp.ImprimirComanda(Fac)
    End Sub

End Class
