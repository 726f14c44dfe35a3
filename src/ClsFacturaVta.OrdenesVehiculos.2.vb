' Fills the class's sale invoice (Factura) from the vehicle work orders in lstOrden. It produces
' either one deposit line per order, or lines for the parts and labour on each order. It then adds
' payments, and in deposit mode it also attaches a characteristic to each order. Finally it builds
' the observation text from order numbers, vehicles and mileage. Option Compare Text makes string
' comparisons here case-insensitive, so "CLIENTE" and "EFECTIVO" also match lowercase values.
Option Compare Text

Imports modReportes
Imports modFunciones
Imports modEstilos
Imports modComunicacion
Imports modStock
Imports Telerik.WinControls.UI
Imports Telerik.ReportViewer.WinForms
Imports modEntities
Imports modEntidad
Imports modProduccion
Imports Telerik.Data.Expressions
Imports modRecursos
Imports modImagenes

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' concil is passed to the invoice's conciliado flag and to every CrearLinea call. otraEntidad
    ''' replaces the first order's client entity. cargarSenia switches to deposit mode. The early
    ''' Exit Sub paths leave the entity, type and branch already set on the invoice, but with no
    ''' lines.
    ''' </summary>
    Public Sub CargarFacturaOrdenesVehiculos(ByVal concil As Boolean, Optional ByVal otraEntidad As entidad = Nothing, Optional cargarSenia As Boolean = False)
        If lstOrden.Count = 0 Then Exit Sub

        Dim fctVta As factura = Factura
        fctVta.EstadoFila = "N"

        If otraEntidad Is Nothing Then
            'El asiento se hace al cliente directamente
            fctVta.Entidad = lstOrden.First().Cliente.Entidad
        Else
            fctVta.Entidad = otraEntidad
        End If

        fctVta.entidad_id = fctVta.Entidad.id
        fctVta.Cliente = Nothing
        fctVta.tipo_factura = "VENTA"
        fctVta.conciliado = concil
        fctVta.Sucursal = ClsVariablesSesion.Instancia.Sucursal
        fctVta.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

        Dim cliente_sucursal_id As Integer = 0
        ' The branch is taken from the first order that has a positive cliente_sucursal_id, and it
        ' stays 0 when no order has one.
        If lstOrden.Find(Function(x) x.cliente_sucursal_id > 0) IsNot Nothing Then cliente_sucursal_id = lstOrden.Find(Function(x) x.cliente_sucursal_id > 0).cliente_sucursal_id

        'Validar que solo haya 1 cliente sucursal en todas las ordenes.
        Dim olcs = lstOrden.FindAll(Function(o) o.cliente_sucursal_id > 0).Select(Function(x) x.cliente_sucursal_id)
        ' Zero ids are filtered out before counting, so orders with branches 5, 5 and 0 give one
        ' distinct value and no prompt. Branches 5 and 7 give two values, and the user must pick
        ' one.
        If olcs.Distinct().Distinct().Count() > 1 Then
            Dim liclis As List(Of cliente_sucursal) = lstOrden.Where(Function(x) x.ClienteSucursal IsNot Nothing).Select(Function(x) x.ClienteSucursal).Distinct.ToList
            Dim fr As New FrmGrillaConBuscador(liclis.Select(Function(cs) New DescripcionValor(Of String, cliente_sucursal)(cs.v_NombreDireccion, cs)).ToList, "Clientes Sucursales Encontrados", False, False)
            ClsEstilo.AplicarEstilo(fr, ClsVariablesSesion.Instancia)

            If fr.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim o As Object = fr.Tag
                ' The selection comes back late-bound through the form's Tag, and its id overrides
                ' the default. Cancelling aborts the whole load.
                cliente_sucursal_id = o.id
            Else
                Exit Sub
            End If

        End If

        fctVta.vIdClienteSucAdic = cliente_sucursal_id
        fctVta.cliente_sucursal_id = cliente_sucursal_id

        ' The sale condition is copied from the first order only, even when several orders are
        ' loaded.
        fctVta.vCondicionVentaAdic = lstOrden.First().vCondicionVentaAdic

        'Limpio la grilla de pagos, para que no se dupliquen
        fctVta.lst_Pago.Clear()

        Dim lstOT As New List(Of orden_trabajo)
        Dim lstOPS As New List(Of orden_producto_stk)
        Dim tarifaSercicio As New servicio
        ' If exactly one deposit concept is configured, it is used directly. If there are several,
        ' the user chooses one. If there are none, or the user cancels, a message is shown and the
        ' method exits before any line is created.
        If cargarSenia Then

            Dim listServicioSenia = ClsEnumerados.Instancia.lstServicio.FindAll(Function(ser) ser.vEsConceptoSenia)
            If listServicioSenia.Count = 1 Then
                tarifaSercicio = listServicioSenia.First
            Else

                If listServicioSenia.Count > 1 Then

                    Dim frm As New FrmIngresar("Seleccione el concepto de seña a registrar.", "Seña", listServicioSenia, "id", "vImporteDescripcion", "")
                    If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        tarifaSercicio = frm.Tag
                    Else
                        MessageBox.Show("No indicó el concepto de Seña a registrar.")
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("No se encuentra configurado un concepto para SEÑA con un importe predefinido.")
                    Exit Sub
                End If

            End If

        End If

        For Each ord In lstOrden

            If cargarSenia Then

                Dim fl = New factura_linea With {
             .orden_id = ord.id,
             .servicio_id = Me.ServicioSenia.id,
             .precio = tarifaSercicio.importe,
             .iva = tarifaSercicio.iva,
             .moneda_id = 1
         }

                ' Each order gets its own line with the concept's description and amount, tagged
                ' with ord.id.
                Me.CrearLinea("", tarifaSercicio.descripcion, tarifaSercicio.importe, 0, 0,
                                  0, 0, ord.id, concil, 0, 1, 0, 0, tarifaSercicio.id, 0, 0, 0)

            Else
                'Cargar los repuestos
                For Each stk As orden_producto_stk In ord.lst_OrdenProducto_stk.FindAll(Function(x) x.vAnulado = False And x.tipo <> "CLIENTE")


                    Dim descripcionOrden = stk.descripcion
                    If Not String.IsNullOrWhiteSpace(stk.descripcion) Then descripcionOrden = stk.descripcion

                    Dim cOrdenes As New ClsServicios()

                    ' A new ClsServicios is created for each part, and its DepositoOrden id is
                    ' passed along with the part's own deposito_id.
                    Dim deposito_id As Integer = cOrdenes.DepositoOrden.id
                    Me.CrearLinea(stk.v_ProdCodBar, descripcionOrden, stk.precio_pactado, stk.bonificacion,
                                  stk.promocion_linea_id, stk.producto_stk_id, 0, ord.id, concil, stk.producto_id,
                                  stk.cantidad, stk.deposito_id, deposito_id, 0,
                                  stk.vAdicListaPrecioId, stk.vOrdenAdic, stk.vAdicPromocionLineaId)
                    ' Invoiced parts are collected here so that their subtotals can be grouped by
                    ' payment form after the loop.
                    lstOPS.Add(stk)
                Next

                'Cargar los Trabajos
                For Each ot As orden_trabajo In ord.lst_OrdenTrabajo.FindAll(Function(x) x.vAnulado = False)
                    Dim descripcionOrden = ot.observacion
                    ' The work's price-list number becomes the line code, and the price used is
                    ' the agreed price converted to pesos.
                    Dim codigoTrabajoFactura As String = ot.Trabajo_precio.nro_trabajo

                    Me.CrearLinea(codigoTrabajoFactura, descripcionOrden, ot.vPrecioPactadoPesos, ot.bonificacion_cliente,
                                  ot.promocion_linea_cliente_id, 0, ot.trabajo_precio_id, ord.id,
                                  concil, 0, 1, 0, 0, 0, ot.vAdicListaPrecioId, ot.vOrdenAdic, 0)
                    ' Invoiced jobs are collected for the same payment grouping as the parts.
                    lstOT.Add(ot)
                Next

            End If

        Next

        ' For orders 10 and 12 in deposit mode this yields "Seña en concepto de: O.T. Nro: 10 /
        ' O.T. Nro: 12".
        fctVta.observacion = IIf(cargarSenia, "Seña en concepto de: ", "") & String.Join(" / ", lstOrden.Select(Function(x) $"O.T. Nro: {x.nro_orden}"))

        'Cargar los forma de pago
        If cargarSenia Then

            '1- Buscar forma de pago EFECTIVO 
            Dim fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "EFECTIVO" AndAlso x.moneda_id = 1 AndAlso x.vContado)

            If fp IsNot Nothing Then
                ' One deposit line is charged per order, so two orders at 5000 give a payment of
                ' 10000. When no cash form is found, only a message is shown and the invoice keeps
                ' no payment.
                AgregarPagoAFactura(fp, (tarifaSercicio.importe * Me.lstOrden.Count))
            Else
                MessageBox.Show("No se encontró una forma de pago EFECTIVO de CONTADO en PESOS para registrar la seña.")
            End If

            '2- Vincular la factura con la orden
            Dim caracteristica = ClsEnumerados.Instancia.lstCaracteristicaActivas.Find(Function(x) x.tipo = "ORDEN.SEÑA")

            If caracteristica IsNot Nothing Then

                ' Lines with an order id are grouped per order, and the order entity is read from
                ' the first line of each group.
                For Each agrup In Factura.lst_FacturaLinea.Where(Function(fl) fl.orden_id > 0).GroupBy(Function(fl) fl.orden_id, Function(orden_id, a) New With {.orden_id = orden_id, .Group = a}).ToList()
                    Dim orden = agrup.Group.First().Orden

                    'Agrego la caracteristica automaticamente a la orden.
                    Dim oc = New modEntities.orden_caracteristica()
                    With oc
                        .caracteristica_id = caracteristica.id
                        .usuario_inicio_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                        .observacion_inicio = tarifaSercicio.descripcion
                        .orden_id = orden.id
                        .EstadoFila = "N"
                    End With
                    ' Each order receives one new characteristic, recording the session user and
                    ' the chosen concept's description.
                    orden.lst_OrdenCaracteristica.Add(oc)

                    For Each linea In agrup.Group.ToList()
                        ' Every line of the group is pointed at the same order instance that
                        ' received the characteristic.
                        linea.Orden = orden
                    Next

                Next

            End If

        Else

            'Agregar forma de pago
            'Condicion de Venta GLOBAL según Forma de Pago utilizada por cada Trabajo.
            'Según la forma de Pago, agrupa por Subtotal.
            Dim res = lstOT _
                        .Where(Function(ot) Not ot.vAnulado) _
                        .Select(Function(ot) New With {
                                    .forma_pago_id = If(ot.presupuesto_linea_id > 0, ot.PresupuestoLinea.Presupuesto.forma_pago_id, 0),
                                    .subtotal = ot.vSubTotalPrecio
                               }).ToList()

            res.AddRange(lstOPS.Where(Function(op) Not op.vAnulado) _
                        .Select(Function(op) New With {
                                    .forma_pago_id = If(op.presupuesto_linea_id > 0, op.PresupuestoLinea.Presupuesto.forma_pago_id, 0),
                                    .subtotal = op.vSubTotal
                               }).ToList()
            )

            ' Subtotals are summed per payment form of each item's budget, and items without a
            ' budget line fall under 0. For example, a job of 1000 with form 3, a part of 500
            ' without a budget, and a part of 200 with form 3 give form 3 = 1200 and form 0 = 500.
            For Each agrup In res.GroupBy(Function(x) x.forma_pago_id, Function(forma_pago_id, a) New With {.forma_pago_id = forma_pago_id, .Group = a}) _
                                    .Select(Function(a) New With {.forma_pago_id = a.forma_pago_id, .subtotal = a.Group.Sum(Function(y) y.subtotal)}).ToList()

                Dim forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = agrup.forma_pago_id)

                'Si no tiene Forma de Pago, agregarle una.
                If forma_pago Is Nothing Then forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.moneda_id = 1)

                ' Each group's total is rounded to two decimals before it becomes one payment.
                Dim total = Math.Round(agrup.subtotal, 2)

                AgregarPagoAFactura(forma_pago, total)

            Next
        End If

        Dim lst As New List(Of String)

        ' Orders are grouped by vehicle_id, and only the first order per vehicle is kept, so a
        ' vehicle on several orders is listed once.
        For Each t In lstOrden.GroupBy(Function(ord) ord.vehiculo_id, Function(vehiculo_id, a) New With {.vehiculo_id = vehiculo_id, .Group = a}).Select(Function(a) a.Group.First()).ToList()

            Dim sVeh = t.Vehiculo.vChapaMarcaModelo

            ' Blank plate, make and model texts are skipped. Mileage is added only when it is
            ' positive, giving something like "plate make model / 45000km".
            If sVeh.Trim <> "" Then lst.Add(sVeh)

            Dim iEstado As Decimal = t.vVehiculoEstado.km_actual
            If iEstado > 0 Then
                lst.Add((iEstado & "km"))
            End If

        Next

        If lst.Any Then
            ' Vehicle details are appended after a " || " separator, and only when at least one
            ' entry exists.
            fctVta.observacion &= " || " & String.Join(" / ", lst)
        End If

    End Sub


End Class
