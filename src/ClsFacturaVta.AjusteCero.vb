' Extends the sale-invoice class with routines that write a debit note with its cheque movements
' and payments, delete an invoice with everything hanging from it, turn lines into a no-stock
' service, load grouped expenses, and add or remove an automatic adjustment for sale invoices
' whose total does not exceed a configured increment. Database work runs on getConn and gettrn,
' and parents are inserted before children and deleted after them so that ids exist when
' referenced. AjustarFacturaCero fills FacturaLineaAjuste and vPagoAjuste and appends them to the
' invoice's lists, and QuitarAjusteFacturaCero removes those same instances, so removal is only
' meaningful after an adjustment on the same invoice. Option Compare Text makes every string
' comparison with = or <> here case-insensitive.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modTarjeta
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "PROPIEDADES"

#Region "AJUSTE DE FACTURAS CERO"
    ''' <summary>
    ''' Backing store for the adjustment line; read it only through FacturaLineaAjuste.
    ''' </summary>
    Private Property _FacturaLineaAjuste As factura_linea
    ''' <summary>
    ''' The getter never returns Nothing: assigning Nothing and then reading yields a fresh
    ''' factura_linea, which is how AjustarFacturaCero starts a new adjustment line.
    ''' </summary>
    Private Property FacturaLineaAjuste As factura_linea
        Get
            If _FacturaLineaAjuste Is Nothing Then _FacturaLineaAjuste = New factura_linea
            Return _FacturaLineaAjuste
        End Get
        Set(value As factura_linea)
            _FacturaLineaAjuste = value
        End Set
    End Property

    ''' <summary>
    ''' Backing store for the adjustment payment; read it only through vPagoAjuste.
    ''' </summary>
    Private Property _vPagoAjuste As pago
    ''' <summary>
    ''' Same lazy creation as FacturaLineaAjuste, so setting Nothing and reading gives a new pago.
    ''' </summary>
    Private Property vPagoAjuste As pago
        Get
            If _vPagoAjuste Is Nothing Then _vPagoAjuste = New pago
            Return _vPagoAjuste
        End Get
        Set(value As pago)
            _vPagoAjuste = value
        End Set
    End Property
#End Region

#End Region

#Region "METODOS"
    ''' <summary>
    ''' Writes in dependency order: process, invoice, each line followed by its cheque movement,
    ''' then each payment followed by its current-account record; every step uses the same
    ''' transaction, so a failure part way leaves the rollback decision to the caller.
    ''' </summary>
    Public Sub PersistirNotaDebitoCantidad()

        Try

            Dim LstCredDeb As New List(Of cred_deb)
            Dim ProcesoVenta As proceso
            Dim ChequeMovimiento As cheque_movimiento

            ' The process type is the invoice type plus " VENTA", e.g. tipo_factura "X" gives "X
            ' VENTA".
            ProcesoVenta = New proceso(String.Concat(Factura.tipo_factura, " VENTA"))
            ProcesoVenta.fecha_operacion = Factura.fecha

            ' 3- Insertamos el Proceso
            ProcesoVenta.Insert(getConn, gettrn)

            ' The id is read after Insert, linking the invoice to the process just stored.
            Factura.proceso_id = ProcesoVenta.id

            ' A repeated number throws before the invoice row is written, although the process has
            ' already been inserted in the transaction.
            If Factura.get_nroRepetido(0) Then Throw New Exception("Número de Nota de Crèdito repetido")

            ' 4-Insertamos la Entrada
            Factura.Insert(getConn, gettrn)

            For Each linea As factura_linea In Factura.lst_FacturaLinea
                linea.factura_id = Factura.id
                ' Every line gets the first currency of the enumerated list, regardless of what it
                ' held before.
                linea.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id

                ChequeMovimiento = linea.Cheque_Movimiento
                ' Only lines carrying a cheque touch cheque state.
                If ChequeMovimiento.cheque_id > 0 Then
                    ' A rejection date of 1900-01-01 is treated as not yet rejected, so the date
                    ' is stamped only once and an earlier rejection date is kept.
                    If ChequeMovimiento.Cheque.rechazado = CDate("1900-01-01 00:00:00") Then
                        ChequeMovimiento.Cheque.rechazado = ClsMain.FechaHora
                        ChequeMovimiento.Cheque.Update(getConn, gettrn)
                    End If

                    ' If the cheque's last movement at the branch was an ingress, it stays in
                    ' portfolio pending return; otherwise it is marked as rejected at the
                    ' provider, with neutral effect.
                    If ChequeMovimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then
                        ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER", "INGRESO")
                    Else
                        ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")
                    End If

                    ChequeMovimiento.fechahora = ClsVariablesSesion.Instancia.FechaHora
                    ChequeMovimiento.cheque_id = ChequeMovimiento.Cheque.id
                    ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                End If
                ' Only the local reference is cleared; the movement stays attached to the line and
                ' is inserted below.
                ChequeMovimiento = Nothing

                ' The line must be inserted first because PersistirMovimientoDeCheque copies the
                ' line's id into the movement.
                linea.Insert(getConn, gettrn)
                If linea.Cheque_Movimiento.cheque_id > 0 Then PersistirMovimientoDeCheque(linea)
            Next

            For Each p As pago In Factura.lst_Pago
                p.factura_id = Factura.id
                p.proceso_id = Factura.proceso_id
                p.Insert(getConn, gettrn)
                ' Contains is not affected by Option Compare, hence the explicit ToLower; any
                ' payment whose form name contains "cta cte" also gets a current-account record
                ' keyed by the payment id just assigned.
                If p.NombreFormaPago.ToLower.Contains("cta cte") Then
                    p.PagoCtaCte.pago_id = p.id
                    p.PagoCtaCte.Insert(getConn, gettrn)
                End If
            Next
        Catch ex As Exception
            ' Only the message is carried over, so callers receive a plain Exception without the
            ' original type.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Expects fl already inserted; links the movement to its journal entry and to the line before
    ''' writing it.
    ''' </summary>
    Private Sub PersistirMovimientoDeCheque(fl As factura_linea)
        With fl.Cheque_Movimiento
            .libro_diario_id = .LibroDiario.id
            .factura_linea_id = fl.id
            .Insert(getConn, gettrn)
        End With
    End Sub

    ''' <summary>
    ''' Elimina completamente una Factura y todo lo asociado a la misma como Pagos, Movimientos de Cheques, Cupones de Tarjeta, etc.
    ''' </summary>
    ''' <remarks>
    ''' Inserta una Entrada de Log con la información de la Factura eliminada
    ''' </remarks>
    Public Sub EliminarFacturaCantidad()

        ' The log text is built from the invoice before any delete runs and is inserted in the
        ' same transaction as the deletes.
        Dim fac As modEntities.factura = Factura
        Dim msj As String = "ELIMINACION FACTURA " & fac.nro_factura & ". Fecha: " & fac.fecha & ". Entidad: " & fac.Entidad.AyN & ". Importe: $" & fac.v_TotalFactura
        Dim unLog As New log("ELIMINACION FACTURA", "factura", msj)
        unLog.clave = fac.id
        unLog.Insert(getConn, gettrn)

        'Cheques
        For Each p As modEntities.pago In fac.lst_Pago
            ' Only the cheque movement tied to this payment is deleted here.
            For Each cm As modEntities.cheque_movimiento In p.ChequeMovimiento.Cheque.lstChequeMovimiento
                ' Only the movement whose id matches the payment's is deleted; the rest of the
                ' cheque's history stays.
                If cm.id = p.ChequeMovimiento.id Then cm.Delete(getConn, gettrn)
            Next
        Next

        'Proceso y libro diario
        For Each ld As modEntities.libro_diario In fac.Proceso.lst_libro_diario
            ' Journal entries of the invoice's process go first; the process itself is deleted at
            ' the very end, after the invoice that references it.
            ld.Delete(getConn, gettrn)
        Next
        ' A positive anulado is used as the id of the cancellation process, which is loaded and
        ' removed together with its journal entries.
        If fac.anulado > 0 Then
            'Anulación y libros asociados
            Dim el_proceso As New modEntities.proceso()
            el_proceso.FillByproceso(fac.anulado, getConn)
            For Each ld As modEntities.libro_diario In el_proceso.lst_libro_diario
                ld.Delete(getConn, gettrn)
            Next
            el_proceso.Delete(getConn, gettrn)
        End If

        'Pagos
        For Each p As modEntities.pago In fac.lst_Pago
            'Movimientos Tarjeta
            For Each mc As modEntities.movimiento_comprobante In p.PagoTarjeta.lst_MovimientoComprobante
                ' Card vouchers are removed before the coupon they belong to.
                mc.Delete(getConn, gettrn)
            Next

            'Cupones de Tarjeta
            If p.PagoTarjeta.id > 0 Then p.PagoTarjeta.Delete(getConn, gettrn)

            'Cta Cte
            If p.PagoCtaCte.id > 0 Then p.PagoCtaCte.Delete(getConn, gettrn)

            'Cheques
            If p.ChequeMovimiento.id > 0 Then p.ChequeMovimiento.Delete(getConn, gettrn)

            'Vales
            For Each pvl As modEntities.pago_vale_linea In p.PagoVale.lstPagoValeLinea
                ' Voucher lines are removed before their vale, and the payment itself only after
                ' all its dependents.
                pvl.Delete(getConn, gettrn)
            Next
            If p.PagoVale.id > 0 Then p.PagoVale.Delete(getConn, gettrn)

            'Pago
            p.Delete(getConn, gettrn)
        Next

        'Facturas Pendientes
        Dim flote As New modEntities.fiscal_lote_linea
        ' The pending fiscal lot line is looked up by invoice id and then deleted.
        flote.FillByFactura(fac.id, getConn)
        flote.Delete(getConn, gettrn)

        'Líneas de la factura
        For Each linea As modEntities.factura_linea In fac.lst_FacturaLinea
            ' Each dependent of a line (pending record, its own debit/credit, listed
            ' debits/credits) is removed before the line itself.
            If linea.FacturaPendiente.factura_linea_id > 0 Then linea.FacturaPendiente.Delete(getConn, gettrn)
            If linea.CredDeb.factura_linea_id <> 0 Then linea.CredDeb.Delete(getConn, gettrn)
            For Each cd As modEntities.cred_deb In linea.lst_CredDeb
                cd.Delete(getConn, gettrn)
            Next
            linea.Delete(getConn, gettrn)
        Next


        'Factura
        fac.Delete(getConn, gettrn)

        'Proceso
        fac.Proceso.Delete(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Convierte las líneas de la factura en líneas del servicio configurado para facturas sin movimiento de stock.
    ''' </summary>
    Public Sub PasarFacturaAFacturaSinMovimiento()

        ' The service id comes from a parameter with default 58; it must exist in lstServicio,
        ' otherwise s is Nothing and the first line raises an exception at s.id.
        Dim s As New modEntities.servicio
        s = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = parametro.GetValor("SERVICIO PARA FACTURA SIN OE", 58, "ID DEL SERVICIO UTILIZADO PARA HACER FACTURAS SIN OE ES DECIS SIN MOVIMIENTO DE STOCK"))

        For Each linea As modEntities.factura_linea In Factura.lst_FacturaLinea

            ' Clearing producto_id leaves the line tied only to the service, so no product is
            ' referenced.
            linea.producto_id = 0
            linea.servicio_id = s.id

        Next

    End Sub

    ''' <summary>
    ''' Carga las líneas de gastos agrupados de la entidad de la factura.
    ''' </summary>
    Public Sub CargarGastosAgrupados()

        ' Replaces the class-level lstFacturaLinea, not Factura.lst_FacturaLinea, with the grouped
        ' expenses of the invoice's entity.
        lstFacturaLinea = factura_linea.FillListGastoAgrupado(Factura.entidad_id, 1000, getConn)

    End Sub

    ''' <summary>
    ''' Splits the fiscal lines into discounted (v_PrecioBonificado &gt; 0) and regular, rounding
    ''' each quantity times net amount to the fiscal decimals, adds the luxury net total to the
    ''' discounted side, and returns the absolute difference of both sums rounded to 2 plus the
    ''' increment; e.g. discounted 100.00, regular 99.95, increment 0,01 gives 0.06.
    ''' </summary>
    Private Function calcularImporteAjuste() As Decimal
        Dim importeBonificado As Decimal
        Dim importeRegular As Decimal
        Dim oFiscal As New modFiscal.ClsFiscal
        oFiscal.setFactura = Factura

        For Each linea In oFiscal.lstLineasFactura
            If linea.v_PrecioBonificado > 0 Then
                importeBonificado += Math.Round(linea.cantidad * linea.ImporteNeto, oFiscal.cantDecimales)

            Else
                importeRegular += Math.Round(linea.cantidad * linea.ImporteNeto, oFiscal.cantDecimales)

            End If
        Next

        If Factura.v_TotalSuntuarioNeto <> 0 Then importeBonificado += Math.Round(_Factura.v_TotalSuntuarioNeto, oFiscal.cantDecimales)

        Dim incremento As String = parametro.GetValor("INCREMENTO AJUSTE", "0,01", "Incremento que se agrega para el ajuste en la factura de cero pesos", ClsEnumerados.Acceso.Administrador, "SISTEMA")
        ' A non-numeric parameter falls back to 0.1; the stored default uses a comma decimal
        ' separator, so IsNumeric and CDec read it according to the current culture.
        If Not IsNumeric(incremento) Then incremento = 0.1

        ' Both branches return the absolute difference, so the result is zero only when difference
        ' plus increment cancel out.
        If Math.Round(importeBonificado, 2) <= Math.Round(importeRegular, 2) Then 'Al revés.
            Return Math.Round(importeRegular, 2) - Math.Round(importeBonificado, 2) + CDec(incremento)
        ElseIf Math.Round(importeRegular, 2) <= Math.Round(importeBonificado, 2) Then
            Return Math.Round(importeBonificado, 2) - Math.Round(importeRegular, 2) + CDec(incremento)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Devuelve si se cumplieron las condiciones para que se creara el ajuste o no. 
    ''' </summary>
    ''' <param name="usarInterfazGrafica">Indica si debe mostrar o no las ventanas de confirmación o error.</param>
    ''' <returns>Boolean</returns>
    Public Function AjustarFacturaCero(Optional usarInterfazGrafica As Boolean = True) As Boolean

        'Esto corrige un bug de .NET que no puede seguir guardando el valor viejo.
        For Each linea As factura_linea In Factura.lst_FacturaLinea
            linea.Factura = Factura
        Next

        With Factura

            'Verificamos si se integró la factura y la cantidad de decimales
            Dim incremento As String = parametro.GetValor("INCREMENTO AJUSTE", "0,01", "Incremento que se agrega para el ajuste en la factura de cero pesos", ClsEnumerados.Acceso.Administrador, "SISTEMA")
            ' Applies only to reconciled invoices of type VENTA whose total is at or below the
            ' increment; with the default 0,01 a total of 0.00 enters, 5.00 does not and returns
            ' True at once.
            If .conciliado AndAlso .tipo_factura = "VENTA" AndAlso Factura.v_TotalFactura <= incremento Then
                'No se pueden hacer facturas de cero pesos, salvo que se intenten subir 10 centavos la cuotaFinal o que el usuario lo decida manualmente.

                If calcularImporteAjuste() <> 0 Then

                    ' The anonymous type scopes the configured account; the matching service is
                    ' searched by cuenta_id.
                    With New With {.cuentaAjuste = parametro.GetValor("CUENTA AJUSTE FACTURA CERO", "52000011", "Cuenta que permite identificar el concepto para ajuste de facturas de importe cero.")}
                        If IsNumeric(.cuentaAjuste) Then
                            Dim elServicio As modEntities.servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.cuenta_id = .cuentaAjuste)
                            If Not elServicio Is Nothing Then
                                ' elServicio is an element of the shared lstServicio, so its
                                ' importe changes there too; every exit of this branch sets that
                                ' list to Nothing.
                                elServicio.importe = calcularImporteAjuste()
                                With New With {.formaPago = parametro.GetValor("FORMA PAGO AJUSTE FACTURA CERO", "1", "Identificador de la forma de pago a utilizar para ajuste de facturas de importe cero.")}
                                    If IsNumeric(.formaPago) Then
                                        Dim formaPagoAjuste As modEntities.forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = .formaPago)
                                        If Not formaPagoAjuste Is Nothing Then

                                            'Vamos a preguntar si se agrega el ajuste, o sale directo el error
                                            Dim resultadoPregunta As DialogResult = DialogResult.Yes
                                            ' The dialog defaults to No; without UI
                                            ' resultadoPregunta stays Yes, so the adjustment is
                                            ' added silently.
                                            If usarInterfazGrafica Then resultadoPregunta = MessageBox.Show("No se puede hacer una factura por importe cero. ¿Desea que se agregue automáticamente un ajuste por " & elServicio.importe & "?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)

                                            'Agregamos el ajuste y el pago
                                            If resultadoPregunta = DialogResult.Yes Then

                                                ' Clearing first makes the lazy getter build a new
                                                ' line: one unit priced at the adjustment amount, in
                                                ' pesos, with the service's VAT and description.
                                                FacturaLineaAjuste = Nothing
                                                With FacturaLineaAjuste
                                                    .Servicio = elServicio
                                                    .servicio_id = .Servicio.id
                                                    .iva = .Servicio.iva
                                                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                                                    .precio = elServicio.importe
                                                    .Factura = Factura
                                                    .cantidad = Decimal.One
                                                    .descripcion = .Servicio.descripcion
                                                    Factura.lst_FacturaLinea.Add(FacturaLineaAjuste)
                                                End With

                                                ' A matching payment for the same amount is added,
                                                ' so the added charge is also recorded as paid.
                                                vPagoAjuste = Nothing
                                                With vPagoAjuste
                                                    .Forma_pago = formaPagoAjuste
                                                    .forma_pago_id = .Forma_pago.id
                                                    .importe = elServicio.importe
                                                    .Factura = Factura
                                                    Factura.lst_Pago.Add(vPagoAjuste)
                                                End With

                                                ClsEnumerados.Instancia.lstServicio = Nothing
                                                ' True means the adjustment line and payment were
                                                ' appended to the invoice.
                                                Return True

                                            Else
                                                ClsEnumerados.Instancia.lstServicio = Nothing
                                                ' False here means the user declined the adjustment.
                                                Return False
                                            End If

                                        Else
                                            ' Configuration errors only show a message when UI is
                                            ' allowed and then fall through to return False.
                                            If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no se encontró la forma de pago para ajuste (" & .formaPago & ").", "Error")
                                        End If
                                    Else
                                        If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no está configurado el parámetro de forma de pago para ajuste. Consulte con el administrador del sistema.", "Error")
                                    End If
                                End With
                            Else
                                If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no se encontró el concepto de ajuste, para la cuenta " & .cuentaAjuste & ".", "Error")
                            End If
                        Else
                            If usarInterfazGrafica Then MessageBox.Show("No se puede hacer una factura por importe cero, y no está configurado el parámetro de cuenta para ajuste. Consulte con el administrador del sistema.", "Error")
                        End If
                    End With

                Else
                    ' A zero adjustment amount lets the invoice pass unchanged.
                    Return True
                End If
            Else
                Return True
            End If
            ClsEnumerados.Instancia.lstServicio = Nothing
        End With
        'Si tira false, es porque hubo algún error o no se confirmó la integración del ajuste por monto cero.
        Return False
    End Function

    ''' <summary>
    ''' Verifica si los productos/servicios de la factura tienen configurada una cuenta contable dentro de su rubro. 
    ''' </summary>
    Public Function VerificarConfiguracionCuentaContable(Optional FactProductos As factura = Nothing) As Boolean

        ' A passed invoice replaces Factura for the rest of the object's life, not just this call.
        If FactProductos IsNot Nothing Then Factura = FactProductos

        With Factura

            ' Only lines not marked "D" that have a product or stock product id are checked.
            For Each FacturaLinea As factura_linea In .lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso (x.producto_id <> 0 OrElse x.producto_stk_id <> 0))
                With FacturaLinea
                    ' A line passes only if its category has an account, that account has both a
                    ' receivable and an income account set, and both ids exist in Cuentas; the
                    ' first failing line shows a warning with its description and returns False.
                    If .Producto.Rubro.cuenta_id > 0 Then
                        If .Producto.Rubro.Cuenta.acobrar = 0 OrElse .Producto.Rubro.Cuenta.ingreso = 0 Then
                            MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", .descripcion),
                                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                        If Not ClsEnumerados.Instancia.Cuentas.Exists(Function(c) c.id = .Producto.Rubro.Cuenta.acobrar) OrElse Not ClsEnumerados.Instancia.Cuentas.Exists(Function(c) c.id = .Producto.Rubro.Cuenta.ingreso) Then
                            MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", .descripcion),
                                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    Else
                        MessageBox.Show(String.Format("Existen líneas de productos sin una cuenta contable configurada. Verificar en {0}", .descripcion),
                                        "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                End With
            Next

        End With

        Return True

    End Function

    ''' <summary>
    ''' Quita el ajuste de facturación por monto cero.
    ''' </summary>
    Public Sub QuitarAjusteFacturaCero()

        ' List.Remove compares references and does nothing when the item is absent, so calling
        ' this without a prior adjustment only removes freshly created objects that were never
        ' added.
        Factura.lst_FacturaLinea.Remove(FacturaLineaAjuste)
        Factura.lst_Pago.Remove(vPagoAjuste)

        ' Resetting lets the next AjustarFacturaCero start from new instances.
        FacturaLineaAjuste = Nothing
        vPagoAjuste = Nothing

    End Sub

    ''' <summary>
    ''' Verifica que se cumplan las condiciones necesarias para poder modificar los valores de un pago. Básicamente, si todos los datos de las cupones, vales o cheques estan disponibles, se puede modificar.
    ''' </summary>
    ''' <remarks>Permite o no realizar la modificación</remarks>
    Public Function SePuedenModificarPagos(ByVal unaFactura As modEntities.factura) As Boolean


        ' Every failed condition throws with a user-facing message; the function itself only ever
        ' returns True.
        With unaFactura
            If .anulado > 0 Then Throw New Exception("La factura ha sido anulada.")

            ' Voucher availability is checked when any payment is by card, third-party cheque,
            ' electronic third-party cheque or vale.
            If .lst_Pago.Find(Function(x) x.Forma_pago.tipo = "TARJETA" Or x.Forma_pago.tipo = "CHEQUE TERCERO" Or x.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Or x.Forma_pago.tipo = "VALE") IsNot Nothing Then _
                VerificarDisponibilidadComprobantes(unaFactura)
            ' Payments on current account cannot be changed once any installment is paid.
            If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "CTA CTE") AndAlso
                .v_CantidadCuotasPagadas > 0 Then Throw New Exception("La Factura seleccionada tiene cuotas pagadas. NO se puede Modificar Su Forma de Pago")

            For Each unPago In .lst_Pago
                ' A card coupon must still be at the branch.
                If unPago.PagoTarjeta.id > 0 AndAlso Not unPago.PagoTarjeta.v_EnSucursal Then Throw New Exception("El cupón " & unPago.PagoTarjeta.v_cuponLote & " no se encuentra disponible.")
                If unPago.ChequeMovimiento.id > 0 Then
                    Dim ub = unPago.ChequeMovimiento.Cheque.vUltimoMovimiento
                    ' The cheque's last movement must be at the session's branch with an ingress
                    ' effect.
                    If Not .lst_Pago.Exists(Function(x) ub.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id AndAlso
                        ub.Movimiento_estado.efecto = "INGRESO") Then Throw New Exception("El cheque " & unPago.ChequeMovimiento.Cheque.nro_cheque & " no se encuentra disponible.")
                End If
                If unPago.PagoVale.id > 0 Then
                    With unPago.PagoVale.vUltimoMovimiento
                        ' A vale follows the same rule: last movement at the session's branch with
                        ' ingress effect.
                        If Not (.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id And
                                .Movimiento_estado.efecto = "INGRESO") Then
                            Throw New Exception("El vale " & unPago.PagoVale.vNroComprobante & " no se encuentra disponible.")
                        End If
                    End With
                End If
            Next

        End With

        ' Bank reconciliation is checked last, after all per-payment checks.
        If TieneConciliacionBancaria(unaFactura) Then Throw New Exception("Existen movimientos bancarios que ya fueron conciliados.")

        Return True


    End Function

#End Region

End Class
