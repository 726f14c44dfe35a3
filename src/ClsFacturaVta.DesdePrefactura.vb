' Builds the sale invoice held in Factura from the pre-invoice held in Prefactura. The header is
' copied first. Each pre-invoice line then becomes an invoice line, with its reserved-stock
' deposit, stock product, tax rates and advance-payment (seña) handling worked out. Last, each
' pre-invoice payment is copied with its card, cheque, current-account, bank-account, withholding
' and voucher detail. Option Compare Text makes every string comparison here case-insensitive, so
' "venta" matches "VENTA". The method throws when the reserved-deposit parameter is 0. It returns
' False partway through when a line fails a check, and anything already added to Factura stays
' there.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modStock
Imports modWebServices
Imports modFiscal
Imports System.Math
Imports System.Threading.Thread
Imports Telerik.WinControls.UI
Imports Newtonsoft
Imports modEcom
Imports modTesoreria
Imports modReportes

Partial Public Class ClsFacturaVta
	Inherits modEntities.ClsMain

	''' <summary>
	''' Parameter effects: conciliado overwrites Factura.conciliado only when given, and True forces
	''' taxes to be computed. otraEntidad bills someone other than the pre-invoice client.
	''' modificarPrefact keeps the np_id_auxiliar links and the line's own deposit.
	''' tipoComprobanteSeleccionado zeroes taxes only when it equals "FACTURA", so the default ""
	''' keeps them. Returns True once every line and payment is copied.
	''' </summary>
	Public Function CargarFacturaFromPrefactura(Optional conciliado As Boolean? = Nothing, Optional otraEntidad As entidad = Nothing, Optional modificarPrefact As Boolean = False, Optional tipoComprobanteSeleccionado As String = "") As Boolean
		' The default "0" means an unset parameter fails the check below. CDbl throws if the
		' stored value is not numeric.
		Dim depositoReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, modEntities.ClsEnumerados.Acceso.Ventas, "VENTA")
		If CDbl(depositoReservados) = 0 Then
			Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
		End If

		' If no deposit has that id, an empty deposito is used, and the stock check for VENTA
		' lines runs against it.
		Dim _Deposito As deposito = ClsEnumerados.Instancia.lst_Deposito.Find(Function(x) x.id = CInt(depositoReservados))
		If _Deposito Is Nothing Then _Deposito = New deposito

		With Factura
			.EstadoFila = "N"c
			' np_id_auxiliar links the invoice back to the pre-invoice being modified; the same is
			' done per line below.
			If modificarPrefact Then
				.np_id_auxiliar = Prefactura.id
			End If
			' An empty type becomes VENTA, which is the type that triggers the stock relocation
			' further down.
			If Prefactura.tipo_factura <> "" Then
				.tipo_factura = Prefactura.tipo_factura
			Else
				.tipo_factura = "VENTA"
			End If

			.observacion = Prefactura.observaciones
			If otraEntidad Is Nothing Then
				.Entidad = Prefactura.Entidad
			Else
				.Entidad = otraEntidad
			End If
			.entidad_id = .Entidad.id
			.Prefactura = Prefactura
			.prefactura_id = Prefactura.id
			.Usuario = Prefactura.Usuario
			.usuario_id = Prefactura.usuario_id
			.Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
			.Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
			' When conciliado is Nothing, the invoice keeps whatever conciliado value it already
			' had.
			If conciliado IsNot Nothing Then .conciliado = conciliado
			' The branch comes from the current session, not from the pre-invoice.
			.Sucursal = ClsVariablesSesion.Instancia.Sucursal
			.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
			.ticket_proforma = Prefactura.ticket_proforma
			.adicionales = Prefactura.adicionales
			.json = Prefactura.json
			' When billing another entity, the pre-invoice guarantor ids are not carried over: the
			' list is replaced with an empty one before ConvertJsonToString.
			If otraEntidad IsNot Nothing AndAlso Prefactura.nplstGarantesContratoCtaCte.Any() Then
				.JsonFactura.lstIdGarantesContratoCtaCte = New List(Of Integer)
				.ConvertJsonToString()
			End If
			.vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
			.vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
			CargarPrefacturasPendientes(False)

			For Each _FacturaLineaNP In Prefactura.lst_PrefacturaLinea
				' FacturaDeNota is taken from the first line that references an earlier invoice
				' line; once its id is non-zero, later lines leave it alone.
				If FacturaDeNota.id = 0 AndAlso _FacturaLineaNP.vFacturaLineaDeNota.id > 0 Then FacturaDeNota = _FacturaLineaNP.vFacturaLineaDeNota.Factura
				Dim _FacturaLinea As New factura_linea
				If modificarPrefact Then
					_FacturaLinea.np_id_auxiliar = _FacturaLineaNP.id
				End If

				With _FacturaLinea
					.Factura = Factura
					.adicionales = _FacturaLineaNP.adicionales
					.suntuario = _FacturaLineaNP.suntuario
					.prefactura_linea_id = _FacturaLineaNP.id
					Dim nFacturaLineaId As String = _FacturaLineaNP.getAdicional("factura_linea_id")
					' A numeric factura_linea_id above 0 marks a line returned against an earlier
					' invoice line. If that line is not available for return, False is returned and
					' the payments below are not copied.
					If IsNumeric(nFacturaLineaId) AndAlso CDbl(nFacturaLineaId) > 0 Then
						.CredDeb.factura_linea_id = Val(nFacturaLineaId)
						.CredDeb.observaciones = _FacturaLineaNP.getAdicional("motivo_devolucion")
						If Not LineaDisponibleParaDevolucion(.CredDeb.Factura_linea, False, False, True) Then Return False
					End If

					' On a fresh conversion, v_deposito_id gets the reserved deposit and
					' deposito_id keeps the line's own deposit. When modifying, only the line's
					' deposit is copied.
					If Not modificarPrefact Then
						If _FacturaLineaNP.deposito_id > 0 OrElse _FacturaLineaNP.producto_stk_id > 0 Then
							' This reads the same parameter as the top of the method and applies
							' the same check for every stock or deposit line.
							Dim depositoReservado As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, modEntities.ClsEnumerados.Acceso.Ventas, "VENTA")
							If CDbl(depositoReservado) = 0 Then
								Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
							End If
							.v_deposito_id = CInt(depositoReservado)
							.deposito_id = _FacturaLineaNP.deposito_id
						End If
					Else
						.deposito_id = _FacturaLineaNP.deposito_id
					End If
					.cod_bar = _FacturaLineaNP.cod_bar
					.Producto_stk = _FacturaLineaNP.Producto_stk
					.producto_stk_id = _FacturaLineaNP.producto_stk_id

					' A VENTA stock product not stocked in the reserved deposit is looked up there
					' by CargarProductoEnStock, which also receives the products already on
					' invoice lines. If no product with an id comes back, the user is told and
					' False is returned. NOTA DE CREDITO keeps the original id, and other types
					' keep the id copied above.
					If _FacturaLineaNP.producto_stk_id > 0 Then
						Select Case Factura.tipo_factura
							Case "VENTA"
								If Not .Producto_stk.isStock(_Deposito) Then
									'cargar prodstk en deposito correcto
									.Producto_stk = CargarProductoEnStock(_FacturaLineaNP.Producto_stk,
																			  _Deposito,
																			  (From fl As factura_linea In Factura.lst_FacturaLinea
																			   Select fl.Producto_stk).ToList)
									If Not .Producto_stk Is Nothing AndAlso .Producto_stk.id > 0 Then
										.producto_stk_id = .Producto_stk.id
									Else
										MessageBox.Show("No se encontro " & _FacturaLineaNP.Producto_stk.DescMarc & " Cod:" & _FacturaLineaNP.Producto_stk.cod_bar & " en " & _Deposito.nombre & vbCrLf & "No se podrá facturar hasta que corrija la pre factura", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
										Return False
									End If
								End If
							Case "NOTA DE CREDITO"
								.producto_stk_id = _FacturaLineaNP.producto_stk_id
						End Select
					End If
					.producto_id = _FacturaLineaNP.producto_id
					.servicio_id = _FacturaLineaNP.servicio_id
					.gasto_tipo_id = _FacturaLineaNP.gasto_tipo_id
					.promocion_linea_id = _FacturaLineaNP.promocion_linea_id
					.orden_id = _FacturaLineaNP.orden_id
					.precio = _FacturaLineaNP.precio 'ignorar impuestos y recalcularlos	
					' Currency is always set to pesos, whatever the pre-invoice line held.
					.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
					.cantidad = _FacturaLineaNP.cantidad
					.descripcion = _FacturaLineaNP.descripcion
					.bonificacion = _FacturaLineaNP.bonificacion
					.interes = _FacturaLineaNP.interes
					.cod_bar = _FacturaLineaNP.cod_bar
					.contrato_id = _FacturaLineaNP.contrato_id
					.trabajo_precio_id = _FacturaLineaNP.trabajo_precio_id
					' A numeric cheque_id above 0 links the cheque movement by id and clears the
					' Cheque object.
					Dim nChequeId As String = _FacturaLineaNP.getAdicional("cheque_id")
					If IsNumeric(nChequeId) AndAlso CDbl(nChequeId) > 0 Then
						.Cheque_Movimiento.cheque_id = CInt(nChequeId)
						.Cheque_Movimiento.Cheque = Nothing
					End If
					' IVA precedence: the origin invoice line's rates come first. Next is the
					' company IVA rule with no supplier on the stock product, then the stock
					' product's own IVA, the pre-invoice line's IVA, and the service's IVA. Last,
					' for non-cheque lines only, the product's rule or the default sale IVA
					' parameter. Cheque lines with none of the earlier sources keep their initial
					' iva.
					If conciliado = True OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
						If _FacturaLineaNP.vFacturaLineaOrigen.id > 0 Then
							.iva = _FacturaLineaNP.vFacturaLineaOrigen.iva
							.suntuario = _FacturaLineaNP.vFacturaLineaOrigen.suntuario
						Else
							If .Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA") Then
								.iva = .Producto_stk.ObtenerIVA(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
							ElseIf _FacturaLineaNP.producto_stk_id > 0 AndAlso _FacturaLineaNP.Producto_stk.iva > 0 Then
								.iva = _FacturaLineaNP.Producto_stk.iva
								.suntuario = _FacturaLineaNP.suntuario
							ElseIf _FacturaLineaNP.iva <> 0 Then
								.iva = _FacturaLineaNP.iva
							ElseIf .servicio_id > 0 AndAlso .Servicio.iva > 0 Then
								.iva = .Servicio.iva
							ElseIf .Cheque_Movimiento.cheque_id <= 0 Then
								Dim ivaNro As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
								If .Producto.id > 0 Then
									.iva = .Producto.ObtenerIVA(.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
								ElseIf IsNumeric(ivaNro) Then
									.iva = ivaNro
								End If
							End If
						End If

						' A company-level SUNTUARIO rule overrides any suntuario set above,
						' including the origin line's.
						If .Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO") Then
							.suntuario = .Producto_stk.ObtenerSUNTUARIO(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
						End If
					Else
						' A "FACTURA" voucher that is not reconciled carries no IVA or suntuario.
						.iva = 0D
						.suntuario = 0D
					End If
					' Seña service lines are added only while the advance is still available.
					' Otherwise they are dropped without notice.
					If .servicio_id > 0 And .servicio_id = Me.ServicioSenia.id And Me.EsSeniaUtilizada(_FacturaLinea) Then
						Dim flOrig As factura_linea = _FacturaLineaNP.vFacturaLineaOrigen.Clone
						' Only the clone gets this line's price and bonus, so the origin line is
						' untouched. Example: VENTA with origin price 500 gives False Xor True =
						' True, so the clone takes this line's price. NOTA DE CREDITO with origin
						' price 500 gives True Xor True = False, so 500 stays.
						If (Factura.tipo_factura = "NOTA DE CREDITO") Xor (flOrig.precio > 0) Then
							flOrig.precio = _FacturaLinea.precio
							flOrig.bonificacion = _FacturaLinea.bonificacion
						End If

						If Not Me.EsSeniaNoDisponible(flOrig, False, flOrig.Factura.sucursal_id) Then
							' When the payment that used the advance is found, the line takes that
							' payment's ledger entry and its invoice as Factura. It is still added
							' to this invoice's lists below.
							Dim pagoSenia As factura_linea = Me.getLineaSeniaUsada(_FacturaLineaNP)
							If Not pagoSenia Is Nothing AndAlso pagoSenia.id > 0 Then
								_FacturaLinea.v_LibroDiario = pagoSenia.v_LibroDiario
								_FacturaLinea.Factura = pagoSenia.Factura
							End If
							' A reconciled invoice consuming an advance from an unreconciled
							' invoice records it as a payment, built by NotaCreditoDeAnticipo from
							' the line with a positive price, instead of as an invoice line.
							If Factura.conciliado And Not pagoSenia Is Nothing AndAlso Not pagoSenia.Factura.conciliado Then
								If .precio < 0 Then .precio *= -1
								Factura.lst_Pago.Add(NotaCreditoDeAnticipo(_FacturaLinea))
							Else
								Factura.lst_FacturaLinea.Add(_FacturaLinea)
							End If
						End If
					Else

						' Debit notes and non-return credit notes take every line. Other types
						' take a line only when EsSeniaNoDisponible reports its origin line as
						' available.
						If Factura.tipo_factura = "NOTA DE DEBITO" OrElse (Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not Factura.vEsDevolucion) Then
							.Factura.lst_FacturaLinea.Add(_FacturaLinea)
						ElseIf Not Me.EsSeniaNoDisponible(_FacturaLineaNP.vFacturaLineaOrigen, False, 0) Then
							.Factura.lst_FacturaLinea.Add(_FacturaLinea)
						End If
					End If

					' The line is already in the list, but the list holds this same object, so the
					' change reaches it. Convert.ToInt32 rounds half to even: 2.5 becomes 2 and
					' 3.5 becomes 4.
					If modEntities.cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then .cantidad = Convert.ToInt32(.cantidad)
				End With
			Next
		End With

		With Factura
			' Each pre-invoice payment becomes a new pago. A detail record is copied only when its
			' pre-payment counterpart has an id above 0. For withholdings the test is
			' retencion_id, and for vouchers it is entidad_id.
			For Each _PrefacturaPago In Prefactura.lst_PrefacturaPago
				Dim _PagoNuevo As New modEntities.pago
				_PagoNuevo.importe = _PrefacturaPago.importe
				_PagoNuevo.forma_pago_id = _PrefacturaPago.forma_pago_id
				_PagoNuevo.deposito = _PrefacturaPago.deposito
				_PagoNuevo.recargo = _PrefacturaPago.recargo
				_PagoNuevo.anulado = _PrefacturaPago.anulado
				_PagoNuevo.vuelto = _PrefacturaPago.vuelto
				_PagoNuevo.Factura = Factura
				_PagoNuevo.recargo = _PrefacturaPago.recargo
				.lst_Pago.Add(_PagoNuevo)
				If _PrefacturaPago.PrePagoTarjeta.id > 0 Then
					With _PagoNuevo.PagoTarjeta
						.cuotas = _PrefacturaPago.PrePagoTarjeta.cuotas
						.cupon = _PrefacturaPago.PrePagoTarjeta.cupon
						.lote = _PrefacturaPago.PrePagoTarjeta.lote
						.fecha = _PrefacturaPago.PrePagoTarjeta.fecha
						.vencimiento = _PrefacturaPago.PrePagoTarjeta.vencimiento
						.controlado = _PrefacturaPago.PrePagoTarjeta.controlado
						.porcentaje_comercio = _PrefacturaPago.PrePagoTarjeta.porcentaje_comercio
						.porcentaje_banco = _PrefacturaPago.PrePagoTarjeta.porcentaje_banco
						.porcentaje_tarjeta = _PrefacturaPago.PrePagoTarjeta.porcentaje_tarjeta
						.tope_cliente = _PrefacturaPago.PrePagoTarjeta.tope_cliente
						.lote_id = _PrefacturaPago.PrePagoTarjeta.lote_id
						.tarjeta_cobro_id = _PrefacturaPago.PrePagoTarjeta.tarjeta_cobro_id
						.tarjeta_banco_id = _PrefacturaPago.PrePagoTarjeta.tarjeta_banco_id
						.tarjeta_promocion_id = _PrefacturaPago.PrePagoTarjeta.tarjeta_promocion_id
						.adicionales = _PrefacturaPago.PrePagoTarjeta.adicionales
						.Pago = _PagoNuevo
					End With
				End If
				If _PrefacturaPago.PreCheque.id > 0 Then
					' Only the cheque's own data is copied. The movement linking it to the payment
					' is not set from the pre-payment.
					With _PagoNuevo.ChequeMovimiento.Cheque
						.importe = _PrefacturaPago.PreCheque.importe
						.banco = _PrefacturaPago.PreCheque.banco
						.fecha_emision = _PrefacturaPago.PreCheque.fecha_emision
						.nro_cheque = _PrefacturaPago.PreCheque.nro_cheque
						.pertenece = _PrefacturaPago.PreCheque.pertenece
						.vencimiento = _PrefacturaPago.PreCheque.vencimiento
					End With
				End If
				If _PrefacturaPago.PrepagoCtacte.id > 0 Then
					' pago_id takes the pre-invoice payment's id, while Pago points to the new
					' payment object.
					With _PagoNuevo.PagoCtaCte
						.cuotas = _PrefacturaPago.PrepagoCtacte.cuotas
						.vencimiento = _PrefacturaPago.PrepagoCtacte.vencimiento
						.pago_id = _PrefacturaPago.id
						.Pago = _PagoNuevo
					End With
				End If
				If _PrefacturaPago.PrepagoCuenta.id > 0 Then
					With _PagoNuevo.PagoCuenta
						.banco_sucursal_cuenta_id = _PrefacturaPago.PrepagoCuenta.banco_sucursal_cuenta_id
						.fechahora = _PrefacturaPago.PrepagoCuenta.fechahora
						.nro_referencia = _PrefacturaPago.PrepagoCuenta.nro_referencia
						.pago_id = _PrefacturaPago.id
						.Pago = _PagoNuevo
					End With
				End If
				If _PrefacturaPago.PrepagoRetencion.retencion_id > 0 Then
					With _PagoNuevo.PagoRetencion
						.fecha = _PrefacturaPago.PrepagoRetencion.fecha
						.importe_neto = _PrefacturaPago.PrepagoRetencion.importe_neto
						.importe_retenido = _PrefacturaPago.PrepagoRetencion.importe_retenido
						.nro_retencion = _PrefacturaPago.PrepagoRetencion.nro_retencion
						.retencion_id = _PrefacturaPago.PrepagoRetencion.retencion_id
						.pago_id = _PrefacturaPago.id
						.Pago = _PagoNuevo
					End With
				End If
				If _PrefacturaPago.PrepagoVale.entidad_id > 0 Then
					With _PagoNuevo.PagoVale
						.cuotas = _PrefacturaPago.PrepagoVale.cuotas
						.entidad_id = _PrefacturaPago.PrepagoVale.entidad_id
						.pago_id = _PrefacturaPago.id
						.Pago = _PagoNuevo
						' Each voucher instalment is copied and linked both ways: added to the new
						' PagoVale list and pointed back at it through Pago_vale.
						For Each _PrepagoValeLinea In _PrefacturaPago.PrepagoVale.lstPrepagoValeLinea
							Dim nPagoValeLinea As New pago_vale_linea
							nPagoValeLinea.cobrado = _PrepagoValeLinea.cobrado
							nPagoValeLinea.cuota = _PrepagoValeLinea.cuota
							nPagoValeLinea.importe = _PrepagoValeLinea.importe
							nPagoValeLinea.nro_comprobante = _PrepagoValeLinea.nro_comprobante
							nPagoValeLinea.vencimiento = _PrepagoValeLinea.vencimiento
							nPagoValeLinea.pago_vale_id = _PrefacturaPago.PrepagoVale.id
							With nPagoValeLinea
								_PagoNuevo.PagoVale.lstPagoValeLinea.Add(nPagoValeLinea)
								.Pago_vale = _PagoNuevo.PagoVale
							End With
						Next
					End With
				End If
			Next
		End With

		' Reached only when no line check returned False earlier.
		Return True
	End Function

End Class
