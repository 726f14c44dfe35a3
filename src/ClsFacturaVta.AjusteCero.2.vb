' Saves and deletes sale invoices together with their lines, payments, cheque movements, ledger
' entries and fiscal batch lines. Every write passes getConn and gettrn, so all of it runs on the
' caller's connection and transaction. It can also add a zero-total adjustment line with a
' matching payment, kept in two lazily created private properties so that QuitarAjusteFacturaCero
' removes exactly what AjustarFacturaCero added. Option Compare Text makes every = and <> on
' strings here case-insensitive, which covers the "VENTA", "INGRESO", "CTA CTE" and "D" checks.
Option Compare Text

Imports System.Windows.Forms
Imports modFiscal
Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Inserts the process first so the invoice can carry its id. It then checks the number,
    ''' inserts the invoice, then the lines, then the payments. The order is required because lines
    ''' and payments copy Factura.id, which exists only after Factura.Insert.
    ''' </summary>
    Public Sub PersistirNotaDebitoCantidad()
        Try
            Dim vListaFacturaLineaPendientes As New List(Of factura_linea)
            Dim vProceso As New proceso(Factura.tipo_factura & " VENTA", "")
            vProceso.fecha_operacion = Factura.fecha
            ' The process row is written before the repeated-number check, so if that check
            ' throws, removing the process row is up to the caller's handling of gettrn.
            vProceso.Insert(getConn, gettrn)
            Factura.proceso_id = vProceso.id

            If Factura.get_nroRepetido Then
                Throw New Exception("Número de Nota de Crèdito repetido")
            End If

            Factura.Insert(getConn, gettrn)

            For Each fl As factura_linea In Factura.lst_FacturaLinea
                With fl
                    .factura_id = Factura.id
                    ' Each line is given the id of the first currency in the enumerated list,
                    ' replacing any value it had; First throws if that list is empty.
                    .moneda_id = modEntities.ClsEnumerados.Instancia.lst_Moneda.First.id
                    With .Cheque_Movimiento
                        ' Only lines whose cheque movement has a cheque_id above zero touch
                        ' cheques; the others go straight to their insert.
                        If .cheque_id > 0 Then
                            ' A rejection date of 1900-01-01 means the cheque is not yet rejected.
                            ' Only then is the current time stamped and the cheque updated, so a
                            ' cheque already marked keeps its first rejection date.
                            If .Cheque.rechazado = CDate("1900-01-01 00:00:00") Then
                                .Cheque.rechazado = modEntities.ClsMain.FechaHora()
                                .Cheque.Update(getConn, gettrn)
                            End If

                            ' The new state depends on the effect of the cheque's last movement at
                            ' the branch. An "INGRESO" effect gets the INGRESO state; any other
                            ' effect gets the NEUTRO state.
                            If .Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then
                                'Vuelve a cartera
                                .movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER", "INGRESO")
                            Else
                                'Pasa a otro proveedor
                                .movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")
                            End If

                            ' The movement takes the session time and branch, and cheque_id is
                            ' copied again from the loaded cheque object.
                            .fechahora = modEntities.ClsVariablesSesion.Instancia.FechaHora
                            .cheque_id = .Cheque.id
                            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                        End If
                    End With
                    ' The line is inserted before its cheque movement so that fl.id exists when
                    ' PersistirMovimientoDeCheque copies it into factura_linea_id.
                    .Insert(getConn, gettrn)
                    If .Cheque_Movimiento.cheque_id > 0 Then PersistirMovimientoDeCheque(fl)
                End With
            Next
            For Each p As pago In Factura.lst_Pago
                With p
                    .factura_id = Factura.id
                    .proceso_id = Factura.proceso_id
                    ' A payment is inserted before its current-account record because that record
                    ' stores the payment's new id. ToLower plus Contains matches "cta cte"
                    ' anywhere in the payment-method name.
                    .Insert(getConn, gettrn)
                    'Si es cuenta corriente
                    If .NombreFormaPago.ToLower.Contains("cta cte") Then
                        .PagoCtaCte.pago_id = .id
                        .PagoCtaCte.Insert(getConn, gettrn)
                    End If
                End With
            Next
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message text.
            Throw New System.Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' fl must already be inserted; the movement takes its ledger entry's id, 0 while it has none.
    ''' </summary>
    Private Sub PersistirMovimientoDeCheque(ByVal fl As factura_linea)
        With fl.Cheque_Movimiento
            .libro_diario_id = .LibroDiario.id
            .factura_linea_id = fl.id
            .Insert(getConn, gettrn)
        End With
    End Sub

    ''' <summary>
    ''' Deletes the invoice and everything that references it, children before parents, inside the
    ''' caller's transaction. The log entry is written first, while the invoice number, date, entity
    ''' name and total can still be read; its key is the invoice id.
    ''' </summary>
    Public Sub EliminarFacturaCantidad()
        With Factura
            Dim vLogDescripcion As String = "ELIMINACION FACTURA " & .nro_factura & ". Fecha: " & .fecha & ". Entidad: " & .Entidad.AyN & ". Importe: $" & .v_TotalFactura
            Dim vLog As New modEntities.log("ELIMINACION FACTURA", "factura", vLogDescripcion)
            vLog.clave = .id
            vLog.Insert(getConn, gettrn)

            Dim vFiscalLoteLinea As modEntities.fiscal_lote_linea

            For Each p As pago In .lst_Pago
                ' Only the cheque movement tied to this payment is deleted here.
                For Each cm As cheque_movimiento In p.ChequeMovimiento.Cheque.lstChequeMovimiento
                    If cm.id = p.ChequeMovimiento.id Then cm.Delete(getConn, gettrn)
                Next
            Next
            ' The ledger entries of the invoice's own process are removed. Then, when anulado is
            ' above zero, that value is used as a process id: the process is loaded, its ledger
            ' entries are deleted, and then the process itself is deleted.
            For Each ld As libro_diario In .Proceso.lst_libro_diario
                ld.Delete(getConn, gettrn)
            Next
            If .anulado > 0 Then
                Dim vProcesoAnulacion = New modEntities.proceso
                vProcesoAnulacion.FillByproceso(.anulado, getConn)
                For Each ldProcesoAnulacion As libro_diario In vProcesoAnulacion.lst_libro_diario
                    ldProcesoAnulacion.Delete(getConn, gettrn)
                Next
                vProcesoAnulacion.Delete(getConn, gettrn)
            End If
            ' The second pass over payments deletes card-voucher movements, then each dependent
            ' record whose id is above zero, and the payment last. Each dependent record goes
            ' before the row it points to.
            For Each p As pago In .lst_Pago
                For Each mc As movimiento_comprobante In p.PagoTarjeta.lst_MovimientoComprobante
                    mc.Delete(getConn, gettrn)
                Next
                If p.PagoTarjeta.id > 0 Then
                    p.PagoTarjeta.Delete(getConn, gettrn)
                End If
                If p.PagoCtaCte.id > 0 Then
                    p.PagoCtaCte.Delete(getConn, gettrn)
                End If
                If p.ChequeMovimiento.id > 0 Then
                    p.ChequeMovimiento.Delete(getConn, gettrn)
                End If
                For Each pl As pago_vale_linea In p.PagoVale.lstPagoValeLinea
                    pl.Delete(getConn, gettrn)
                Next
                If p.PagoVale.id > 0 Then
                    p.PagoVale.Delete(getConn, gettrn)
                End If
                p.Delete(getConn, gettrn)
            Next
            ' The fiscal batch line is loaded by invoice id and its Delete is called whether or
            ' not the load found a row.
            vFiscalLoteLinea = New fiscal_lote_linea
            vFiscalLoteLinea.FillByFactura(.id, getConn)
            vFiscalLoteLinea.Delete(getConn, gettrn)
            ' For each line, the pending-invoice link, the single credit/debit record, every entry
            ' in lst_CredDeb and then the line itself are deleted. The single credit/debit record
            ' is tested with <> 0, whereas the other ids in this method are tested with > 0.
            For Each fLinea As factura_linea In .lst_FacturaLinea
                If fLinea.FacturaPendiente.factura_linea_id > 0 Then
                    fLinea.FacturaPendiente.Delete(getConn, gettrn)
                End If
                If fLinea.CredDeb.factura_linea_id <> 0 Then
                    fLinea.CredDeb.Delete(getConn, gettrn)
                End If
                For Each fPie As cred_deb In fLinea.lst_CredDeb
                    fPie.Delete(getConn, gettrn)
                Next
                fLinea.Delete(getConn, gettrn)
            Next
            ' The invoice goes before its process because the invoice holds proceso_id.
            .Delete(getConn, gettrn)
            .Proceso.Delete(getConn, gettrn)
        End With
    End Sub

    ''' <summary>
    ''' Turns every line into the configured service that moves no stock: producto_id is cleared and
    ''' servicio_id is set.
    ''' </summary>
    Public Sub PasarFacturaAFacturaSinMovimiento()
        Dim vServicio As New modEntities.servicio
        ' The parameter lookup passes 58 as its default value. If no service in the list has the
        ' resulting id, Find returns Nothing and the loop below throws on vServicio.id.
        vServicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = modEntities.parametro.GetValor("SERVICIO PARA FACTURA SIN OE", CStr(58), "ID DEL SERVICIO UTILIZADO PARA HACER FACTURAS SIN OE ES DECIS SIN MOVIMIENTO DE STOCK"))
        For Each fold As factura_linea In Factura.lst_FacturaLinea
            fold.producto_id = 0
            fold.servicio_id = vServicio.id
        Next
    End Sub

    Public Sub CargarGastosAgrupados()
        ' Replaces lstFacturaLinea with the grouped expense lines of the invoice's entity, fetched
        ' with the literal 1000 as an argument.
        Me.lstFacturaLinea = factura_linea.FillListGastoAgrupado(Factura.entidad_id, 1000, getConn)
    End Sub

    Private Property _FacturaLineaAjuste As factura_linea
    ''' <summary>
    ''' The getter always returns an object. Setting the property to Nothing and then reading it
    ''' yields a fresh factura_linea, which AjustarFacturaCero relies on to start from a blank line.
    ''' </summary>
    Private Property FacturaLineaAjuste As factura_linea
        Get
            If _FacturaLineaAjuste Is Nothing Then
                _FacturaLineaAjuste = New factura_linea
            End If
            Return _FacturaLineaAjuste
        End Get
        Set(value As factura_linea)
            _FacturaLineaAjuste = value
        End Set
    End Property
    Private Property _vPagoAjuste As pago
    ''' <summary>
    ''' Works like FacturaLineaAjuste, but for the adjustment payment.
    ''' </summary>
    Private Property vPagoAjuste As pago
        Get
            If _vPagoAjuste Is Nothing Then
                _vPagoAjuste = New pago
            End If
            Return _vPagoAjuste
        End Get
        Set(value As pago)
            _vPagoAjuste = value
        End Set
    End Property

    ''' <summary>
    ''' Sums cantidad * ImporteNeto per fiscal line, rounded to the fiscal decimals, into two
    ''' groups. The first group gets lines with v_PrecioBonificado above zero plus any suntuary net,
    ''' and the second group gets the rest. It returns the gap between the two totals, each rounded
    ''' to 2 decimals, plus the INCREMENTO AJUSTE parameter. For example, 100.00 and 99.50 with an
    ''' increment of 0.01 give 0.50 + 0.01 = 0.51.
    ''' </summary>
    Private Function calcularImporteAjuste() As Decimal
        Dim fiscal As New ClsFiscal
        fiscal.setFactura = Factura

        Dim totalNetoSinAlicuota As Decimal
        Dim totalNetoConAlicuota As Decimal

        For Each detalle In fiscal.lstLineasFactura
            If detalle.v_PrecioBonificado > 0 Then
                totalNetoSinAlicuota += Math.Round(detalle.cantidad * detalle.ImporteNeto, fiscal.cantDecimales)
            Else
                totalNetoConAlicuota += Math.Round(detalle.cantidad * detalle.ImporteNeto, fiscal.cantDecimales)
            End If
        Next

        If Not Factura.v_TotalSuntuarioNeto = 0 Then
            totalNetoSinAlicuota += Math.Round(_Factura.v_TotalSuntuarioNeto, fiscal.cantDecimales)
        End If

        Dim importeAjuste As String = parametro.GetValor("INCREMENTO AJUSTE", "0,01", "Incremento que se agrega para el ajuste en la factura de cero pesos", ClsEnumerados.Acceso.Sistema, "SISTEMA")
        If Not IsNumeric(importeAjuste) Then importeAjuste = 0.1

        ' The first branch includes equality, so the two branches together return the absolute
        ' difference plus the increment. Equal totals of 80.00 and 80.00 return just the
        ' increment, 0.01.
        If Math.Round(totalNetoSinAlicuota, 2) <= Math.Round(totalNetoConAlicuota, 2) Then
            Return (Math.Round(totalNetoConAlicuota, 2) - Math.Round(totalNetoSinAlicuota, 2)) + CDec(importeAjuste)
        ElseIf Math.Round(totalNetoConAlicuota, 2) <= Math.Round(totalNetoSinAlicuota, 2) Then
            Return (Math.Round(totalNetoSinAlicuota, 2) - Math.Round(totalNetoConAlicuota, 2)) + CDec(importeAjuste)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Añade una línea de factura y un pago de ajuste cuando la factura es de importe cero.
    ''' </summary>
    Public Function AjustarFacturaCero(Optional usarInterfazGrafica As Boolean = True) As Boolean
        ' Every line is pointed back at Factura before any total is read below.
        For Each fl As factura_linea In Factura.lst_FacturaLinea
            fl.Factura = Factura
        Next

        With Factura
            Dim precioUnCentavo = modEntities.parametro.GetValor("INCREMENTO AJUSTE", "0,01", "Incremento que se agrega para el ajuste en la factura de cero pesos", ClsEnumerados.Acceso.Sistema, "SISTEMA")
            ' Only a conciliated VENTA invoice whose total is at most the increment, and whose
            ' adjustment is nonzero, is adjusted. Any other invoice returns True unchanged.
            If .conciliado AndAlso .tipo_factura = "VENTA" AndAlso Factura.v_TotalFactura() <= precioUnCentavo AndAlso calcularImporteAjuste() <> 0 Then
                Dim cuentaInformatica = parametro.GetValor("CUENTA AJUSTE FACTURA CERO", "52000011", "Cuenta que permite identificar el concepto para ajuste de facturas de importe cero.")
                If IsNumeric(cuentaInformatica) Then
                    ' The adjustment service is the first cached service with a loaded Cuenta
                    ' whose cuenta_id equals the parameter.
                    Dim servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.Cuenta IsNot Nothing AndAlso x.cuenta_id = cuentaInformatica)
                    If servicio IsNot Nothing Then
                        ' This writes the price onto the shared cached service object. That is why
                        ' the cached list is cleared when the user declines or configuration is
                        ' missing.
                        servicio.importe = calcularImporteAjuste()

                        Dim formaPagoId = parametro.GetValor("FORMA PAGO AJUSTE FACTURA CERO", "1", "Identificador de la forma de pago a utilizar para ajuste de facturas de importe cero.")
                        If IsNumeric(formaPagoId) Then
                            Dim pagoAjuste = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(fp) fp.id = CInt(formaPagoId))
                            If pagoAjuste IsNot Nothing Then
                                ' Without the interface the answer is taken as Yes; with it, the
                                ' preselected button is No.
                                Dim shAjusteFacturaCero = If(usarInterfazGrafica, MessageBox.Show("No se puede hacer una factura por importe cero. ¿Desea que se agregue automáticamente un ajuste por " & servicio.importe & "?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2), DialogResult.Yes)
                                If shAjusteFacturaCero = DialogResult.Yes Then
                                    ' Clearing the property first makes the lazy getter build a
                                    ' new line. The line is kept in the property so
                                    ' QuitarAjusteFacturaCero can find it later.
                                    FacturaLineaAjuste = Nothing
                                    With FacturaLineaAjuste
                                        .Servicio = servicio
                                        .servicio_id = .Servicio.id
                                        .iva = .Servicio.iva
                                        .moneda_id = 1
                                        .precio = servicio.importe
                                        .Factura = Factura
                                        .cantidad = 1
                                        .descripcion = .Servicio.descripcion
                                        Factura.lst_FacturaLinea.Add(FacturaLineaAjuste)
                                    End With

                                    vPagoAjuste = Nothing
                                    With vPagoAjuste
                                        .Forma_pago = pagoAjuste
                                        .forma_pago_id = .Forma_pago.id
                                        .importe = servicio.importe
                                        .Factura = Factura
                                        Factura.lst_Pago.Add(vPagoAjuste)
                                    End With
                                    ' True means an adjustment line and payment were added. The
                                    ' user declining returns False, and any missing configuration
                                    ' reaches the final Return False.
                                    Return True
                                Else
                                    'Por si intentó modificar el precio de los servicios y no agregó el ajuste.
                                    modEntities.ClsEnumerados.Instancia.lstServicio = Nothing
                                    Return False
                                End If
                            Else
                                If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no se encontró la forma de pago para ajuste (" & formaPagoId & ").", "Error")
                            End If
                        Else
                            If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no está configurado el parámetro de forma de pago para ajuste. Consulte con el administrador del sistema.", "Error")
                        End If
                    Else
                        If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no se encontró el concepto de ajuste, para la cuenta " & cuentaInformatica & ".", "Error")
                    End If
                Else
                    If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no está configurado el parámetro de cuenta para ajuste. Consulte con el administrador del sistema.", "Error")
                End If
                ' Every configuration failure passes through here, resetting the cached services
                ' even when no price was changed.
                modEntities.ClsEnumerados.Instancia.lstServicio = Nothing
            Else
                Return True
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' A non-null argument replaces the class's Factura for good. Each checked line needs a rubro
    ''' account whose acobrar and ingreso are both nonzero and both present in Cuentas. The first
    ''' line that fails shows a warning naming its description and returns False. No checked lines,
    ''' or all passing, gives True.
    ''' </summary>
    Public Function VerificarConfiguracionCuentaContable(Optional FactProductos As factura = Nothing) As Boolean
        If FactProductos IsNot Nothing Then Factura = FactProductos
        With Factura
            ' Lines whose EstadoFila is "D" are skipped; the rest are checked when they have a
            ' producto_id or a producto_stk_id.
            For Each fl As factura_linea In .lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso (x.producto_id <> 0 OrElse x.producto_stk_id <> 0))
                If fl.Producto.Rubro.cuenta_id > 0 Then
                    If fl.Producto.Rubro.Cuenta.acobrar = 0 OrElse fl.Producto.Rubro.Cuenta.ingreso = 0 Then
                        MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", fl.descripcion), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    Else
                        If Not ClsEnumerados.Instancia.Cuentas.Exists(Function(c) c.id = fl.Producto.Rubro.Cuenta.acobrar) OrElse Not ClsEnumerados.Instancia.Cuentas.Exists(Function(i) i.id = fl.Producto.Rubro.Cuenta.ingreso) Then
                            MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", fl.descripcion), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    End If
                Else
                    MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", fl.descripcion), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End With
        Return True
    End Function

    Public Sub QuitarAjusteFacturaCero()
        ' Remove takes out the exact objects AjustarFacturaCero added. If none were added, the
        ' getters create new objects that are not in the lists, and Remove finds nothing.
        Factura.lst_FacturaLinea.Remove(FacturaLineaAjuste)
        Factura.lst_Pago.Remove(vPagoAjuste)
        FacturaLineaAjuste = Nothing
        vPagoAjuste = Nothing
    End Sub

    ''' <summary>
    ''' Either returns True or throws with the reason. A cancelled invoice fails at once. Payments
    ''' by card, third-party cheque, e-cheque or voucher go to VerificarDisponibilidadComprobantes.
    ''' A current-account payment with paid installments blocks the change. Each document must still
    ''' be available, and no bank movement may be reconciled.
    ''' </summary>
    Public Function SePuedenModificarPagos(ByVal unaFactura As factura) As Boolean
        If unaFactura.anulado > 0 Then
            Throw New System.Exception("La factura ha sido anulada.")
        Else
            If unaFactura.lst_Pago.Find(Function(x) x.Forma_pago.tipo = "TARJETA" Or x.Forma_pago.tipo = "CHEQUE TERCERO" Or x.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Or x.Forma_pago.tipo = "VALE") IsNot Nothing Then
                VerificarDisponibilidadComprobantes(unaFactura)
            End If
            If unaFactura.lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "CTA CTE") Then
                If unaFactura.v_CantidadCuotasPagadas > 0 Then
                    Throw New System.Exception("La Factura seleccionada tiene cuotas pagadas. NO se puede Modificar Su Forma de Pago")
                End If
            End If

            For Each fp As pago In unaFactura.lst_Pago
                If fp.PagoTarjeta.id > 0 Then
                    If Not fp.PagoTarjeta.v_EnSucursal Then
                        Throw New System.Exception("El cupón " & fp.PagoTarjeta.v_cuponLote & " no se encuentra disponible.")
                    End If
                End If
                If fp.ChequeMovimiento.id > 0 Then
                    Dim cm = fp.ChequeMovimiento.Cheque.vUltimoMovimiento
                    ' The cheque counts as available only if its latest movement is one of this
                    ' invoice's payment movements. For example, if the invoice recorded movement
                    ' 10 and the cheque later got movement 11, this throws.
                    If Not unaFactura.lst_Pago.Exists(Function(x) x.ChequeMovimiento.id = cm.id) Then
                        Throw New System.Exception("El cheque " & fp.ChequeMovimiento.Cheque.nro_cheque & " no se encuentra disponible.")
                    End If
                End If
                If fp.PagoVale.id > 0 Then
                    Dim cm As movimiento_comprobante = fp.PagoVale.vUltimoMovimiento
                    ' The voucher's latest movement must be at the session branch and have effect
                    ' "INGRESO".
                    If Not (cm.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id And cm.Movimiento_estado.efecto = "INGRESO") Then
                        Throw New System.Exception("El vale " & fp.PagoVale.vNroComprobante & " no se encuentra disponible.")
                    End If
                End If
            Next

            If TieneConciliacionBancaria(unaFactura) Then
                Throw New System.Exception("Existen movimientos bancarios que ya fueron conciliados.")
            End If

            Return True
        End If
    End Function

End Class
