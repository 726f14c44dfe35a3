' Fills the invoice held in Me.Factura with lines and payments. CrearLinea appends one line and,
' for reconciled lines, works out its VAT rate. AgregarPagoAFactura and the budget conversion keep
' one payment per payment method, add amounts to it and then run FrmPago's load logic against it.
' PresupuestoDeTramiteClienteAFactura turns one or more budgets into a sales invoice billed under
' a configured service. TratarNCdeFCE asks the user, for a credit note on an electronic credit
' invoice, whether the original was rejected. Option Compare Text makes every string comparison in
' this file case-insensitive.
Option Compare Text

Imports modEntities.ClsMain

Imports modEntities.cfg_Configuracion
Imports modEntities.ClsVariablesSesion
Imports modEntities.ClsMensajes

Imports modEntities.ClsEnumerados
Imports modEntities.ClsExceptionValidate

Imports modEcom.ORM

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region " FUNCIONES "
    ''' <summary>
    ''' Crea una nueva factura_linea
    ''' </summary>
    ''' <param name="cod">Codigo de barras</param>
    ''' <param name="descrip">Descripcion del artículo</param>
    ''' <param name="precio">Precio</param>
    ''' <param name="bonif">Bonificacion</param>
    ''' <param name="promoLinId">Promocion</param>
    ''' <param name="prodStkId">Stock</param>
    ''' <param name="trabPrecId">Trabajo precio</param>
    ''' <param name="orden_id">Numero de la Linea (orden)</param>
    ''' <param name="concil">Conciliado</param>
    Private Sub CrearLinea(ByVal cod As String, ByVal descrip As String, ByVal precio As Decimal, ByVal bonif As Decimal, ByVal promoLinId As Integer,
                           ByVal prodStkId As Integer, ByVal trabPrecId As Integer, ByVal orden_id As Integer, ByVal concil As Boolean, ByVal prodID As Integer,
                           ByVal cant As Decimal, ByVal depID As Integer, Optional ByVal v_depOT As Integer = 0, Optional ByVal servicioId As Integer = 0,
                           Optional ByVal listaPrecioId As Integer = 0, Optional ByVal vNroOrdenAdic As Integer = 0, Optional ByVal promocionLineaId As Integer = 0)

        'ACA SE SUPONE QUE LE DOY NUEVOS VALORES A UNA LINEA EN LA FACTURA
        Dim l As New modEntities.factura_linea
        ' The line is filled in completely here and only attached to the invoice at the end, in
        ' the last two assignments of this block.
        With l
            .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
            .cod_bar = cod
            .cantidad = cant
            .descripcion = descrip
            .bonificacion = bonif
            .promocion_linea_id = promoLinId
            .vAdicListaPrecioId = listaPrecioId
            .vAdicPromocionLineaId = promocionLineaId
            .precio = precio
            .producto_stk_id = prodStkId
            .producto_id = prodID
            ' Only a line without a stock record carries the work-order deposit on its
            ' ProductoCantidad.
            If .producto_stk_id = 0 Then
                'Solo para utilizarlo cuando no es un producto con Numero de serie
                .ProductoCantidad.v_DepositoOT = v_depOT
            End If
            ' A positive v_depOT overrides depID. For example, v_depOT=3 with depID=1 gives
            ' deposito_id 3, and v_depOT=0 keeps 1.
            .deposito_id = If(v_depOT > 0, v_depOT, depID)
            .trabajo_precio_id = trabPrecId
            .servicio_id = servicioId

            ' VAT is resolved only for reconciled lines. When concil is False, iva is left as the
            ' new line holds it.
            If concil Then

                ' The default sales VAT parameter is the fallback rate when neither a product nor
                ' a stock record resolves one.
                Dim ivaEmpresa As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                ' A product id takes precedence over the stock record. In both cases only
                ' calculation rows belonging to the session's company are passed in.
                If .Producto.id > 0 Then
                    .iva = .Producto.ObtenerIVA(.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                ElseIf .Producto_stk.producto_id > 0 Then
                    .iva = .Producto_stk.ObtenerIVA(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                Else
                    .iva = ivaEmpresa
                End If

                Dim vResultadoIvaExento As Boolean = False

                ' A zero rate is treated as exempt only when the VAT type is blank or "G". Because
                ' of Option Compare Text, "g" also matches.
                If .iva = 0 Then
                    If String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G" Then
                        vResultadoIvaExento = True
                    End If
                End If

                ' Any line tied to a work price takes the exempt path, whatever rate was found
                ' above.
                If .trabajo_precio_id > 0 Then
                    vResultadoIvaExento = True
                End If

                ' On the exempt path the rate is replaced with the company default and the type is
                ' set to "G".
                If vResultadoIvaExento Then
                    If IsNumeric(ivaEmpresa) Then
                        .iva = ivaEmpresa 'Se guarda una sola vez porque el si encontro tiene que devolver solo la tasa
                        .vTipoIvaAdic = "G"
                    Else
                        .vTipoIvaAdic = ivaEmpresa
                    End If
                End If
            End If

            ' The order number comes from the caller as given. Nothing here checks it against the
            ' other lines.
            .orden_id = orden_id
            l.vOrdenAdic = vNroOrdenAdic
            .Factura = Me.Factura
            ' The order in which lines are appended is the order they keep in lst_FacturaLinea.
            Me.Factura.lst_FacturaLinea.Add(l)
        End With
    End Sub

    ''' <summary>
    ''' Adds importe to the invoice's payment for fp, creating that payment first if it is missing.
    ''' A payment method with id 0 or less is ignored. The fp object itself is dereferenced, so
    ''' Nothing is not accepted.
    ''' </summary>
    Private Sub AgregarPagoAFactura(ByVal fp As modEntities.forma_pago, ByVal importe As Decimal)
        If fp.id > 0 Then
            ' Find returns the first match, so this method keeps at most one payment per
            ' forma_pago_id.
            Dim pag As modEntities.pago = Me.Factura.lst_Pago.Find(Function(x) x.forma_pago_id = fp.id)

            If pag Is Nothing Then
                pag = New modEntities.pago()
                pag.Forma_pago = fp
                pag.forma_pago_id = fp.id
                pag.Factura = Me.Factura
                Me.Factura.lst_Pago.Add(pag)
                ' A new payment gets defaults by type. Current account and card get one
                ' installment. Card, third-party cheque, e-cheq and transfer get today's date.
                Select Case pag.Forma_pago.tipo.ToUpper
                    Case "CTA CTE"
                        pag.PagoCtaCte.cuotas = 1
                    Case "TARJETA"
                        With pag.PagoTarjeta
                            .cuotas = 1
                            .fecha = FechaHoy
                        End With
                    Case "CHEQUE TERCERO"
                        pag.ChequeMovimiento.Cheque.fecha_emision = FechaHoy
                    Case "E-CHEQ CHEQUE TERCERO"
                        pag.ChequeMovimiento.Cheque.fecha_emision = FechaHoy
                    Case "TRANSFERENCIA"
                        pag.PagoCuenta.fechahora = FechaHoy
                End Select
            End If

            ' Amounts accumulate: calling twice with 100 and 50 for the same method leaves importe
            ' at 150.
            pag.importe += importe

            ' The load handler is called directly with Nothing arguments, after importe is
            ' updated, so its logic works on the new amount.
            Dim pago As New modTesoreria.FrmPago(Factura, pag, 0, True, 1)
            pago.FrmPago_Load(Nothing, Nothing)
            'IMPORTANTE: SI ME PERMITIERA CUALQUIER ADVERTENCIA AL SETEAR EL IMPORTE DE PAGO
            'NO LOS SETO AUTOMATICO, ACA NO DEBERIA APARECER NINGUN ADVERTENCIA PARA ESTO.
            'CREO QUE EL IMPORTE FINAL ES ACA POR LA NC Y NO EN EL PAGO.TOTAL
        End If
    End Sub

    ''' <summary>Genera el detalle de la factura a partir de un presupuesto anterior realizado a un cliente en el flujo de trabajo de un tramite."</summary>
    Public Sub PresupuestoDeTramiteClienteAFactura()

        ' The budget list is used if it is not empty; otherwise the single Presupuesto is used if
        ' its id is non-zero. If neither applies, the list stays empty and First below throws.
        Dim lstPresupuesto As New List(Of modEntities.presupuesto)
        If Me.lstPresupuesto.Any Then
            lstPresupuesto = Me.lstPresupuesto
        ElseIf Me.Presupuesto IsNot Nothing AndAlso
               Me.Presupuesto.id <> 0 Then
            lstPresupuesto.Add(Me.Presupuesto)
        End If

        With Me.Factura
            ' The invoice is marked new, takes its entity from the first budget's customer, has
            ' Cliente cleared and uses the session branch.
            .EstadoFila = "N"c
            .Entidad = lstPresupuesto.First.Cliente.Entidad
            .entidad_id = .Entidad.id
            .Cliente = Nothing
            .tipo_factura = "VENTA"
            .conciliado = True
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

            ' Existing payments are discarded and rebuilt from the budgets. Lines are not cleared,
            ' so the new lines are appended after any existing ones.
            .lst_Pago.Clear()

            ' The service id is read as a string and converted when compared with each service id.
            ' If no service matches, or the match has id 0, the method throws.
            Dim CONFIG_SERVICIO_TIPO_ID As String = modEntities.parametro.GetValor("ID_SERVICIO_PARA_FACTURA_TRAMITE_CLIENTE", 3, "Identificador del servicio que vamos a utilizar para facturar el presupuesto al cliente del tramite (por Ej. Seguros)")
            Dim serv As New modEntities.servicio

            serv = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = CONFIG_SERVICIO_TIPO_ID)
            If serv Is Nothing OrElse serv.id = 0 Then Throw New Exception("Falta configurar el servicio a utilizar para facturar el presupuesto de un cliente de un tramite.")

            'SERVICIOS: PRINCIPALES YA FACTURADOS

            For Each op In lstPresupuesto
                ' Each budget line becomes one invoice line. The budget discount becomes the
                ' bonification, and the VAT rate comes from the configured service rather than
                ' from a product.
                For Each opl In op.lstPresupuestoLinea
                    Dim l As New modEntities.factura_linea
                    l.presupuesto_linea_id = opl.id
                    l.PresupuestoLinea = opl
                    l.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    l.cod_bar = opl.v_Codigo
                    l.cantidad = opl.cantidad
                    l.descripcion = opl.descripcion
                    l.bonificacion = opl.descuento
                    l.promocion_linea_id = opl.promocion_linea_id
                    l.servicio_id = serv.id
                    l.iva = serv.iva
                    l.precio = opl.precio
                    l.Factura = Me.Factura
                    Me.Factura.lst_FacturaLinea.Add(l)
                Next
            Next

            ' Each budget adds one payment amount. A budget without a payment method falls back to
            ' the first cash method in pesos; if none exists, that budget adds no payment.
            For Each op In lstPresupuesto

                Dim fp As modEntities.forma_pago = op.Forma_pago
                If fp.id = 0 Then fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos)

                If fp IsNot Nothing AndAlso fp.id > 0 Then
                    ' Budgets sharing a method are merged. For example, two cash budgets of 200
                    ' and 300 give one payment of 500.
                    Dim pp As modEntities.pago = .lst_Pago.Find(Function(x) x.forma_pago_id = fp.id)
                    If pp Is Nothing Then
                        pp = New modEntities.pago()
                        pp.Forma_pago = fp
                        pp.forma_pago_id = fp.id
                        pp.Factura = Me.Factura
                        Me.Factura.lst_Pago.Add(pp)
                        Select Case pp.Forma_pago.tipo.ToUpper
                            Case "CTA CTE"
                                pp.PagoCtaCte.cuotas = 1
                            Case "TARJETA"
                                With pp.PagoTarjeta
                                    .cuotas = 1
                                    .fecha = FechaHoy
                                End With
                            Case "CHEQUE TERCERO"
                                pp.ChequeMovimiento.Cheque.fecha_emision = FechaHoy
                            Case "E-CHEQ CHEQUE TERCERO"
                                pp.ChequeMovimiento.Cheque.fecha_emision = FechaHoy
                            Case "TRANSFERENCIA"
                                pp.PagoCuenta.fechahora = FechaHoy
                        End Select
                    End If

                    ' The budget's total is what is added to the payment, not the sum of the
                    ' invoice lines built above.
                    pp.importe += op.vPrecioTotal
                    Dim pago As New modTesoreria.FrmPago(Me.Factura, pp, 0, True, 1)
                    pago.FrmPago_Load(Nothing, Nothing)

                End If
            Next

            ' Each budget contributes its observations and vehicle on separate lines. Budgets are
            ' joined with CRLF, and the result is appended to the existing text.
            .observacion += String.Join(vbCrLf, lstPresupuesto.Select(Function(p) p.observaciones & vbCrLf & p.vVehiculo))

        End With

    End Sub

    ''' <summary>
    ''' Returns False only when the user cancels the question. It returns True in every other case,
    ''' including invoices that are not credit notes.
    ''' </summary>
    Public Function TratarNCdeFCE() As Boolean
        If Me.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim codComprobante As String = ""
            ' The associated invoice's voucher code is used only when the note has an associated
            ' invoice. Otherwise an empty code is passed to the check below.
            If Me.Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Me.FacturaDeNota.id > 0 Then
                codComprobante = Me.FacturaDeNota.vFECodigoComprobanteAdic
            End If

            ' The question is asked only when electronic credit invoicing applies and the
            ' associated invoice's voucher type is a credit invoice.
            If modEntities.afip_tablas.HacerFacturaCreditoElectronica(Me.Factura, codComprobante) AndAlso Me.FacturaDeNota.id > 0 AndAlso
               modEntities.afip_tablas.TipoCbteEsFacturaCredito(Me.FacturaDeNota.vFECodigoComprobanteAdic) Then
                ' The third button, Cancel, is the default, so pressing Enter aborts.
                Dim resp As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show(String.Format("¿La factura asociada {0} fue rechazada en AFIP?", Me.FacturaDeNota.v_PrefijoTipoNro), "Atención",
                                                                                                    System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.None,
                                                                                                    System.Windows.Forms.MessageBoxDefaultButton.Button3)
                If resp = System.Windows.Forms.DialogResult.Cancel Then Return False
                ' Yes marks the note as an annulment. No clears the flag, and processing continues
                ' in both cases.
                Me.Factura.vFCEAnulacionAdic = (resp = System.Windows.Forms.DialogResult.Yes)
            End If
        End If

        Return True
    End Function

#End Region

End Class
