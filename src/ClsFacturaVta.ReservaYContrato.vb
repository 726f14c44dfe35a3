' Fills the invoice held in Factura from one of three sources (a reservation, a budget or a
' contract), turning each source line into factura_linea entries, and also checks or resolves
' lines tied to deposits, returns and serialized stock. Loading a reservation pulls stock through
' the two grouped-stock helpers and, when stock falls short, through the existence dialog; each
' chosen existence becomes its own invoice line. The methods read the shared Reserva, Presupuesto,
' Contrato, Prefactura and ServicioSenia members and write into Factura, so the matching source
' must be loaded before the call. Option Compare Text makes comparisons such as "FACTURA", "VENTA"
' or "G" case-insensitive.
Option Compare Text
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlTypes
Imports modEntities
Imports modFunciones
Imports modReportes
Imports modEntidad
Imports System.Linq
Imports MySql.Data.MySqlClient
Imports modRecursos.My.Resources
Imports modEstilos
Imports Telerik.WinControls.UI
Imports System.ComponentModel
Imports modStock
Imports modProduccion
Imports modComunicacion
Imports System.Windows.Forms

Partial Public Class ClsFacturaVta
    Inherits ClsMain
    ''' <summary>
    ''' Copies header data from Reserva and the session branch into Factura. For each reservation
    ''' line it then either resolves stock existences and adds one invoice line per existence, or
    ''' adds a single service line. It returns True whenever it completes. A line whose stock dialog
    ''' is cancelled is skipped and not reported.
    ''' </summary>
    Public Function CargarFacturaFromReserva(Optional conciliado As Boolean? = Nothing, Optional tipoComprobanteSeleccionado As String = "") As Boolean
        Dim todoOK As Boolean = False
        With Factura
            .EstadoFila = "N"
            .tipo_factura = "VENTA"
            .observacion = Reserva.observaciones
            .Entidad = Reserva.Cliente.Entidad
            .entidad_id = Reserva.Cliente.entidad_id
            .Usuario = Reserva.Usuario
            .usuario_id = Reserva.usuario_id
            ' Passing Nothing keeps the conciliado value Factura already had, and that value later
            ' decides whether IVA is filled in.
            If conciliado IsNot Nothing Then
                .conciliado = conciliado
            End If



            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            ' Declared outside the line loop. Each existence consumed below is removed from it,
            ' and an accepted dialog replaces it outright.
            Dim lstPExistencia As New List(Of npProductoExistencia)
            For Each rl In Reserva.lstReservaLinea
                todoOK = False
                Dim fl As New factura_linea
                With fl
                    .EstadoFila = "N"
                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    .servicio_id = rl.servicio_id
                    .Servicio = rl.Servicio
                    .np_id_reserva_linea = rl.id
                    If rl.producto_id > 0 Then
                        Dim strProdNombre As String = rl.Producto.descripcion
                        Dim verExistencia As Boolean = False
                        Dim traerTodasExistencias As Boolean = False
                        Dim vehiculoId As Integer = 0

                        ' Only forwarded to the existence dialog.
                        Dim permitirSinStock As Boolean = cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
                        ' Built from Factura. Serialized units whose id appears in it are excluded
                        ' below, and it is also handed to the dialog.
                        Dim blacklist As List(Of npProductoExistencia) = npProductoExistencia.GetBlackList(Factura)

                        ' With negative stock allowed, the reserved quantity is spread over the
                        ' grouped stock rows, the last one taking what is left, without checking
                        ' the total, so the dialog is never shown. Products marked
                        ' es_producto_stk queue one serialized unit per reserved unit, or ask for
                        ' them in the dialog when the branch has too few.
                        If cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO AndAlso Not rl.Producto.es_producto_stk Then
                            Dim lstPC As List(Of producto_cantidad) = getStockPCAgrupado(rl.producto_id, rl.deposito_id)

                            Dim restante As Decimal = rl.cantidad
                            For Each pc As producto_cantidad In lstPC
                                If restante <= 0 Then Exit For
                                ' The fetched rows are overwritten in place. Example: rows 2 and 1
                                ' with cantidad 8 give 2 to the first row and 6 to the last, more
                                ' than that row holds.
                                pc.cantidad = If(pc Is lstPC.Last, restante, Math.Min(Math.Max(pc.cantidad, 0D), restante))
                                If pc.cantidad = 0 Then Continue For
                                restante -= pc.cantidad
                                lstPExistencia.Add(New npProductoExistencia(pc))
                            Next
                        Else
                            If Not rl.Producto.es_producto_stk Then
                                Dim lstPC As List(Of producto_cantidad) = getStockPCAgrupado(rl.producto_id, rl.deposito_id)
                                ' Short total stock opens the dialog instead of allocating part of
                                ' it. For example, rows summing 4 against a cantidad of 5 go to
                                ' the dialog.
                                If lstPC.Sum(Function(x) x.cantidad) < rl.cantidad Then
                                    verExistencia = True
                                Else
                                    Dim restante As Decimal = rl.cantidad
                                    For Each pc As producto_cantidad In lstPC
                                        If restante <= 0 Then Exit For
                                        ' Same allocation as in the negative-stock branch, but
                                        ' reached only when the summed stock covers the reserved
                                        ' quantity.
                                        pc.cantidad = If(pc Is lstPC.Last, restante, Math.Min(Math.Max(pc.cantidad, 0D), restante))
                                        If pc.cantidad = 0 Then Continue For
                                        restante -= pc.cantidad
                                        lstPExistencia.Add(New npProductoExistencia(pc))
                                    Next
                                End If
                            Else
                                ' Each serialized unit counts as one. Units from the session
                                ' branch and the line's deposit are kept unless their id is
                                ' blacklisted.
                                Dim lstPS As List(Of producto_stk) = getStockPSAgrupado(rl.producto_id, rl.deposito_id).FindAll(Function(x) Not blacklist.Exists(Function(b) b.producto_stk_id = x.id))
                                If lstPS.Count < rl.cantidad Then
                                    verExistencia = True
                                Else
                                    ' For example, cantidad 3 with 5 units available takes the
                                    ' first 3, each as an existence of quantity 1. CInt rounds a
                                    ' fractional quantity.
                                    lstPExistencia.AddRange(lstPS.Take(CInt(rl.cantidad)).Select(Function(ps) New npProductoExistencia(ps, 1)))
                                End If
                            End If
                        End If

                        ' The dialog gets the blacklist, the product barcode and the reserved
                        ' quantity. On OK its Tag becomes the full existence list for this line.
                        If verExistencia Then
                            Dim dlg As New DlgProductoExistencias(blacklist, True, rl.Producto.cod_bar, True, Nothing, True, traerTodasExistencias, True, permitirSinStock, False, rl.cantidad, Nothing, False, False, Nothing, vehiculoId, True, False, "", False)
                            dlg.MdiParent = Nothing
                            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                lstPExistencia = dlg.Tag
                                dlg.Dispose()
                            Else
                                dlg.Dispose()
                                ' This continues the reservation-line loop, so nothing at all is
                                ' added to the invoice for this reservation line.
                                Continue For
                            End If
                        End If

                        Dim cant_total As Decimal = rl.cantidad

                        ' Iterating a ToList snapshot lets the Remove at the end of each pass run
                        ' without breaking the enumeration.
                        For Each pe As npProductoExistencia In (From e In lstPExistencia Select e).ToList
                            ' fl is reused for every existence, so fields set in a previous pass,
                            ' such as Producto_stk, stay unless they are overwritten.
                            With fl
                                .precio = rl.precio

                                If pe IsNot Nothing Then
                                    fl.Producto = pe.Producto
                                    ' An existence with zero quantity makes the invoice line take
                                    ' the full reserved quantity.
                                    If pe.cantidad = 0 Then

                                        .producto_id = pe.producto_id
                                        'Este campo hay que traerlo porque cambia el precio cuando se incrementa el % de ganancia
                                        .Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                        .cantidad = pe.cantidad
                                        .cantidad = rl.cantidad
                                    Else
                                        .producto_id = pe.producto_id
                                        .Producto_stk = pe.ProductoStk

                                        'Este campo hay que traerlo porque cambia el precio cuando se incrementa el % de ganancia
                                        .Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id

                                        ' This is the existence's own quantity: 1 for a serialized
                                        ' unit, or the amount allocated to a stock row.
                                        .cantidad = pe.cantidad

                                        If pe.cantidad = 0 Then
                                            .cantidad = rl.cantidad
                                        End If
                                    End If


                                    ' IVA is filled in only for conciliated invoices or when the
                                    ' selected type is not "FACTURA". Otherwise fl keeps whatever
                                    ' IVA it already had.
                                    If Factura.conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA" Then

                                        ' Kept as text because it may be non-numeric. In that case
                                        ' it goes into vTipoIvaAdic instead of iva.
                                        Dim iva As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                        If pe.Producto.id > 0 Then
                                            ' The product's IVA is computed only from the
                                            ' calculation rows belonging to the session company.
                                            fl.iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                            .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                                        Else
                                            If IsNumeric(iva) Then
                                                .iva = CType(iva, Decimal)
                                            End If
                                        End If

                                        ' True when the line ends with zero IVA and an empty or
                                        ' "G" additional type, or when it has a trabajo_precio.
                                        ' The default then overrides the line, e.g. product IVA 0
                                        ' with an empty type and default "21" gives iva 21 and
                                        ' type "G".
                                        Dim es_iva_cliente_no_es_ganancias As Boolean = False
                                        If .iva = 0 Then
                                            If String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G" Then
                                                es_iva_cliente_no_es_ganancias = True
                                            End If
                                        End If

                                        If .trabajo_precio_id > 0 Then
                                            es_iva_cliente_no_es_ganancias = True
                                        End If

                                        If es_iva_cliente_no_es_ganancias Then
                                            If IsNumeric(iva) Then
                                                .iva = CType(iva, Decimal)
                                                .vTipoIvaAdic = "G"
                                            Else
                                                .vTipoIvaAdic = iva
                                            End If
                                        End If
                                    End If

                                    ' Deposit and barcode come from the existence. Removing it
                                    ' from the list means each existence feeds exactly one pass.
                                    .deposito_id = pe.deposito_id
                                    .cod_bar = pe.Producto.v_CodigoBarra
                                    lstPExistencia.Remove(pe)
                                Else
                                    'Esto aunque no debería ocurrir,ya que al cargar al momento de crear la factura se selecciona el stock
                                    MessageBox.Show($"No se pudo encontrar stock del producto {rl.Producto.vCodDesc}.")
                                End If
                                ' The description always comes from the reservation line, even
                                ' when no stock was found.
                                .descripcion = rl.descripcion
                                ' The list receives fl.Clone, not fl. The rounding and
                                ' back-reference that follow act on that added line.
                                Factura.lst_FacturaLinea.Add(fl.Clone)
                                If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                                    ' Convert.ToInt32 on a Decimal rounds to the nearest value
                                    ' with ties to even: 2.5 becomes 2, 3.5 becomes 4 and 2.6
                                    ' becomes 3.
                                    Factura.lst_FacturaLinea.Last.cantidad = Convert.ToInt32(Factura.lst_FacturaLinea.Last.cantidad)
                                End If
                                Factura.lst_FacturaLinea.Last.Factura = Factura

                            End With
                        Next
                    Else
                        ' A service line is added once, as fl itself, with the reservation's
                        ' quantity and price.
                        .cantidad = rl.cantidad
                        .precio = rl.precio
                        .descripcion = rl.descripcion
                        If Factura.conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                            .iva = rl.Servicio.iva
                        End If
                        Factura.lst_FacturaLinea.Add(fl)
                    End If

                    ' For service lines this acts on the line already in the list. Product lines
                    ' were added as fl.Clone above, so here only fl is touched.
                    If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                        .cantidad = Convert.ToInt32(.cantidad)
                    End If

                    .Factura = Factura
                End With

            Next

        End With
        Return True
    End Function
    ''' <summary>
    ''' Fetches the stock rows for one product in one deposit by passing FillListByFilter a
    ''' single-id list. The caller overwrites cantidad on the rows it gets back.
    ''' </summary>
    Private Function getStockPCAgrupado(prodId As Integer, depId As Integer) As List(Of producto_cantidad)
        Dim lstPC As New List(Of producto_cantidad)
        Dim lstDepositos As New List(Of deposito)
        Dim lstIds As New List(Of Integer)
        lstIds.Add(prodId)
        lstPC = producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, True, depId, True, False, "", lstIds, "", 0, Nothing, False)

        Return lstPC

    End Function
    ''' <summary>
    ''' Fetches the serialized units of one product in the session branch and the given deposit,
    ''' requested in the "VENTA" context.
    ''' </summary>
    Private Function getStockPSAgrupado(prodId As Integer, depId As Integer) As List(Of producto_stk)
        Dim lstPS As New List(Of producto_stk)
        Dim lstIds As New List(Of Integer)
        lstIds.Add(prodId)
        lstPS = producto_stk.FillListByParameters(True, lstIds, "", ClsVariablesSesion.Instancia.Sucursal.id, 0, depId, True, 0, "", False, False, Nothing, "VENTA", 0, 0, Nothing, False, Nothing, True, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)

        Return lstPS

    End Function

    ''' <summary>
    ''' Marks Factura with EstadoFila "U" and links it to the budget through np_id_auxiliar and
    ''' nro_factura. It then adds one invoice line per budget line and one payment, and always
    ''' returns True.
    ''' </summary>
    Public Function CargarPresupuesto() As Boolean
        With Factura
            .EstadoFila = "U"
            .np_id_auxiliar = Presupuesto.id
            .tipo_factura = "VENTA"
            .nro_factura = Presupuesto.nro_presupuesto
            .observacion = Presupuesto.observaciones
            .Entidad = Presupuesto.Cliente.Entidad
            .entidad_id = Presupuesto.entidad_id
            .Usuario = Presupuesto.Usuario
            .usuario_id = Presupuesto.usuario_id
            .Sucursal = Presupuesto.Sucursal
            .sucursal_id = Presupuesto.Sucursal.id
            .adicionales = Presupuesto.adicionales
            ' Budget extras are copied first, and then only the foto_id key is cleared on the
            ' invoice.
            .setAdicional("foto_id", "")
            .vIdClienteSucAdic = Presupuesto.cliente_sucursal_id
            .vCondicionVentaAdic = Presupuesto.vCondicionVentaAdic

            For Each pl In Presupuesto.lstPresupuestoLinea
                Dim fl As New factura_linea
                With fl
                    .np_id_auxiliar = pl.id
                    .producto_id = pl.producto_id
                    .Producto = pl.Producto
                    .cantidad = pl.cantidad
                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    .bonificacion = pl.descuento
                    .promocion_linea_id = pl.promocion_linea_id
                    .precio = pl.precio
                    ' IVA is taken from the product first, then from the service, then from the
                    ' configured default. A non-numeric default leaves iva as the new line had it.
                    If pl.producto_id > 0 Then
                        .iva = pl.Producto.ObtenerIVA(pl.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                    ElseIf pl.servicio_id > 0 Then
                        .iva = pl.Servicio.iva
                    Else
                        Dim predeterminadoIva As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                        If IsNumeric(predeterminadoIva) Then
                            .iva = CType(predeterminadoIva, Decimal)
                        End If
                    End If
                    .descripcion = pl.descripcion
                    .cod_bar = pl.v_Codigo
                    .promocion_linea_id = pl.promocion_linea_id
                    .adicionales = pl.adicionales
                    .servicio_id = pl.servicio_id
                    .trabajo_precio_id = pl.trabajo_precio_id
                    .contrato_id = pl.contrato_id
                    .Factura = Factura
                    Factura.lst_FacturaLinea.Add(fl)
                End With

            Next
            ' A single payment covers the whole invoice and uses the budget's payment method.
            ' v_TotalFactura is read only after every line has been added.
            Dim pago As New pago
            pago.importe = .v_TotalFactura
            pago.forma_pago_id = Presupuesto.forma_pago_id
            .lst_Pago.Add(pago)
        End With
        Return True
    End Function
    ''' <summary>
    ''' Builds Factura from Contrato: installment lines, an optional guarantee line, or both. The
    ''' user comes from Prefactura, so Prefactura must be loaded too. No return type is declared, so
    ''' the True result comes back as Object.
    ''' </summary>
    Public Function CargarFacturaFromContrato(conciliado As Boolean, incluirGarantia As Boolean, incluirCuota As Boolean, cantCuotasAgregar As Integer)
        With Factura
            .EstadoFila = "N"
            .tipo_factura = "VENTA"
            .observacion = Contrato.observacion
            .Entidad = Contrato.Cliente.Entidad
            .entidad_id = .Entidad.id
            .Cliente = Contrato.Cliente
            .Usuario = Prefactura.Usuario
            .usuario_id = Prefactura.usuario_id
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            Dim fl As New factura_linea
            If incluirCuota Then
                ' Zero becomes one installment. A negative count adds no installments, because For
                ' 1 To n runs zero times when n is below 1.
                If cantCuotasAgregar = 0 Then
                    cantCuotasAgregar = 1
                End If
                Dim cantidad_cuotas As Integer = cantCuotasAgregar
                ' Each installment repeats every contract service line unchanged. For example, 3
                ' installments and 2 services give 6 lines.
                For index = 1 To cantidad_cuotas
                    For Each clase In Contrato.lstContratoServicio
                        fl = New factura_linea
                        fl.descripcion = clase.descripcion
                        fl.servicio_id = clase.servicio_id
                        fl.cantidad = clase.cantidad
                        fl.bonificacion = clase.bonificacion
                        fl.promocion_linea_id = clase.promocion_linea_id
                        fl.precio = clase.importe
                        ' IVA is zero on installment lines unless the invoice is conciliated.
                        fl.iva = If(conciliado, clase.iva, 0)
                        fl.contrato_id = clase.contrato_id
                        .lst_FacturaLinea.Add(fl)
                    Next
                Next

            End If

            If incluirGarantia Then
                Dim servGarantia As New servicio
                ' At least one service of type GARANTIA must exist, or the method throws. Any
                ' installment lines already added stay in Factura.
                If Not ClsEnumerados.Instancia.lstServicio.Exists(Function(x) x.tipo = "GARANTIA") Then
                    Throw New Exception("No existe el Servicio GARANTÍA.")
                End If
                ' With several guarantee services the user picks one. Cancelling throws and leaves
                ' the installment lines already in Factura.
                If ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.tipo = "GARANTIA").Count > 1 Then
                    Dim lstServGarantias As New List(Of servicio)
                    lstServGarantias = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.tipo = "GARANTIA").ToList
                    Dim dlg As New FrmIngresar("Ingrese el servicio Garantía.", "Servicio", lstServGarantias, "id", "descripcion", "")
                    If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        servGarantia = dlg.Tag
                    Else
                        Throw New Exception("Debe seleccionar un Servicio.")
                    End If
                Else
                    servGarantia = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.tipo = "GARANTIA")
                End If
                fl = New factura_linea
                fl.servicio_id = servGarantia.id
                fl.Servicio = servGarantia
                fl.descripcion = servGarantia.descripcion
                fl.cantidad = 1
                With fl
                    ' Quantity is 1 and the price is the sum of every service importe, e.g. 100
                    ' and 250 give 350. Service quantities and bonificaciones are ignored here.
                    .precio = Contrato.lstContratoServicio.Sum(Function(x) x.importe)
                    .iva = If(conciliado, servGarantia.iva, 0)
                    .contrato_id = Contrato.id
                End With
                .lst_FacturaLinea.Add(fl)
            End If



        End With
        Return True
    End Function

    ''' <summary>
    ''' For a prefactura line that uses the deposit service and has an origin invoice line, returns
    ''' that origin line with its journal entry taken from the matching advance. Any other line gets
    ''' a new empty factura_linea, never Nothing.
    ''' </summary>
    Public Function getLineaSeniaUsada(pl As prefactura_linea) As factura_linea
        ' And evaluates both sides, so ServicioSenia must be set even when pl has no service.
        If pl.servicio_id > 0 And ServicioSenia.id = pl.servicio_id Then
            'Traer de anticipos
            Dim clsA As New ClsAnticipos(ClsVariablesSesion.Instancia) With {.Cliente = pl.Prefactura.Cliente}
            clsA.CargarAnticipos(Nothing, Nothing)
            ' Advance lines carry the negated service id, so deposit service 7 is matched as -7,
            ' together with this prefactura line's id.
            Dim fla As factura_linea = clsA.lst_FacturaLinea.Find(Function(x) x.servicio_id = -pl.servicio_id And x.np_id_prefactura_linea = pl.id)
            ' The advances are loaded before this check, even when the line turns out to have no
            ' origin.
            If pl.vFacturaLineaOrigen.id > 0 Then

                If fla IsNot Nothing Then

                    pl.vFacturaLineaOrigen.v_LibroDiario = fla.v_LibroDiario
                End If
                Return pl.vFacturaLineaOrigen

            End If

        End If
        Return New factura_linea
    End Function
    ''' <summary>
    ''' Validates Factura before invoicing and throws on the first line that fails. Lines of other
    ''' invoice types are not checked.
    ''' </summary>
    Public Sub LineasDisponiblesParaFacturar()
        With Factura
            For Each fl In .lst_FacturaLinea
                ' For a credit note that is a return, each line's original invoice line, reached
                ' through CredDeb, must still be available for return.
                If .tipo_factura = "NOTA DE CREDITO" AndAlso .vEsDevolucion Then
                    If Not LineaDisponibleParaDevolucion(fl.CredDeb.Factura_linea, False, False, True) Then
                        'Error. No está disonible para devolucion. Podría admitir ND sin devolucion, pero
                        'por ahora vamos a tratar de evitarlo.
                        Throw New Exception("No está disponible para devolución la línea: " & fl.descripcion)
                    End If
                ' A sales line using the deposit service fails when EsSeniaNoDisponible reports
                ' that deposit as unavailable for the line's branch.
                ElseIf .tipo_factura = "VENTA" AndAlso fl.servicio_id > 0 AndAlso fl.servicio_id = ServicioSenia.id AndAlso EsSeniaNoDisponible(fl, False, fl.Factura.sucursal_id) Then
                    'Error. Se han devuelto las señas. Ahora existen seńas temporales para llevarse 
                    'los productos desde networking
                    Throw New Exception("Se ha efectuado la devolución de: " & fl.descripcion)
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Keeps the given serialized unit when it is still usable in its original deposit. Otherwise
    ''' it asks for another unit of the same product in that deposit, leaving out blacklisted units.
    ''' </summary>
    Public Function CargarProductoEnStock(ProductoStk As producto_stk, DepositoOriginal As deposito, blacklist As List(Of producto_stk)) As producto_stk
        ' The blacklist is checked by deposit, not by unit. Any blacklisted unit in the same
        ' deposit forces a new search, even when ProductoStk itself is not listed.
        If ProductoStk.isStock(DepositoOriginal) AndAlso blacklist.Where(Function(x) x.deposito_id = DepositoOriginal.id).Count = 0 Then
            Return ProductoStk
        Else
            Dim lstDisponible As New List(Of producto_stk)
            ' Duplicate blacklisted ids are collapsed before the search. What comes back when no
            ' unit is found is up to BuscarProductoEnStockDeposito.
            Return producto_stk.BuscarProductoEnStockDeposito(ProductoStk.producto_id, DepositoOriginal.id, (From b In blacklist Select b.id).Distinct.ToList)

        End If

    End Function
End Class
