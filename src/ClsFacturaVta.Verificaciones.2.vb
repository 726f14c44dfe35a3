' Validation and persistence helpers for a sales invoice. The predicates decide whether prices,
' taxes or payments may change, based on official status, payment types, credit notes, the fiscal
' point of sale, reconciliations and the VAT closing day. PersistirFacturaSoloPagos reloads the
' stored invoice and deletes its stored payments through EliminarPagos. It then writes pending
' line changes, saves the new payments, logs both sets, reloads Me.Factura and rebuilds the entry.
' Option Compare Text makes string = and <> here case-insensitive, and all writes share getConn
' and gettrn.
Option Compare Text

Imports modEntities.ClsEnumerados

Imports modEntities
Imports modReportes
Imports modWebServices
Imports modComunicacion
Imports modTesoreria
Imports modCuentas
Imports modLogistica
Imports modTarjeta
Imports System.Data.OleDb
Imports modRecursos
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Imports Telerik.WinControls.UI


Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Métodos"

    ''' <summary>
    ''' Checks run in order and the first failing one sets resp and returns False, so an official
    ''' invoice paid by card reports only the official-invoice message.
    ''' </summary>
    Public Function sePuedeActualizarPrecios(f As Factura, Optional ByRef resp As String = "") As Boolean
        If f.conciliado Then
            resp = "No se puede actualizar precios de una Factura Oficial"
            Return False
        End If
        ' Any payment whose form type is not current account blocks the update; an invoice with no
        ' payments passes this check.
        If f.lst_Pago.Exists(Function(x) x.Forma_pago.tipo <> "CTA CTE") Then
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
        ' At least one line must reference a product, stock product, work price or service; lines
        ' with all four ids at zero do not count.
        If Not f.lst_FacturaLinea.Exists(Function(x) (x.producto_id <> 0 OrElse x.producto_stk_id <> 0 OrElse x.trabajo_precio_id <> 0) OrElse x.servicio_id <> 0) Then
            resp = "No se puede actualizar precios de una Factura que no tiene ni productos, trabajos o servicios asociados"
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gathers card, third-party cheque and voucher payments that already have cash transfer lines
    ''' and throws a single exception naming them. Nothing is returned, so callers proceed only when
    ''' no exception is raised.
    ''' </summary>
    Private Sub VerificarDisponibilidadComprobantes(unaFactura As Factura)
        Dim lstPagosTarj As New List(Of pago_tarjeta)
        Dim lstPagosCheq As New List(Of cheque)
        Dim lstPagosVale As New List(Of pago_vale)
        For Each pag In unaFactura.lst_Pago
            Select Case pag.Forma_pago.tipo.ToUpper
                Case "TARJETA"
                    If pag.PagoTarjeta.lst_TransferenciaLinea.Any Then lstPagosTarj.Add(pag.PagoTarjeta)
                Case "CHEQUE TERCERO", "E-CHEQ CHEQUE TERCERO"
                    If pag.ChequeMovimiento.Cheque.lst_TransferenciaLinea.Any Then lstPagosCheq.Add(pag.ChequeMovimiento.Cheque)
                Case "VALE"
                    If pag.PagoVale.lstTransferenciaLinea.Any Then lstPagosVale.Add(pag.PagoVale)
            End Select
        Next
        Dim comprob As String = ""
        If lstPagosCheq.Any Then
            comprob += $"Cheques: {String.Join(", ", lstPagosCheq.Select(Function(x) x.nro_cheque))}"
        End If
        If lstPagosTarj.Any Then
            comprob += $"Cupones: {String.Join(", ", lstPagosTarj.Select(Function(x) x.v_cuponLote))}"
        End If
        If lstPagosVale.Any Then
            comprob += $"Vales: {String.Join(", ", lstPagosVale.Select(Function(x) x.vNroComprobante))}"
        End If
        If Not String.IsNullOrWhiteSpace(comprob) Then
            Throw New Exception($"Los siguientes comprobantes tienen alguna transferencia de caja asociada: {vbCrLf}{comprob}")
        End If
    End Sub


    ''' <summary>
    ''' True only for an official type "B" invoice on a non-fiscal point of sale. And does not
    ''' short-circuit, so Pto_vta is evaluated even when the invoice is not official.
    ''' </summary>
    Function SePuedeModificarImpuesto(unaFactura As Factura) As Boolean
        With unaFactura
            If .conciliado And .tipo = "B" And Not .Pto_vta.vEsFiscal Then Return True
        End With
        Return False
    End Function

    ''' <summary>
    ''' A closing day that is not numeric or is outside 1 to 31 makes every date modifiable.
    ''' Otherwise the window ends at FechaHoy and starts at FirstDay when today is past the closing
    ''' day, or at FirstDay of the date one month back otherwise. With closing day 10, today the
    ''' 15th takes the first branch and today the 5th takes the second.
    ''' </summary>
    Function PeriodoIvaModificable(fecha As Date) As Boolean
        Dim diaCierre = parametro.GetValor("DIA CIERRE IVA VENTA", "", "", Acceso.Empresa, "CONTABLE")
        Dim finPeriodoAnterior As Date
        Dim finPeriodoActual As Date = FechaHoy
        If IsNumeric(diaCierre) Then
            If CInt(diaCierre) <> 0 AndAlso CInt(diaCierre) >= 1 AndAlso CInt(diaCierre) <= 31 Then
                Dim diaCierreInt As Integer = CInt(diaCierre)
                If FechaHoy.Day > diaCierreInt Then
                    finPeriodoAnterior = FirstDay
                Else
                    finPeriodoAnterior = FirstDay(FechaHoy.AddMonths(-1))
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
        ' Both bounds are inclusive.
        Return fecha >= finPeriodoAnterior And fecha <= finPeriodoActual
    End Function

    ''' <summary>
    ''' True as soon as any diary entry of the invoice's process has a bank reconciliation with a
    ''' positive libro_diario_id.
    ''' </summary>
    Public Function TieneConciliacionBancaria(unaFactura As Factura) As Boolean
        For Each libdia In unaFactura.Proceso.lst_libro_diario
            If libdia.Banco_Conciliacion.libro_diario_id > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same scan as the bank check, but against the VAT book line of each diary entry.
    ''' </summary>
    Public Function TieneConciliacionIva(unaFactura As Factura) As Boolean
        For Each libdia In unaFactura.Proceso.lst_libro_diario
            If libdia.Libro_Iva_Linea.libro_diario_id > 0 Then Return True
        Next
        Return False
    End Function

    Public Sub PersistirFacturaSoloPagos()
        Dim f As New Factura
        ' Loads the stored copy so deletions target what is in the database, not the edited
        ' in-memory payments.
        f.FillByfactura(Factura.id, getConn)
        ' Runs before anything is deleted; its return value is discarded here.
        SePuedenModificarPagos(f)
        Dim logStr As String = "Pagos Eliminados: "
        Me.EliminarPagos(f.lst_Pago, logStr)
        For Each ln In Me.Factura.lst_FacturaLinea
            ' State "N" inserts only unsaved rows (id 0), "D" deletes only saved rows, and any
            ' other state updates saved rows.
            If ln.EstadoFila = "N" Then
                If ln.id = 0 Then
                    ln.factura_id = Me.Factura.id
                    ln.Insert(getConn, gettrn)
                End If
            ElseIf ln.EstadoFila = "D" Then
                If ln.id > 0 Then
                    ln.Delete(getConn, gettrn)
                End If
            Else
                If ln.id > 0 Then
                    ln.Update(getConn, gettrn)
                End If
            End If
        Next
        logStr &= " Pagos Agregados: "
        Me.PersistirPagos()
        For Each pag In Me.Factura.lst_Pago
            logStr &= pag.vFormaPago & " " & pag.Forma_pago.Moneda.simbolo & Math.Round(pag.importe, 2) & " | "
        Next
        Dim logobj As New log("MODIFICACION FACTURA VENTA", "factura", logStr)
        logobj.setAdicional("id", CStr(Factura.id))
        logobj.Insert(getConn, gettrn)
        ' Replaces the edited object with a fresh load so ReAsiento works from the persisted
        ' invoice, including new payment ids.
        Me.Factura = New Factura
        Me.Factura.FillByfactura(f.id, getConn)
        Me.ReAsiento()
    End Sub


    ''' <summary>
    ''' Every related object is deleted for each payment whatever its type, children before parents:
    ''' card movements before the card payment, voucher lines before the voucher, bill movements
    ''' before their bill, account movements before the account payment, and the payment itself
    ''' last.
    ''' </summary>
    Public Sub EliminarPagos(lstPagos As List(Of pago), ByRef logStr As String)
        For Each pag In lstPagos
            For Each ptm In pag.PagoTarjeta.lst_PagoTarjetaMovimiento
                ptm.Delete(getConn, gettrn)
            Next
            pag.PagoTarjeta.Delete(getConn, gettrn)
            pag.ChequeMovimiento.Delete(getConn, gettrn)
            pag.ChequeMovimiento.Cheque.Delete(getConn, gettrn)
            pag.PagoRetencion.Delete(getConn, gettrn)
            For Each vlin In pag.PagoVale.lstPagoValeLinea
                vlin.Delete(getConn, gettrn)
            Next
            pag.PagoVale.Delete(getConn, gettrn)
            For Each billMov In pag.Proceso.lstBilleteMovimiento
                billMov.Delete(getConn, gettrn)
                billMov.Billete.Delete(getConn, gettrn)
            Next
            pag.PagoCtaCte.Delete(getConn, gettrn)
            If pag.PagoCuenta.lstMovimientoComprobante.Any Then
                For Each movcomp In pag.PagoCuenta.lstMovimientoComprobante
                    movcomp.Delete(getConn, gettrn)
                Next
            End If
            pag.PagoCuenta.Delete(getConn, gettrn)

            ' Reads orden_pago_id from the in-memory object after its row was deleted, then
            ' removes the linked supplier payment order.
            If pag.PagoCuenta.orden_pago_id > 0 Then
                Dim clsLiqProv As New modTesoreria.ClsLiquidacionProv
                clsLiqProv.EliminarOrdenPagoProv(pag.PagoCuenta.OrdenPago)
            End If

            pag.Delete(getConn, gettrn)
            ' Appends form, currency symbol and the amount rounded to two decimals, e.g. 150.456
            ' becomes "150.46 | " after the symbol.
            logStr &= pag.vFormaPago & " " & pag.Forma_pago.Moneda.simbolo & Math.Round(pag.importe, 2) & " | "
        Next
    End Sub


    ''' <summary>
    ''' Card payments without a lote reuse a lote already persisted in this call when it has the
    ''' same number and the same point of sale, so one lote is stored per number and point of sale.
    ''' </summary>
    Public Sub PersistirLotesTarjetas()
        Dim clsLote As New ClsLote
        Dim lstLotes As New List(Of Lote)
        For Each pag In Me.Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo.ToLower.Contains("tarjeta"))
            If pag.PagoTarjeta.lote_id = 0 Then ' si no tiene lote asignado
                Dim unlote = lstLotes.Find(Function(l) l.nro_lote = pag.PagoTarjeta.Lote_.nro_lote AndAlso l.Matricula.puntoventa_id = pag.PagoTarjeta.PuntoVenta.id)
                If unlote Is Nothing Then
                    clsLote.Lote = pag.PagoTarjeta.Lote_
                    If pag.PagoTarjeta.Lote_.nro_lote > 0 Then
                        clsLote.Lote = pag.PagoTarjeta.Lote_
                        clsLote.PersistirLote(Me.getConn, Me.gettrn)     'persiste lote
                        lstLotes.Add(pag.PagoTarjeta.Lote_)
                    End If
                Else
                    clsLote.Lote = unlote
                End If
                pag.PagoTarjeta.lote_id = clsLote.Lote.id 'marco el id
                pag.PagoTarjeta.lote = clsLote.Lote.nro_lote
            End If
        Next
    End Sub

    Public Sub PersistirLoteFiscal()
        With Me.Factura
            ' Throws when the invoice is type "T" or comes from a fiscal point of sale without the
            ' web service, is official, and no fiscal lote has been saved (id 0).
            If (.tipo = "T" OrElse (.Pto_vta.vEsFiscal And Not .Pto_vta.v_FEWebService)) AndAlso .conciliado AndAlso Me.FiscalLote.id = 0 Then
                Throw New Exception("Los lotes fiscales estan deshabilitados")
            End If
        End With
    End Sub


#End Region


End Class
