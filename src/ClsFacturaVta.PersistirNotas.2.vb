' Saves a sale credit or debit note and everything that hangs off it, using the class's connection
' and transaction. It writes a process record, the note, and the note's link to its prefactura and
' to a route-sheet entry of the original invoice. It then writes each line with its link to an
' original invoice line and any cheque movement, optionally syncs the web store, and stores
' payments through PersistirPagosNCND. Last come the fiscal batch line and one accounting post per
' payment currency. Option Compare Text makes the "=" string tests below case-insensitive.
Option Compare Text

Imports modEntities.dbUtil
Imports modFiscal
Imports modStock
Imports modTarjeta
Imports modWebServices
Imports modEntities
Imports modEntities.Extensiones
Imports modEcom

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Persistir O Actualizar a BD. "

    ''' <summary>
    ''' strErrElvafen is ByRef so the caller gets any error text from the web-store sync.
    ''' </summary>
    Public Sub PersistirNotaCredDeb(Optional ByVal credDebTipo As cred_deb_tipo = Nothing,
                                    Optional ByRef strErrElvafen As String = "")
        With Factura
            ' The process name comes from the note kind, so "NOTA DE CREDITO" becomes "NOTA DE
            ' CREDITO VENTA", and its text names the type and number.
            .Proceso = New proceso("{0} VENTA".Frmt(.tipo_factura), "Fc {0} {1}".Frmt(Factura.tipo, Factura.nro_factura), .fecha)
            .Proceso.observacion = Factura.observacion
            ' The process id must be set before the note is inserted, because the note row and
            ' later every payment copy proceso_id.
            .proceso_id = .Proceso.Insert(Me.getConn, Me.gettrn)
            'GUARDAR FACTURA
            .Insert(Me.getConn, Me.gettrn)
            'GUARDAR PREFACTURA
            If .Prefactura.id > 0 Then
                ' The note's id exists only after the Insert above, so the prefactura link must
                ' follow it.
                .Prefactura.factura_id = .id
                .Prefactura.Update(Me.getConn, Me.gettrn)
            End If


            'GUARDAR HOJA DE RUTA COMPROBANTE
            If FacturaDeNota IsNot Nothing AndAlso FacturaDeNota.vTieneHRC Then
                If FacturaDeNota.lstHojaRutaComprobante.Count > 0 Then
                    ' If the original invoice already has a route-sheet entry with no credit note,
                    ' the first such entry is claimed by this note.
                    If (FacturaDeNota.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0)) Then
                        FacturaDeNota.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = Factura.id
                        With ClsVariablesSesion.Instancia
                            ' The entry is looked up again by the new note id, which is the value
                            ' just assigned.
                            FacturaDeNota.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = Factura.id).InsertUpdate(.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                    Else
                        ' If every entry is already taken, a new one is added on the same route
                        ' sheet as the first entry, copying its state.
                        Dim hrc = New hoja_ruta_comprobante
                        With hrc
                            .hoja_ruta_id = FacturaDeNota.lstHojaRutaComprobante.First().hoja_ruta_id
                            .remito_id = 0
                            .factura_id = FacturaDeNota.id
                            .nota_credito_id = Factura.id
                            .EstadoFila = "N"
                            .estado = FacturaDeNota.lstHojaRutaComprobante.First.estado
                            ' The order goes after the highest existing one, so entries ordered 1,
                            ' 2 and 3 give this one order 4.
                            .setAdicional("nro_orden", FacturaDeNota.lstHojaRutaComprobante.Max(Function(x) CInt(x.vOrdenAdic)) + 1)
                            With ClsVariablesSesion.Instancia
                                hrc.Insert(.getConn, ClsVariablesSesion.Instancia.getTrn)
                            End With
                        End With
                    End If
                End If
            End If


            'GUARDAR FACTURA LINEA
            For Each linFac As factura_linea In .lst_FacturaLinea


                ' Each line needs the note id set after the note's insert, and its currency is
                ' fixed at 1.
                linFac.factura_id = .id
                linFac.moneda_id = 1
                linFac.Insert(Me.getConn, Me.gettrn)
                ' This check runs after the line is inserted, so a credit-note line whose product
                ' was already returned aborts the whole save with an exception.
                If .tipo_factura = "NOTA DE CREDITO" AndAlso linFac.vFueDevuelta Then
                    Throw New Exception("Ya se ha devuelto un producto de esta Nota de Crédito")
                End If

                'GUARDAR CRED DEB
                If linFac.CredDeb.factura_linea_id = 0 Then
                    If Me.FacturaDeNota.lst_FacturaLinea.Count > 0 Then
                        linFac.CredDeb.Factura_linea = Me.FacturaDeNota.lst_FacturaLinea.First
                    End If
                    linFac.CredDeb.factura_linea_id = linFac.CredDeb.Factura_linea.id
                End If
                ' The credit/debit link is stored only when an original line id was found, and it
                ' ties that line to the new note line.
                If linFac.CredDeb.factura_linea_id > 0 Then
                    linFac.CredDeb.cred_deb_linea_id = linFac.id
                    linFac.CredDeb.Insert(Me.getConn, Me.gettrn)
                End If

                'GUARDAR Cheque Movimiento
                If linFac.Cheque_Movimiento.Cheque.id > 0 Then
                    With linFac.Cheque_Movimiento
                        ' The service type is a comma-separated list, and the list is upper-cased
                        ' and split so whole entries are matched.
                        If linFac.Servicio.tipo.ToUpper.Split(",").Contains("RECHAZO CHEQUE") Then

                            ' The rejection date is set only while it still holds the type's
                            ' default value, so an earlier rejection date is kept.
                            If .Cheque.rechazado = dbCOLUMNS.getDefaultValue(.Cheque.rechazado.GetType()) Then
                                .Cheque.rechazado = ClsMain.FechaHora
                                .Cheque.Update(Me.getConn, Me.gettrn)
                            End If
                        End If
                        .cheque_id = .Cheque.id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        ' The cheque's latest movement at the current branch comes from sorting
                        ' its movements newest first.
                        linFac.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc = linFac.Cheque_Movimiento.Cheque.lstChequeMovimiento.OrderByDescending(Function(x) x.fechahora).ToList.Find(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
                        ' The state is set from that movement: an INGRESO effect gives the
                        ' in-portfolio state, otherwise TRASLADO or supplier decides it.
                        If linFac.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then
                            ' For example, a service typed "RECHAZO CHEQUE" gives "EN CARTERA - A
                            ' DEVOLVER por RECHAZO", and a type with neither entry adds no suffix.
                            Dim Agregado = IIf(linFac.Servicio.tipo.ToUpper.Split(",").Contains("RECHAZO CHEQUE"), " por RECHAZO", IIf(linFac.Servicio.tipo.ToUpper.Split(",").Contains("CAMBIO CHEQUE"), " por CAMBIO", ""))
                            .movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER" & Agregado, "INGRESO")
                        Else
                            If linFac.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.nombre = "TRASLADO" Then
                                .movimiento_estado_id = movimiento_estado.getIdEstado("EN TRASLADO - RECHAZADO AL CLIENTE", "NEUTRO")
                            Else
                                .movimiento_estado_id = movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")
                            End If
                        End If


                        .fechahora = ClsMain.FechaHora
                        .factura_linea_id = linFac.id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                End If


            Next

            ' The note is marked as synced and saved again only when the sync returned no error
            ' text.
            If modEntities.cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                Me.actualizarElvafenSimpleCommerce(Me.FacturaDeNota, Me.Factura, strErrElvafen, False)
                If String.IsNullOrWhiteSpace(strErrElvafen) Then
                    Me.Factura.vElvafenActualizadosAdic = 1
                    Me.Factura.Update(Me.getConn, Me.gettrn)
                End If
            End If
            'GUARDAR PAGO
            Me.PersistirPagosNCND()

            ' Guardar Fiscal_Lote_Linea
            If Factura.conciliado And ((.tipo = "T") OrElse (.Pto_vta.vEsFiscal And Not .Pto_vta.v_FEWebService)) Then
                ' A fiscal batch line is written only for reconciled notes of type "T", or for
                ' notes from a fiscal point of sale that does not use the electronic web service.
                Me.FiscalLoteLinea.fiscal_lote_id = Me.FiscalLote.id
                Me.FiscalLoteLinea.factura_id = .id

                Me.FiscalLoteLinea.Insert(Me.getConn, Me.gettrn)
            End If
        End With

        ' Payment currencies are grouped by id and the first of each group is kept. Two peso
        ' payments and one dollar payment therefore give two accounting calls.
        For Each mon As moneda In Factura.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).
                ToList.GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).
                Select(Function(a) a.Group.First).ToList
            ClsVentaContable.VentaContable(Me.Factura, mon, ClsVariablesSesion.Instancia, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Saves CredDebTipo according to its row-state flag: "N" inserts, "U" updates and "D" deletes.
    ''' </summary>
    Public Sub PersistirCreDeb()
        With Me.CredDebTipo
            If .EstadoFila = "N" Then
                .Insert(Me.getConn, Me.gettrn)
            ElseIf .EstadoFila = "U" Then
                .Update(Me.getConn, Me.gettrn)
            ElseIf .EstadoFila = "D" Then
                Try
                    .Delete(Me.getConn, Me.gettrn)
                Catch ex As Exception
                    ' A failed delete is shown to the user instead of being thrown, and the
                    ' message says the type's lines must be removed first.
                    MessageBox.Show("primero debe eliminar las lineas")
                End Try
            End If
        End With

        'forzar recarga
        modEntities.ClsEnumerados.Instancia.lst_credDebTipo = Nothing
    End Sub
    ''' <summary>
    ''' Each payment of the note is inserted with the note and process ids, and then its detail
    ''' records are written by payment kind. The tests run in order, so a name holding both
    ''' "tarjeta" and "cheque" is treated as a card.
    ''' </summary>
    Private Sub PersistirPagosNCND()

        ' One timestamp is taken for all movements of this save.
        Dim fechaHoraActual As DateTime = FechaHora
        Dim lFactura As factura = Factura
        Dim errCupones As String = ""
        Dim calc As New ClsCalculos(ClsVariablesSesion.Instancia)

        For Each p In lFactura.lst_Pago
            p.factura_id = lFactura.id
            p.proceso_id = lFactura.proceso_id
            p.Insert(Me.getConn, Me.gettrn)

            ' The card, cheque and current-account tests look for text in the lower-cased
            ' payment-form name.
            If p.NombreFormaPago.ToLower.Contains("tarjeta") Then
                p.PagoTarjeta.fecha = lFactura.fecha
                p.PagoTarjeta.pago_id = p.id

                ' The due date is taken from the card's collection date.
                p.PagoTarjeta.vencimiento = p.PagoTarjeta.FechadeCobro
                p.PagoTarjeta.pago_tarjeta_id = p.PagoTarjeta.Pago_Tarjeta.id

                p.PagoTarjeta.Insert(Me.getConn, Me.gettrn)
                If p.PagoTarjeta.Lote_.posnet_id > 0 Then
                    ' The posnet used is stored in user settings, so it persists across sessions.
                    My.Settings.idPosnet = p.PagoTarjeta.Lote_.posnet_id
                    My.Settings.Save()
                End If

                Dim mcom As New modEntities.movimiento_comprobante
                mcom.fechahora = fechaHoraActual
                mcom.pago_tarjeta_id = p.PagoTarjeta.id
                mcom.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                mcom.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                mcom.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                mcom.proceso_id = p.proceso_id
                mcom.Insert(Me.getConn, Me.gettrn)
                'Gastos de Tarjeta
                Try
                    ' Card fee calculation returns error text rather than failing. That text is
                    ' collected and shown once at the end.
                    Dim err = calc.CalcularGastosCupon(p.PagoTarjeta)
                    For Each Percepcion In p.PagoTarjeta.lst_TarjetaCuponGastos
                        ' A perception not yet stored is inserted first, and its returned id is
                        ' linked to the fee row.
                        If Percepcion.tarjeta_percepcion_id = 0 Then
                            Percepcion.tarjeta_percepcion_id = Percepcion.Tarjeta_Percepcion.Insert(Me.getConn, Me.gettrn)
                        End If
                        Percepcion.Insert(Me.getConn, Me.gettrn)
                    Next
                    If err.Trim <> "" Then
                        errCupones &= err & vbCrLf
                    End If
                Catch ex As Exception
                    ' Rethrow keeps the original stack trace and lets the failure stop the save.
                    Throw
                End Try
            ElseIf p.NombreFormaPago.ToLower.Contains("cheque") Then
                ' The cheque is inserted as a new row, and its returned id links the movement.
                p.ChequeMovimiento.cheque_id = p.ChequeMovimiento.Cheque.Insert(Me.getConn, Me.gettrn)
                p.ChequeMovimiento.pago_id = p.id
                p.ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                p.ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                p.ChequeMovimiento.fechahora = fechaHoraActual
                p.ChequeMovimiento.Insert(Me.getConn, Me.gettrn)
            ElseIf p.NombreFormaPago.ToLower.Contains("cta cte") Then
                p.PagoCtaCte.pago_id = p.id
                p.PagoCtaCte.Insert(Me.getConn, Me.gettrn)
            ElseIf p.Forma_pago.tipo.ToLower.Contains("vale") Then
                p.PagoVale.pago_id = p.id
                p.PagoVale.Insert(Me.getConn, Me.gettrn)
                For Each pagv In p.PagoVale.lstPagoValeLinea
                    pagv.pago_vale_id = p.PagoVale.id
                    pagv.Insert(Me.getConn, Me.gettrn)
                Next
            End If
            'GUARDAR BILLETES LINEA
            For Each billete As billete In p.v_lst_Billete
                billete.InsertUpdate(Me.getConn, Me.gettrn)
                Dim mov_billete As New billete_movimiento
                ' Bills handed back as change are recorded as EGRESO, and all other bills as
                ' INGRESO.
                If p.vuelto Then
                    mov_billete.tipo = "EGRESO"
                Else
                    mov_billete.tipo = "INGRESO"
                End If
                mov_billete.proceso_id = lFactura.proceso_id
                mov_billete.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                mov_billete.billete_id = billete.id
                mov_billete.Insert(Me.getConn, Me.gettrn)
            Next
            'ACA GUARDA LOS PAGOS EN CUENTAS
            If p.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                p.PagoCuenta.pago_id = p.id
                p.PagoCuenta.Insert(Me.getConn, Me.gettrn)
            End If
        Next
        If errCupones.Trim <> "" Then
            ' All card fee errors are shown together in one message headed with the invoice
            ' number.
            errCupones = "** Errores de Cálculos de Cupones - Factura Nro " & lFactura.nro_factura & " **" & vbCrLf & vbCrLf & errCupones
            MessageBox.Show(errCupones)
        End If
    End Sub
#End Region

End Class
