' Builds sales invoice lines and payments on the shared Factura object, from single items, from
' one or more procedure quotes billed to the client, and checks credit notes against electronic
' credit invoices. CrearLinea and the quote conversion append lines to Factura.lst_FacturaLinea,
' while payments go to Factura.lst_Pago and are merged by payment method. Option Compare Text
' makes the string tests below, such as the "G" and "NOTA DE CREDITO" checks, ignore case.
Option Compare Text

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' Builds one invoice line in currency 1 from the given values and appends it to Factura, so
    ''' lines keep the order of the calls; when concil is True the VAT rate is also worked out.
    ''' </summary>
    Private Sub CrearLinea(ByVal cod As String, ByVal descrip As String, ByVal precio As Decimal, ByVal bonif As Decimal, ByVal promoLinId As Integer, ByVal prodStkId As Integer, ByVal trabPrecId As Integer, ByVal orden_id As Integer, ByVal concil As Boolean, ByVal prodID As Integer, ByVal cant As Decimal, ByVal depID As Integer, Optional ByVal v_depOT As Integer = 0, Optional ByVal servicioId As Integer = 0, Optional ByVal listaPrecioId As Integer = 0, Optional ByVal vNroOrdenAdic As Integer = 0, Optional ByVal promocionLineaId As Integer = 0)

        Dim lin As New modEntities.factura_linea
        With lin
            .moneda_id = 1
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
            ' A line with no stock product keeps the work-order warehouse on its ProductoCantidad.
            If .producto_stk_id = 0 Then .ProductoCantidad.v_DepositoOT = v_depOT
            ' The work-order warehouse wins over depID when it is positive, e.g. v_depOT=5 and
            ' depID=2 give deposito_id 5, while v_depOT=0 gives 2.
            .deposito_id = If(v_depOT > 0, v_depOT, depID)
            .trabajo_precio_id = trabPrecId
            .servicio_id = servicioId

            If concil Then
                ' Read once before the branches, because both the fallback rate and the later
                ' override use it.
                Dim ivaDefault As Decimal = CDec(modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO)

                ' The VAT comes from the product's company-specific calculation rows first, then
                ' from the stock product, and only otherwise from the configured default.
                If .Producto.id > 0 Then
                    .iva = .Producto.ObtenerIVA(.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                ElseIf .Producto_stk.producto_id > 0 Then
                    .iva = .Producto_stk.ObtenerIVA(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                Else 'precio libre, servicio, prod nuevo sin precio
                    .iva = ivaDefault
                End If

                ' A line counts as a work/price line when its rate came out zero with no type or
                ' type "G", or when it has a trabajo_precio_id.
                Dim isTrabPrecio As Boolean = False
                'servicios, variable
                If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then isTrabPrecio = True

                'mano de obra, refacturado
                If .trabajo_precio_id > 0 Then isTrabPrecio = True

                'porque en los precios la interfaz permite elegir "A" (o sea el precio lleva iva).
                If isTrabPrecio Then
                    ' Such lines take the default rate and are marked as type "G".
                    If IsNumeric(ivaDefault) Then
                        .iva = ivaDefault
                        .vTipoIvaAdic = "G"
                    Else
                        .vTipoIvaAdic = ivaDefault
                    End If
                End If

            End If

            .orden_id = orden_id

            lin.vOrdenAdic = vNroOrdenAdic

            ' The back reference is set before the line joins the list, so every line in
            ' lst_FacturaLinea points at this invoice.
            lin.Factura = Factura
            Factura.lst_FacturaLinea.Add(lin)

        End With

    End Sub

    ''' <summary>
    ''' Adds an amount to the invoice payment for a method; methods with id 0 or less are ignored.
    ''' </summary>
    Private Sub AgregarPagoAFactura(fp As modEntities.forma_pago, importe As Decimal)
        With fp
            If .id > 0 Then
                ' Payments are merged per method, e.g. two calls with 100 and 50 on the same
                ' method leave one payment of 150.
                Dim pago As modEntities.pago = Factura.lst_Pago.Find(Function(p) p.forma_pago_id = fp.id)
                If pago Is Nothing Then
                    pago = New modEntities.pago()
                    pago.Forma_pago = fp
                    pago.forma_pago_id = fp.id
                    pago.Factura = Factura
                    Factura.lst_Pago.Add(pago)
                    ' Only a newly created payment gets these starting values: one instalment or
                    ' today's date, depending on the method type.
                    Select Case pago.Forma_pago.tipo.ToUpper


                        Case "CTA CTE"
                            With pago.PagoCtaCte
                                .cuotas = 1
                            End With
                        Case "TARJETA"
                            With pago.PagoTarjeta
                                .cuotas = 1
                                .fecha = FechaHoy
                            End With
                        Case "CHEQUE TERCERO"
                            With pago.ChequeMovimiento
                                .Cheque.fecha_emision = FechaHoy
                            End With
                        Case "E-CHEQ CHEQUE TERCERO"
                            With pago.ChequeMovimiento
                                .Cheque.fecha_emision = FechaHoy
                            End With
                        Case "TRANSFERENCIA"
                            With pago.PagoCuenta
                                .fechahora = FechaHoy
                            End With
                    End Select
                End If
                pago.importe += importe

                ' The payment form is built and its load handler is run directly with Nothing
                ' arguments; it is never shown here.
                Dim frm As New modTesoreria.FrmPago(Factura, pago, 0, True, 1)
                frm.FrmPago_Load(Nothing, Nothing)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Turns the client's procedure quotes into a new sales invoice, billing every quote line as
    ''' the configured service and paying with each quote's method.
    ''' </summary>
    Public Sub PresupuestoDeTramiteClienteAFactura()
        Dim listaPresupuestoDeClienteDeTramite As New List(Of modEntities.presupuesto)()
        ' Several loaded quotes take priority; a single Presupuesto is used only when it has a
        ' non-zero id, and an empty list makes First below throw.
        If lstPresupuesto.Any Then
            listaPresupuestoDeClienteDeTramite = lstPresupuesto
        ElseIf Presupuesto IsNot Nothing AndAlso Presupuesto.id <> 0 Then
            listaPresupuestoDeClienteDeTramite.Add(Presupuesto)
        End If
        With Factura
            .EstadoFila = "N"
            ' The invoice is issued to the first quote's client entity, and Cliente is cleared.
            .Entidad = listaPresupuestoDeClienteDeTramite.First().Cliente.Entidad
            .entidad_id = .Entidad.id
            .Cliente = Nothing
            .tipo_factura = "VENTA"
            .conciliado = True
            .Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
            ' Payments are rebuilt from scratch from the quotes below.
            .lst_Pago.Clear()

            Dim servicioId As Integer = modEntities.parametro.GetValor("ID_SERVICIO_PARA_FACTURA_TRAMITE_CLIENTE", 3, "Identificador del servicio que vamos a utilizar para facturar el presupuesto al cliente del tramite (por Ej. Seguros)")
            Dim servicio As New modEntities.servicio
            servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.id = servicioId)
            ' Without the configured service no line could get its VAT, so the conversion stops
            ' here with an error.
            If servicio Is Nothing OrElse servicio.id = 0 Then
                Throw New Exception("Falta configurar el servicio a utilizar para facturar el presupuesto de un cliente de un tramite.")

            End If
            For Each pres In listaPresupuestoDeClienteDeTramite
                For Each par In pres.lstPresupuestoLinea
                    Dim l As New modEntities.factura_linea
                    With l
                        .presupuesto_linea_id = par.id
                        .PresupuestoLinea = par
                        .moneda_id = 1
                        .cod_bar = par.v_Codigo
                        .cantidad = par.cantidad
                        .descripcion = par.descripcion
                        .bonificacion = par.descuento
                        .promocion_linea_id = par.promocion_linea_id
                        .servicio_id = servicio.id
                        ' The VAT comes from the service and not from the quoted product.
                        .iva = servicio.iva
                        .precio = par.precio
                        l.Factura = Factura
                        Factura.lst_FacturaLinea.Add(l)

                    End With
                Next
            Next
            For Each presu In listaPresupuestoDeClienteDeTramite
                Dim fp As modEntities.forma_pago = presu.Forma_pago
                ' A quote without a payment method falls back to the cash method in currency 1, if
                ' one exists.
                If fp.id = 0 Then
                    fp = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.moneda_id = 1)
                End If
                If fp IsNot Nothing AndAlso fp.id > 0 Then
                    ' As in AgregarPagoAFactura, quotes that share a method add into one payment.
                    Dim pago As modEntities.pago = Factura.lst_Pago.Find(Function(p) p.forma_pago_id = fp.id)
                    If pago Is Nothing Then
                        pago = New modEntities.pago()
                        pago.Forma_pago = fp
                        pago.forma_pago_id = fp.id
                        pago.Factura = Factura
                        Factura.lst_Pago.Add(pago)
                        Select Case presu.Forma_pago.tipo.ToUpper
                            Case "CTA CTE"
                                With pago.PagoCtaCte
                                    .cuotas = 1

                                End With
                            Case "TARJETA"
                                With pago.PagoTarjeta
                                    .cuotas = 1
                                    .fecha = FechaHoy
                                End With
                            Case "CHEQUE TERCERO"
                                With pago.ChequeMovimiento
                                    .Cheque.fecha_emision = FechaHoy
                                End With
                            Case "E-CHEQ CHEQUE TERCERO"
                                With pago.ChequeMovimiento
                                    .Cheque.fecha_emision = FechaHoy
                                End With
                            Case "TRANSFERENCIA"
                                With pago.PagoCuenta
                                    .fechahora = FechaHoy
                                End With
                        End Select

                    End If


                    ' Each quote adds its whole vPrecioTotal, not a per-line figure.
                    pago.importe += presu.vPrecioTotal


                    Dim frm As New modTesoreria.FrmPago(Factura, pago, 0, True, 1)
                    frm.FrmPago_Load(Nothing, Nothing)

                End If
            Next

            Dim vObservacionesOTrasPresupuestos As String
            Dim vSeparadorDePresupuestos As String = vbCrLf
            ' Each quote gives its observations and vehicle on two lines, and quotes are joined by
            ' a line break, e.g. "obs1", "veh1", "obs2", "veh2" on four lines.
            vObservacionesOTrasPresupuestos = String.Join(vSeparadorDePresupuestos, (From p In listaPresupuestoDeClienteDeTramite Select p.observaciones & vbCrLf & p.vVehiculo))

            ' Appended to any observation already on the invoice.
            .observacion += vObservacionesOTrasPresupuestos

        End With

    End Sub

    ''' <summary>
    ''' For credit notes, decides whether the note cancels a rejected electronic credit invoice;
    ''' returns False only when the user cancels, so the caller can stop.
    ''' </summary>
    Public Function TratarNCdeFCE() As Boolean
        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim tipoCbteNCoND As String = ""

            If Factura.tipo_factura = "NOTA DE CREDITO" AndAlso FacturaDeNota.id > 0 Then
                ' The code of the original invoice is passed on, so the check can judge the note
                ' against it.
                tipoCbteNCoND = FacturaDeNota.vFECodigoComprobanteAdic
            End If
            If modEntities.afip_tablas.HacerFacturaCreditoElectronica(Factura, tipoCbteNCoND) Then
                If FacturaDeNota.id > 0 Then
                    Dim tipoComprobante As String = FacturaDeNota.vFECodigoComprobanteAdic
                    Dim esFCE = modEntities.afip_tablas.TipoCbteEsFacturaCredito(tipoComprobante)
                    If esFCE Then
                        ' The default button is Cancel, so pressing Enter does not answer the
                        ' question by accident.
                        Dim result = MessageBox.Show(String.Format("¿La factura asociada {0} fue rechazada en AFIP?", FacturaDeNota.v_PrefijoTipoNro), "Atención", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                        If result = DialogResult.Cancel Then
                            Return False
                        End If
                        ' Yes marks the note as an annulment and No clears that flag.
                        Factura.vFCEAnulacionAdic = (result = DialogResult.Yes)

                    End If


                End If
            End If
        End If
        ' Invoices that are not credit notes, and notes that need no question, always pass.
        Return True
    End Function

End Class
