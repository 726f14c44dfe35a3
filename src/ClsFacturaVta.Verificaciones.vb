' Validation and persistence helpers for a sales invoice. The Boolean checks gate price updates,
' tax edits, VAT-period edits and reconciliation status. PersistirFacturaSoloPagos rewrites only
' the payments: it reloads the stored invoice, validates it, deletes its old payments and their
' dependents, applies line changes, persists the new payments, logs both sets, reloads and
' re-posts. Every write uses the shared Factura property with getConn and gettrn, so callers need
' an open transaction. Option Compare Text makes the string comparisons here, such as "CTA CTE"
' and "NOTA DE CREDITO", case-insensitive.
Option Compare Text

Imports modEntities
Imports modTarjeta
Imports modTesoreria
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Methods"

    ''' <summary>
    ''' Checks run in order and stop at the first failure, whose message is returned in resp. So a
    ''' conciliated credit note reports the conciliation message, not the credit-note one.
    ''' </summary>
    Public Function sePuedeActualizarPrecios(f As factura, Optional ByRef resp As String = "") As Boolean
        If f.conciliado Then
            resp = "No se puede actualizar precios de una Factura Oficial"
            Return False
        End If
        ' A single payment of another type blocks the update. An invoice with no payments passes
        ' this check.
        If f.lst_Pago.Exists(Function(x As pago) x.Forma_pago.tipo <> "CTA CTE") Then
            resp = "No se puede actualizar precios de una Factura cuya Forma de Pago es distinta a CTA CTE"
            Return False
        End If
        If f.v_isHaveNotaCredito Then
            resp = "No se puede actualizar precios de una Factura que tiene una Nota de Crédito asociada"
            Return False
        End If
        If f.tipo_factura = "NOTA DE CREDITO" Then
            resp = "No se puede actualizar precios de una NC"
            Return False
        End If
        ' At least one line must reference a product, stock product, priced work or service. Lines
        ' with all four ids at zero do not count.
        If Not f.lst_FacturaLinea.Exists(Function(x As factura_linea) x.producto_id <> 0 OrElse x.producto_stk_id <> 0 OrElse x.trabajo_precio_id <> 0 OrElse x.servicio_id <> 0) Then
            resp = "No se puede actualizar precios de una Factura que no tiene ni productos, trabajos o servicios asociados"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Nothing is returned, so callers depend on the exception. Only card, third-party cheque,
    ''' e-cheque and voucher payments are inspected, and each is flagged when it already appears in
    ''' a cash transfer line.
    ''' </summary>
    Private Sub VerificarDisponibilidadComprobantes(ByVal unaFactura As factura)
        Dim lstPagosTarjetas As New List(Of pago_tarjeta)
        Dim lstCheques As New List(Of cheque)
        Dim lstVales As New List(Of pago_vale)


        For Each pag In unaFactura.lst_Pago
            Select Case pag.Forma_pago.tipo.ToUpper
                Case "TARJETA"
                    If pag.PagoTarjeta.lst_TransferenciaLinea.Any Then lstPagosTarjetas.Add(pag.PagoTarjeta)
                Case "CHEQUE TERCERO"
                    If pag.ChequeMovimiento.Cheque.lst_TransferenciaLinea.Any Then lstCheques.Add(pag.ChequeMovimiento.Cheque)
                Case "E-CHEQ CHEQUE TERCERO"
                    If pag.ChequeMovimiento.Cheque.lst_TransferenciaLinea.Any Then lstCheques.Add(pag.ChequeMovimiento.Cheque)
                Case "VALE"
                    If pag.PagoVale.lstTransferenciaLinea.Any Then lstVales.Add(pag.PagoVale)
            End Select
        Next

        Dim str = ""

        If lstCheques.Any Then
            str += $"Cheques: {String.Join(", ", lstCheques.Select(Function(x) x.nro_cheque))}"
        End If

        If lstPagosTarjetas.Any Then
            str += $"Cupones: {String.Join(", ", lstPagosTarjetas.Select(Function(x) x.v_cuponLote))}"
        End If

        If lstVales.Any Then
            str += $"Vales: {String.Join(", ", lstVales.Select(Function(x) x.vNroComprobante))}"
        End If

        ' The exception is raised only if at least one of the three lists had entries.
        If Not String.IsNullOrWhiteSpace(str) Then
            Throw New Exception($"Los siguientes comprobantes tienen alguna transferencia de caja asociada: {vbCrLf}{str}")
        End If
    End Sub

    ''' <summary>
    ''' True only for a conciliated type B invoice from a non-fiscal point of sale. Because And does
    ''' not short-circuit, Pto_vta is read even when the earlier tests fail.
    ''' </summary>
    Public Function SePuedeModificarImpuesto(ByVal unaFactura As factura) As Boolean
        With unaFactura
            If .conciliado And .tipo = "B" And Not .Pto_vta.vEsFiscal Then
                Return True
            Else
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Modificable hasta que pase el dia de cierre de IVA
    ''' </summary>
    Public Function PeriodoIvaModificable(fecha As Date) As Boolean
        ' The closing day is read from the parameter store on every call.
        Dim strIvaDiaCierre = parametro.GetValor("DIA CIERRE IVA VENTA", "", "", ClsEnumerados.Acceso.SoloAdministrador, "CONTABLE")
        Dim diaCierreIva As Integer
        Dim diaIva As Date
        Dim hoy = FechaHoy
        ' Only a number from 1 to 31 enables the limit. A missing, non-numeric or zero value
        ' leaves every date modifiable.
        If IsNumeric(strIvaDiaCierre) AndAlso CInt(strIvaDiaCierre) <> 0 AndAlso CInt(strIvaDiaCierre) >= 1 AndAlso CInt(strIvaDiaCierre) <= 31 Then
            diaCierreIva = CInt(strIvaDiaCierre)
            ' With closing day 10, on the 15th the window starts at FirstDay(). On the 10th or
            ' earlier it starts at FirstDay of the date one month back, because Day must be
            ' strictly greater than the closing day.
            If FechaHoy.Day > diaCierreIva Then
                diaIva = FirstDay()
            Else
                diaIva = FirstDay(FechaHoy.AddMonths(-1))
            End If


            ' Both bounds are inclusive, so dates after today are rejected.
            Return DateTime.Compare(fecha, diaIva) >= 0 And DateTime.Compare(fecha, hoy) <= 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' ChequeaSI la factura esta conciliada con el banco
    ''' </summary>
    Public Function TieneConciliacionBancaria(ByVal unaFactura As modEntities.factura) As Boolean
        ' Any journal entry linked to a bank reconciliation makes this true. A process with no
        ' entries returns False.
        For Each itm In unaFactura.Proceso.lst_libro_diario
            If itm.Banco_Conciliacion.libro_diario_id > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Valida que la fc no tenga Conciliacion Iva rel a un SICOME
    ''' </summary>
    Public Function TieneConciliacionIva(ByVal unaFactura As modEntities.factura) As Boolean
        ' Same scan as the bank check, but over links to VAT book lines.
        For Each itm In unaFactura.Proceso.lst_libro_diario
            If itm.Libro_Iva_Linea.libro_diario_id > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub PersistirFacturaSoloPagos()
        Dim facAntes As New factura
        ' The stored copy is loaded, so validation and deletion act on persisted payments and not
        ' on the edited ones in Factura.
        facAntes.FillByfactura(Factura.id, getConn)
        SePuedenModificarPagos(facAntes)
        Dim logStr As String = "Pagos Eliminados: "

        EliminarPagos(facAntes.lst_Pago, logStr)

        For Each item In Factura.lst_FacturaLinea

            ' N rows are inserted only if unsaved, D rows are deleted only if stored, and any
            ' other state updates rows that already exist.
            If item.EstadoFila = "N" Then
                If item.id = 0 Then
                    item.factura_id = Factura.id
                    item.Insert(getConn, gettrn)
                End If
            ElseIf item.EstadoFila = "D" Then
                If item.id > 0 Then
                    item.Delete(getConn, gettrn)
                End If
            Else
                If item.id > 0 Then
                    item.Update(getConn, gettrn)
                End If
            End If
        Next

        logStr &= " Pagos Agregados: "
        ' New payments are written after the old ones are gone, and the log pairs removed amounts
        ' with added ones.
        PersistirPagos()
        For Each pg In Factura.lst_Pago
            logStr &= pg.vFormaPago & " " & pg.Forma_pago.Moneda.simbolo & Math.Round(pg.importe, 2) & " | "
        Next
        Dim lg As New log("MODIFICACION FACTURA VENTA", "factura", logStr)
        lg.setAdicional("id", Factura.id)
        lg.Insert(getConn, gettrn)

        ' The invoice is reloaded so ReAsiento works from stored data, including newly assigned
        ' ids.
        Factura = New factura
        Factura.FillByfactura(facAntes.id, getConn)

        ReAsiento()
    End Sub

    ''' <summary>
    ''' Dependents are deleted before their parents: card movements before the card payment, the
    ''' cheque movement before the cheque, voucher lines before the voucher, and the pago row last.
    ''' Every dependent type is deleted for each payment, whatever its form of payment.
    ''' </summary>
    Public Sub EliminarPagos(ByVal lstPagos As List(Of pago), ByRef logStr As String)
        For Each pag As pago In lstPagos

            For Each itmPagTarjetaMov In pag.PagoTarjeta.lst_PagoTarjetaMovimiento
                itmPagTarjetaMov.Delete(getConn, gettrn)
            Next
            pag.PagoTarjeta.Delete(getConn, gettrn)

            pag.ChequeMovimiento.Delete(getConn, gettrn)
            pag.ChequeMovimiento.Cheque.Delete(getConn, gettrn)

            pag.PagoRetencion.Delete(getConn, gettrn)
            For Each itm In pag.PagoVale.lstPagoValeLinea
                itm.Delete(getConn, gettrn)
            Next
            pag.PagoVale.Delete(getConn, gettrn)

            For Each itmBilleteMov In pag.Proceso.lstBilleteMovimiento
                itmBilleteMov.Delete(getConn, gettrn)
                itmBilleteMov.Billete.Delete(getConn, gettrn)
            Next

            pag.PagoCtaCte.Delete(getConn, gettrn)

            If pag.PagoCuenta.lstMovimientoComprobante.Any Then
                For Each itm In pag.PagoCuenta.lstMovimientoComprobante
                    itm.Delete(getConn, gettrn)
                Next
            End If
            pag.PagoCuenta.Delete(getConn, gettrn)
            ' An account payment tied to a supplier payment order also removes that order through
            ' ClsLiquidacionProv.
            If pag.PagoCuenta.orden_pago_id > 0 Then
                Dim liqProv As New ClsLiquidacionProv
                liqProv.EliminarOrdenPagoProv(pag.PagoCuenta.OrdenPago)
            End If
            pag.Delete(getConn, gettrn)
            ' The text is built from the in-memory object after its rows are deleted.
            logStr &= pag.vFormaPago & " " & pag.Forma_pago.Moneda.simbolo & Math.Round(pag.importe, 2) & " | "
        Next
    End Sub

    ''' <summary>
    ''' Card payments without a lot share one persisted lot per nro_lote and e_c pair within this
    ''' invoice. A lot numbered 0 is neither persisted nor cached, so the payment takes that unsaved
    ''' lot's id.
    ''' </summary>
    Public Sub PersistirLotesTarjetas()
        Dim lotClass As New ClsLote
        Dim lstLotes As New List(Of lote)

        ' ToLower is needed because Contains compares ordinally, unaffected by Option Compare
        ' Text.
        Dim lstPagTarj = From pag In Factura.lst_Pago Where pag.Forma_pago.tipo.ToLower.Contains("tarjeta")

        For Each pg In lstPagTarj
            If pg.PagoTarjeta.lote_id = 0 Then
                Dim unLote = lstLotes.Find(Function(l) l.nro_lote = pg.PagoTarjeta.Lote_.nro_lote And l.e_c = pg.PagoTarjeta.Lote_.e_c)
                If unLote Is Nothing Then
                    lotClass.Lote = pg.PagoTarjeta.Lote_
                    If pg.PagoTarjeta.Lote_.nro_lote > 0 Then
                        lotClass.PersistirLote(getConn, gettrn)
                        lstLotes.Add(pg.PagoTarjeta.Lote_)
                    End If
                Else
                    lotClass.Lote = unLote
                End If

                pg.PagoTarjeta.lote_id = lotClass.Lote.id
                pg.PagoTarjeta.lote = lotClass.Lote.nro_lote
            End If
        Next
    End Sub

    Public Sub PersistirLoteFiscal()
        With Factura
            ' And binds tighter than OrElse, so this reads as type T, or a fiscal point of sale
            ' without the web service. A conciliated invoice in either case needs a FiscalLote
            ' with a nonzero id.
            If .tipo = "T" OrElse .Pto_vta.vEsFiscal And Not .Pto_vta.v_FEWebService Then
                If .conciliado Then
                    If FiscalLote.id = 0 Then
                        Throw New Exception("Los lotes fiscales estan deshabilitados")
                    End If
                End If
            End If
        End With
    End Sub

#End Region


End Class
