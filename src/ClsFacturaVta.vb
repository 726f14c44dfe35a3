' Holds the working state of a sales invoice and its related documents: client, order, batch,
' invoice lines, taxes, fiscal batches, payments, stock and many supporting lists. Almost every
' property creates a blank instance the first time it is read, and a configuration-backed property
' reads its parameter once and keeps the result for the life of the object. With Option Compare
' Text, every string comparison made with = or <> here ignores case; this covers the service code
' lookup, the "1" parameter tests, the "D" row-state filter and the "ANTICIPO" payment-type
' filter. getSaldosAFavorCliente reads Factura and its client and reuses the Pago slot to build
' one payment per client balance, so calling it replaces whatever Pago held before.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Drawing.Printing
Imports modEntities
Imports modFiscal
Imports modPermisos
Imports modStock
Imports modTarjeta
Imports modTesoreria
Imports modMonedas
Imports modProductos
Imports modEstados
Imports modReportes
Imports modEstilos

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    Private _Cliente As cliente
    ''' <summary>
    ''' Unlike most properties here, Entidad does not create an instance on read; it returns the
    ''' _Entidad field declared further down, which stays Nothing until something assigns it.
    ''' </summary>
    Public Property Entidad() As modEntities.entidad
        Get
            Return _Entidad
        End Get
        Set(ByVal value As modEntities.entidad)
            _Entidad = value
        End Set
    End Property
    ''' <summary>
    ''' On first read the getter creates an empty cliente, so callers never get Nothing. Assigning
    ''' Nothing resets the slot, and the next read creates a fresh empty instance. The other lazily
    ''' created properties in this class follow the same rule.
    ''' </summary>
    Public Property Cliente() As cliente
        Get
            If _Cliente Is Nothing Then
                _Cliente = New cliente()
            End If

            Return _Cliente
        End Get
        Set(ByVal value As cliente)
            _Cliente = value
        End Set
    End Property

    Private _Pedido As pedido
    Public Property Pedido() As pedido
        Get
            If _Pedido Is Nothing Then
                _Pedido = New pedido()
            End If

            Return _Pedido
        End Get
        Set(ByVal value As pedido)
            _Pedido = value
        End Set
    End Property

    Private _Lote As lote
    Public Property Lote() As lote
        Get
            If _Lote Is Nothing Then
                _Lote = New lote()
            End If

            Return _Lote
        End Get
        Set(ByVal value As lote)
            _Lote = value
        End Set
    End Property

    Private _Factura As factura
    Public Property Factura() As factura
        Get
            If _Factura Is Nothing Then
                _Factura = New factura()
            End If

            Return _Factura
        End Get
        Set(ByVal value As factura)
            _Factura = value
        End Set
    End Property
    ''' <summary>
    ''' FacturaDeNota, FacturaDeGarantias and FacturaDeProductos each have their own factura field,
    ''' separate from Factura. Each holds a different invoice object, and filling one does not
    ''' affect the others.
    ''' </summary>
    Private _FacturaDeNota As factura
    Public Property FacturaDeNota() As factura
        Get
            If _FacturaDeNota Is Nothing Then
                _FacturaDeNota = New factura()
            End If
            Return _FacturaDeNota
        End Get
        Set(ByVal value As factura)
            _FacturaDeNota = value
        End Set
    End Property
    Private _FacturaLinea As factura_linea
    Public Property FacturaLinea() As factura_linea
        Get
            If _FacturaLinea Is Nothing Then
                _FacturaLinea = New factura_linea()
            End If

            Return _FacturaLinea
        End Get
        Set(ByVal value As factura_linea)
            _FacturaLinea = value
        End Set
    End Property

    Private _FacturaImpuesto As factura_impuesto
    Public Property FacturaImpuesto() As factura_impuesto
        Get
            If _FacturaImpuesto Is Nothing Then
                _FacturaImpuesto = New factura_impuesto()
            End If

            Return _FacturaImpuesto
        End Get
        Set(ByVal value As factura_impuesto)
            _FacturaImpuesto = value
        End Set
    End Property
    Private _PagoRetencion As pago_retencion
    Public Property PagoRetencion() As pago_retencion
        Get
            If _PagoRetencion Is Nothing Then
                _PagoRetencion = New pago_retencion()
            End If

            Return _PagoRetencion
        End Get
        Set(ByVal value As pago_retencion)
            _PagoRetencion = value
        End Set
    End Property
    Private _FacturaDeGarantias As factura
    Public Property FacturaDeGarantias() As factura
        Get
            If _FacturaDeGarantias Is Nothing Then
                _FacturaDeGarantias = New factura()
            End If

            Return _FacturaDeGarantias
        End Get
        Set(ByVal value As factura)
            _FacturaDeGarantias = value
        End Set
    End Property
    Private _FacturaDeProductos As factura
    Public Property FacturaDeProductos() As factura
        Get
            If _FacturaDeProductos Is Nothing Then
                _FacturaDeProductos = New factura()
            End If

            Return _FacturaDeProductos
        End Get
        Set(ByVal value As factura)
            _FacturaDeProductos = value
        End Set
    End Property

    Private _Prefactura As prefactura
    Public Property Prefactura() As prefactura
        Get
            If _Prefactura Is Nothing Then
                _Prefactura = New prefactura()
            End If

            Return _Prefactura
        End Get
        Set(ByVal value As prefactura)
            _Prefactura = value
        End Set
    End Property

    Private _Contrato As contrato
    Public Property Contrato() As contrato
        Get
            If _Contrato Is Nothing Then
                _Contrato = New contrato()
            End If

            Return _Contrato
        End Get
        Set(ByVal value As contrato)
            _Contrato = value
        End Set
    End Property


    Private _PrefacturaLinea As prefactura_linea
    Public Property PrefacturaLinea() As prefactura_linea
        Get
            If _PrefacturaLinea Is Nothing Then
                _PrefacturaLinea = New prefactura_linea()
            End If

            Return _PrefacturaLinea
        End Get
        Set(ByVal value As prefactura_linea)
            _PrefacturaLinea = value
        End Set
    End Property

    Private _Producto_cantidad As producto_cantidad
    Public Property Producto_cantidad() As producto_cantidad
        Get
            If _Producto_cantidad Is Nothing Then
                _Producto_cantidad = New producto_cantidad()
            End If

            Return _Producto_cantidad
        End Get


        Set(ByVal value As producto_cantidad)
            _Producto_cantidad = value
        End Set
    End Property
    Private _Producto As producto
    Public Property Producto() As producto
        Get
            If _Producto Is Nothing Then
                _Producto = New producto()
            End If

            Return _Producto
        End Get
        Set(ByVal value As producto)
            _Producto = value
        End Set
    End Property

    Private _Combo As combo

    Private _Pago As pago
    Public Property Pago() As pago
        Get
            If _Pago Is Nothing Then
                _Pago = New pago()
            End If

            Return _Pago
        End Get
        Set(ByVal value As pago)
            _Pago = value
        End Set
    End Property
    Private _PagoTarjeta As pago_tarjeta

    Private _Posnet As posnet

    Private _Fiscal As fiscal
    Public Property Fiscal() As fiscal
        Get
            If _Fiscal Is Nothing Then
                _Fiscal = New fiscal()
            End If

            Return _Fiscal
        End Get
        Set(ByVal value As fiscal)
            _Fiscal = value
        End Set
    End Property

    Private _FiscalLote As fiscal_lote
    Public Property FiscalLote() As fiscal_lote
        Get
            If _FiscalLote Is Nothing Then
                _FiscalLote = New fiscal_lote()
            End If

            Return _FiscalLote
        End Get
        Set(ByVal value As fiscal_lote)
            _FiscalLote = value
        End Set
    End Property

    Private _FiscalLoteLinea As fiscal_lote_linea
    Public Property FiscalLoteLinea() As fiscal_lote_linea
        Get
            If _FiscalLoteLinea Is Nothing Then
                _FiscalLoteLinea = New fiscal_lote_linea()
            End If

            Return _FiscalLoteLinea
        End Get
        Set(ByVal value As fiscal_lote_linea)
            _FiscalLoteLinea = value
        End Set
    End Property

    Private _NotaCredDeb As factura
    Private _NotaCredito As factura
    Private _NotaDebito As factura
    ''' <summary>
    ''' Declared without an As clause, so the field is typed Object and calls made on it are
    ''' resolved late.
    ''' </summary>
    Private ClsAsiento
    ''' <summary>
    ''' Descripción que se guarda en el Log de Logs en el sistema
    ''' </summary>
    Private _descripcionLog As String
    Public Property descripcionLog() As String
        Get
            Return _descripcionLog
        End Get
        Set(ByVal value As String)
            _descripcionLog = value
        End Set
    End Property
    Private _iFiscal As ClsFiscal
    Public Property iFiscal() As ClsFiscal
        Get
            If _iFiscal Is Nothing Then
                _iFiscal = New ClsFiscal()
            End If

            Return _iFiscal
        End Get
        Set(ByVal value As ClsFiscal)
            _iFiscal = value
        End Set
    End Property

    Private _ServicioSenia As servicio
    ''' <summary>
    ''' Resolution order: first a service whose codigo equals "SRVSENIA-CLI" in the cached service
    ''' list. If none exists, the "SERVICIO SENA" parameter (default "1") is read and treated as a
    ''' service id. If the value is not numeric or matches no service, an empty servicio is
    ''' returned. Whatever is found, including the empty fallback, is cached and not looked up again
    ''' on this instance.
    ''' </summary>
    Public ReadOnly Property ServicioSenia() As servicio
        Get
            If _ServicioSenia Is Nothing Then
                _ServicioSenia = New servicio
                Dim Resultado As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.codigo = "SRVSENIA-CLI")
                If Not Resultado Is Nothing Then
                    _ServicioSenia = Resultado
                Else
                    ' The parameter is only consulted when the code lookup fails. For example, a
                    ' value of "12" is used only if a service with id 12 exists in lstServicio.
                    Dim ServSenia As String = parametro.GetValor("SERVICIO SENA", "1", "Servicio para tomar Señas", ClsEnumerados.Acceso.eAdministrador)
                    If IsNumeric(ServSenia) Then
                        Dim servicio As modEntities.servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.id = ServSenia)
                        If Not servicio Is Nothing Then
                            _ServicioSenia = servicio
                        End If
                    End If
                End If
            End If
            Return _ServicioSenia

        End Get
    End Property

    Private _ProductoExistencia As npProductoExistencia
    Public Property ProductoExistencia() As npProductoExistencia
        Get
            If _ProductoExistencia Is Nothing Then
                _ProductoExistencia = New npProductoExistencia
            End If
            Return _ProductoExistencia
        End Get
        Set(ByVal value As npProductoExistencia)
            _ProductoExistencia = value
        End Set
    End Property

    Private _Entidad As entidad

    Private _ManFiscalHasar As ClsFiscalHasarForm

    Public Property ManFiscalHasar() As ClsFiscalHasarForm
        Get
            If _ManFiscalHasar Is Nothing Then
                _ManFiscalHasar = New ClsFiscalHasarForm
            End If
            Return _ManFiscalHasar
        End Get
        Set(ByVal value As ClsFiscalHasarForm)
            _ManFiscalHasar = value
        End Set
    End Property

    Private _ManFiscalEpson As ClsFiscalEPSONTICKET

    Public Property ManFiscalEpson() As ClsFiscalEPSONTICKET
        Get
            If _ManFiscalEpson Is Nothing Then
                _ManFiscalEpson = New ClsFiscalEPSONTICKET
            End If
            Return _ManFiscalEpson
        End Get
        Set(ByVal value As ClsFiscalEPSONTICKET)
            _ManFiscalEpson = value
        End Set
    End Property

    Private _PromocionLinea As promocion_linea
    Public Property PromocionLinea() As promocion_linea
        Get
            If _PromocionLinea Is Nothing Then
                _PromocionLinea = New promocion_linea()
            End If
            Return _PromocionLinea
        End Get
        Set(ByVal value As promocion_linea)
            _PromocionLinea = value
        End Set
    End Property


    Private _ProductoStk As producto_stk
    Public Property ProductoStk() As producto_stk
        Get
            If _ProductoStk Is Nothing Then
                _ProductoStk = New producto_stk()
            End If
            Return _ProductoStk
        End Get
        Set(ByVal value As producto_stk)
            _ProductoStk = value
        End Set
    End Property

    Private _Presupuesto As presupuesto
    Public Property Presupuesto() As presupuesto
        Get
            If _Presupuesto Is Nothing Then
                _Presupuesto = New presupuesto()
            End If
            Return _Presupuesto
        End Get
        Set(ByVal value As presupuesto)
            _Presupuesto = value
        End Set
    End Property


    Private WithEvents _Reserva As reserva
    Public Property Reserva() As reserva
        Get
            If _Reserva Is Nothing Then
                _Reserva = New reserva()
            End If
            Return _Reserva
        End Get
        Set(ByVal value As reserva)
            _Reserva = value
        End Set
    End Property

    Private _CajaOperacionFiltro As caja_operacion
    Public Property CajaOperacionFiltro() As caja_operacion
        Get
            If _CajaOperacionFiltro Is Nothing Then
                _CajaOperacionFiltro = New caja_operacion()
            End If
            Return _CajaOperacionFiltro
        End Get
        Set(ByVal value As caja_operacion)
            _CajaOperacionFiltro = value
        End Set
    End Property


    ''' <summary>
    ''' A nullable Boolean is used so that "not read yet" can be told apart from False, and the
    ''' parameter is queried at most once per instance.
    ''' </summary>
    Private _UsaVentaAgil As Boolean?
    Public ReadOnly Property UsaVentaAgil As Boolean
        Get
            If Not _UsaVentaAgil.HasValue Then
                ' The flag is True only when the parameter text equals "1". The default "0", or
                ' any other value, gives False.
                _UsaVentaAgil = "1" = parametro.GetValor("USA VENTA AGIL", "0", "1=El sistema usa una pantalla de Venta Agil. 0=Utiliza una pantalla de ventas convnecional.", ClsEnumerados.Acceso.eUsuario, "VENTA")
            End If
            ' By this point the nullable always has a value, so converting it to the Boolean
            ' return type cannot fail.
            Return _UsaVentaAgil

        End Get
    End Property

    Private _UsaVentaDePedido As Boolean?
    Public ReadOnly Property UsaVentaDePedido As Boolean
        Get
            If Not _UsaVentaDePedido.HasValue Then
                ' Cached the same way as UsaVentaAgil: one parameter read, and only "1" enables
                ' it.
                _UsaVentaDePedido = "1" = parametro.GetValor("USA VENTA DE PEDIDO", "0", "1=El sistema usa una pantalla de Venta que genera un pedido internamente, esta pantalla lo usan Comercio Uno o Comercio Dos por ejemplo. 0=Utiliza una pantalla de ventas convnecional.", ClsEnumerados.Acceso.eUsuario, "VENTA")
            End If
            Return _UsaVentaDePedido
        End Get
    End Property

    Private _UsaProductoCantidad As Boolean?
    ''' <summary>
    ''' Unlike the two read-only flags, this one can be set. Once a value is assigned, the parameter
    ''' is never read for this instance.
    ''' </summary>
    Public Property UsaProductoCantidad As Boolean
        Get
            If Not _UsaProductoCantidad.HasValue Then
                _UsaProductoCantidad = "1" = parametro.GetValor("USA PRODUCTO_CANTIDAD", "0", "1=El sistema usa Producto Cantidad. 0=Utiliza Producto-Stk.", ClsEnumerados.Acceso.eUsuario, "VENTA")
            End If
            Return _UsaProductoCantidad

        End Get
        Set(value As Boolean)
            _UsaProductoCantidad = value
        End Set
    End Property


    ''' <summary>
    ''' Esta colección es usada para servicios, repuestos y planes usados en una OT.
    ''' </summary>
    Private _lstFactura As List(Of modEntities.factura)
    Public Property lstFactura() As List(Of modEntities.factura)
        Get
            If _lstFactura Is Nothing Then
                _lstFactura = New List(Of factura)
            End If
            Return _lstFactura
        End Get
        Set(ByVal value As List(Of modEntities.factura))
            _lstFactura = value
        End Set
    End Property

    Private _lstFacturaPersistir As List(Of modEntities.factura)
    Private _lstCliente As List(Of modEntities.cliente)

    Private _lstFacturaLinea As List(Of modEntities.factura_linea)
    Public Property lstFacturaLinea() As List(Of modEntities.factura_linea)
        Get
            If _lstFacturaLinea Is Nothing Then
                _lstFacturaLinea = New List(Of factura_linea)
            End If
            Return _lstFacturaLinea
        End Get
        Set(ByVal value As List(Of modEntities.factura_linea))
            _lstFacturaLinea = value
        End Set
    End Property

    Private _LstPreFacturas As List(Of modEntities.prefactura)
    Public Property LstPreFacturas() As List(Of modEntities.prefactura)
        Get
            If _LstPreFacturas Is Nothing Then
                _LstPreFacturas = New List(Of prefactura)
            End If
            Return _LstPreFacturas
        End Get
        Set(ByVal value As List(Of modEntities.prefactura))
            _LstPreFacturas = value
        End Set
    End Property

    Private _lstPedido As List(Of pedido)
    ''' <summary>
    ''' No lazy creation. Returns Nothing until a list is assigned, so callers must check before
    ''' iterating. lstPedidoNoFact and lstPedidoDetalle behave the same way.
    ''' </summary>
    Public Property lstPedido() As List(Of pedido)
        Get

            Return _lstPedido
        End Get
        Set(ByVal value As List(Of pedido))
            _lstPedido = value
        End Set
    End Property

    Private _lstPedidoNoFact As List(Of pedido)
    Public Property lstPedidoNoFact() As List(Of pedido)
        Get

            Return _lstPedidoNoFact
        End Get
        Set(ByVal value As List(Of pedido))
            _lstPedidoNoFact = value
        End Set
    End Property
    Private _lstFiltraPedidos As List(Of modEntities.pedido)

    Private _lstPedidoDetalle As IList
    Public Property lstPedidoDetalle() As IList
        Get
            Return _lstPedidoDetalle
        End Get
        Set(ByVal value As IList)
            _lstPedidoDetalle = value
        End Set
    End Property

    Private _lstUsuario As List(Of modEntities.usuario)
    Public Property lstUsuario() As List(Of modEntities.usuario)
        Get
            If _lstUsuario Is Nothing Then
                _lstUsuario = New List(Of usuario)
            End If
            Return _lstUsuario
        End Get
        Set(ByVal value As List(Of modEntities.usuario))
            _lstUsuario = value
        End Set
    End Property

    Private _lstZona As List(Of zona)
    Public Property lstZona() As List(Of zona)
        Get
            If _lstZona Is Nothing Then
                _lstZona = New List(Of zona)
            End If
            Return _lstZona
        End Get
        Set(ByVal value As List(Of modEntities.zona))
            _lstZona = value
        End Set
    End Property
    Private _lstMarca As List(Of marca)
    Public Property lstMarca() As List(Of marca)
        Get
            If _lstMarca Is Nothing Then
                _lstMarca = New List(Of marca)
            End If
            Return _lstMarca
        End Get
        Set(ByVal value As List(Of modEntities.marca))
            _lstMarca = value
        End Set
    End Property

    Private _lstClienteCategoria As List(Of cliente_categoria)
    Public Property lstClienteCategoria() As List(Of cliente_categoria)
        Get
            If _lstClienteCategoria Is Nothing Then
                _lstClienteCategoria = New List(Of cliente_categoria)
            End If
            Return _lstClienteCategoria
        End Get
        Set(ByVal value As List(Of modEntities.cliente_categoria))
            _lstClienteCategoria = value
        End Set
    End Property


    ''' <summary>
    ''' Already created where it is declared. The getter still recreates the list if the setter has
    ''' been given Nothing.
    ''' </summary>
    Private _lstNCAnticipos As New List(Of factura)
    Public Property lstNCAnticipos() As List(Of factura)
        Get
            If _lstNCAnticipos Is Nothing Then
                _lstNCAnticipos = New List(Of factura)
            End If
            Return _lstNCAnticipos
        End Get
        Set(ByVal value As List(Of modEntities.factura))
            _lstNCAnticipos = value
        End Set
    End Property

    Private _lstOrden As List(Of orden)
    Public Property lstOrden() As List(Of orden)
        Get
            If _lstOrden Is Nothing Then
                _lstOrden = New List(Of orden)
            End If
            Return _lstOrden
        End Get
        Set(ByVal value As List(Of modEntities.orden))
            _lstOrden = value
        End Set
    End Property

    Private _lstPresupuesto As List(Of presupuesto)
    Public Property lstPresupuesto() As List(Of presupuesto)
        Get
            If _lstPresupuesto Is Nothing Then
                _lstPresupuesto = New List(Of presupuesto)
            End If
            Return _lstPresupuesto
        End Get
        Set(ByVal value As List(Of modEntities.presupuesto))
            _lstPresupuesto = value
        End Set
    End Property
    Private _lst_Producto_stk As List(Of producto_stk)
    Public Property lst_Producto_stk() As List(Of producto_stk)
        Get
            If _lst_Producto_stk Is Nothing Then
                _lst_Producto_stk = New List(Of producto_stk)
            End If
            Return _lst_Producto_stk
        End Get
        Set(ByVal value As List(Of producto_stk))
            _lst_Producto_stk = value
        End Set
    End Property

    Private _lst_PromocionesSeleccionada As List(Of promocion_linea)
    Public Property lst_PromocionesSeleccionada() As List(Of promocion_linea)
        Get
            If _lst_PromocionesSeleccionada Is Nothing Then
                _lst_PromocionesSeleccionada = New List(Of promocion_linea)
            End If
            Return _lst_PromocionesSeleccionada
        End Get
        Set(ByVal value As List(Of modEntities.promocion_linea))
            _lst_PromocionesSeleccionada = value
        End Set
    End Property
    Private _lstPagoRetencion As List(Of pago_retencion)
    Public Property lstPagoRetencion() As List(Of pago_retencion)
        Get
            If _lstPagoRetencion Is Nothing Then
                _lstPagoRetencion = New List(Of pago_retencion)
            End If
            Return _lstPagoRetencion
        End Get
        Set(ByVal value As List(Of modEntities.pago_retencion))
            _lstPagoRetencion = value
        End Set
    End Property

    Private _lstOrdenCaracteristica As List(Of modEntities.orden_caracteristica)
    Public Property lstOrdenCaracteristica() As List(Of modEntities.orden_caracteristica)
        Get
            If _lstOrdenCaracteristica Is Nothing Then
                _lstOrdenCaracteristica = New List(Of orden_caracteristica)
            End If
            Return _lstOrdenCaracteristica
        End Get
        Set(ByVal value As List(Of orden_caracteristica))
            _lstOrdenCaracteristica = value
        End Set
    End Property

    Private _depositoOrden As modEntities.deposito
    ''' <summary>
    ''' Reads the "DEPOSITO ORDEN TRABAJO" parameter for the current session's branch and looks the
    ''' value up as a deposit id. Only numeric values greater than zero are looked up. For example,
    ''' "7" returns deposit 7 if it is in lst_Deposito, while "0" or an unknown id leaves an empty
    ''' deposito. The result is cached for this instance.
    ''' </summary>
    Public ReadOnly Property DepositoOrden() As modEntities.deposito
        Get
            If _depositoOrden Is Nothing Then
                Dim strDeposito As String
                _depositoOrden = New modEntities.deposito
                strDeposito = parametro.GetValor("DEPOSITO ORDEN TRABAJO", "0", "Identificador del depósito donde se colocan los productos de stock asociados a una orden de trabajo.", ClsVariablesSesion.Instancia.Sucursal.id)
                If IsNumeric(strDeposito) AndAlso CInt(strDeposito) > 0 Then
                    Dim objDeposito As modEntities.deposito = ClsEnumerados.Instancia.lst_Deposito.Find(Function(s) s.id = strDeposito)
                    If Not objDeposito Is Nothing Then
                        _depositoOrden = objDeposito
                    End If
                End If
            End If
            Return _depositoOrden
        End Get
    End Property


    Private _depositoFacturacion As modEntities.deposito

    Private _lstContrato As List(Of contrato)
    Public Property lstContrato() As List(Of contrato)
        Get
            If _lstContrato Is Nothing Then
                _lstContrato = New List(Of modEntities.contrato)
            End If
            Return _lstContrato
        End Get
        Set(ByVal value As List(Of modEntities.contrato))
            _lstContrato = value
        End Set
    End Property

    Private _lstContratoServicio As List(Of contrato_servicio)
    Public Property lstContratoServicio() As List(Of contrato_servicio)
        Get
            If _lstContratoServicio Is Nothing Then
                _lstContratoServicio = New List(Of contrato_servicio)
            End If
            Return _lstContratoServicio
        End Get
        Set(ByVal value As List(Of contrato_servicio))
            _lstContratoServicio = value
        End Set
    End Property

    Private _lstRemito As List(Of remito)
    Public Property lstRemito() As List(Of remito)
        Get
            If _lstRemito Is Nothing Then
                _lstRemito = New List(Of remito)
            End If
            Return _lstRemito
        End Get
        Set(ByVal value As List(Of remito))
            _lstRemito = value
        End Set
    End Property

    Private _lstRemitoLinea As List(Of remito_linea)
    Public Property lstRemitoLinea() As List(Of remito_linea)
        Get
            If _lstRemitoLinea Is Nothing Then
                _lstRemitoLinea = New List(Of remito_linea)
            End If
            Return _lstRemitoLinea
        End Get
        Set(ByVal value As List(Of remito_linea))
            _lstRemitoLinea = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents on a List field allows event handling only for events that List exposes; the
    ''' field is otherwise used as a plain cached list.
    ''' </summary>
    Private WithEvents _lstProdBajaEnNotaCredito As List(Of producto)
    ''' <summary>
    ''' Built once from Factura's lines: rows whose EstadoFila is not "D", that have a product id
    ''' above zero and whose product is flagged vDadoDeBajo. The result is a snapshot. Later edits
    ''' to the invoice lines are not reflected unless the property is first set to Nothing. If no
    ''' invoice is loaded, reading Factura creates an empty one, so the list comes out empty.
    ''' </summary>
    Public Property lstProdBajaEnNotaCredito() As List(Of producto)
        Get
            If _lstProdBajaEnNotaCredito Is Nothing Then
                _lstProdBajaEnNotaCredito = (From l As modEntities.factura_linea In Factura.lst_FacturaLinea
                                         Where l.EstadoFila <> "D" AndAlso
                                                  l.producto_id > 0 AndAlso
                                                  l.Producto.vDadoDeBajo
                                         Select l.Producto).ToList()
            End If
            Return _lstProdBajaEnNotaCredito
        End Get
        Set(ByVal value As List(Of producto))
            _lstProdBajaEnNotaCredito = value
        End Set
    End Property


    Private _lstPlanesFinanciacion As List(Of planes_financiacion)
    ''' <summary>
    ''' This list is not created on read. It returns Nothing until it is assigned.
    ''' </summary>
    Public Property LstPlanesFinanciacion() As List(Of planes_financiacion)
        Get
            Return _lstPlanesFinanciacion
        End Get
        Set(ByVal value As List(Of planes_financiacion))
            _lstPlanesFinanciacion = value
        End Set
    End Property

    Private _lstPlanFinEmpresa As List(Of planes_financiacion)
    ''' <summary>
    ''' Filters the global financing plan list down to the current session's company and caches the
    ''' result. The empty list created first is replaced right away by the filtered one.
    ''' </summary>
    Public Property lstPlanFinEmpresa() As List(Of planes_financiacion)
        Get
            If _lstPlanFinEmpresa Is Nothing Then
                _lstPlanFinEmpresa = New List(Of planes_financiacion)
                _lstPlanFinEmpresa = ClsEnumerados.Instancia.lst_PlanesFinanciacion.Where(Function(p) p.empresa_id = ClsVariablesSesion.Instancia.Empresa.id).ToList()
            End If
            Return _lstPlanFinEmpresa
        End Get
        Set(ByVal value As List(Of planes_financiacion))
            _lstPlanFinEmpresa = value
        End Set
    End Property



    Private table As New DataTable()
    Private listaTablas As New System.Collections.Generic.List(Of DataTable)

    Private _ReciboCreditoFavor As recibo
    Private _PagoEfectivoCreditoFavor As pago
    ''' <summary>
    ''' WithEvents lets handler methods attach to this PrintDocument's events, such as PrintPage,
    ''' through Handles clauses. DocImprimir is declared the same way.
    ''' </summary>
    Private WithEvents DocImprimirEnBlanco As New PrintDocument
    ''' <summary>
    ''' A new PrinterSettings instance starts out pointing at the system default printer.
    ''' </summary>
    Protected ImpresoraDefault As New System.Drawing.Printing.PrinterSettings
    Private tamanoPagina As String = ""
    Private _CredDebTipo As cred_deb_tipo
    Private WithEvents DocImprimir As New PrintDocument

    Private _lstContratos As List(Of contrato)
    ''' <summary>
    ''' A Dim at class level declares a private field, so this tooltip lives as long as the
    ''' instance.
    ''' </summary>
    Dim ttpVencimiento As New ToolTip

    ''' <summary>
    ''' Returns one pago for each peso anticipo payment method that applies to clients and on which
    ''' the invoice's client has a non-zero ledger balance. The optional conciliado value and branch
    ''' list are passed through to the balance query as filters. The method returns an empty list
    ''' when the client id is not positive or when every balance is zero.
    ''' </summary>
    Public Function getSaldosAFavorCliente(Optional conciliado As Boolean? = Nothing, Optional lstSucursal As List(Of sucursal) = Nothing) As List(Of pago)
        Dim lstSaldos As New List(Of pago)
        ' Reading Factura creates an empty invoice if none is set. A client id of zero or less
        ' therefore skips all ledger queries.
        If Factura.Cliente.id > 0 Then
            Dim lstEmpresaId As New List(Of Integer)
            ' Collects the ids of the given branches. When no branch list is given, an empty id
            ' list is passed to the balance query.
            If Not lstSucursal Is Nothing Then
                lstEmpresaId = lstSucursal.Select(Function(x) x.id).ToList()
            End If
            ' Only payment methods of type "ANTICIPO" (compared without regard to case), in pesos,
            ' whose aplicable text contains "CLIENTE" are considered. The list is materialized
            ' with ToList before the loop starts.
            For Each forma_pago As modEntities.forma_pago In modEntities.ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "ANTICIPO" And fp.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos And fp.aplicable.Contains("CLIENTE")).ToList
                ' Queries the balance of the payment method's ledger account for this client,
                ' applying the conciliado and branch filters.
                Dim saldoCliente = modEntities.libro_diario.getSaldoAFecha(getConn, forma_pago.cuenta_id, Nothing, False, Factura.Cliente.id, conciliado, lstEmpresaId, Nothing)
                If saldoCliente <> 0 Then
                    ' Setting Pago to Nothing makes the next read of the property create a new
                    ' pago. This gives each balance its own object instead of overwriting the
                    ' previous one. After the loop, Pago is left pointing at the last balance
                    ' added, or at whatever it held before if no balance was found.
                    Me.Pago = Nothing
                    With Me.Pago
                        .Forma_pago = forma_pago
                        .forma_pago_id = forma_pago.id
                        .Factura = Factura
                        ' The ledger balance is negated to get the amount. For example, a balance
                        ' of -1500 becomes an importe of 1500, and a balance of 200 becomes -200.
                        .importe = saldoCliente * -1
                        ' EstadoFila is set to "N" on each generated payment.
                        .EstadoFila = "N"
                    End With
                    lstSaldos.Add(Me.Pago)
                End If

            Next

        End If
        ' The list may be empty. Each entry refers back to the same Factura object.
        Return lstSaldos
    End Function

End Class
