' Saves a sales credit or debit note, and everything tied to it, through the connection and
' transaction returned by getConn and gettrn. PersistirNotaCredDeb inserts the process record
' first and then the note, so that later rows can carry proceso_id and the note id. It then links
' the prefactura and the origin invoice's route-sheet rows, inserts the note lines with their
' credit/debit references and cheque movements, and calls PersistirPagosNCND for the payments. It
' adds a fiscal batch line when one applies and posts accounting once per payment currency.
' PersistirCreDeb separately applies a pending insert, update or delete of the credit/debit type
' and clears its cached list.
Option Compare Text

Imports System.Data.SqlTypes
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modReportes
Imports modVentas.ObjetosdeNegocio

Imports modProduccion.modProdEntities

Imports System.IO.File
Imports Newtonsoft.Json

Imports System.Security.Cryptography.X509Certificates

Imports Telerik.WinControls.UI
Imports modTarjeta
Imports modTesoreria
Imports modStock
Imports modFunciones
Imports modVentas.ClsSItuacionTributaria
Imports modImagenes
Imports modServicios
Imports modReportes.ClsListadosVarios
Imports modElvafen
Imports modProve
Imports System.Runtime.CompilerServices

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Guardar"


    ''' <summary>
    ''' The credDebTipo parameter is not read here. strErrElvafen returns any error text from the
    ''' web-store update to the caller.
    ''' </summary>
    Public Sub PersistirNotaCredDeb(Optional ByVal credDebTipo As cred_deb_tipo = Nothing, Optional ByRef strErrElvafen As String = "")
        With Factura

            ' The process is inserted before the note because the note stores the returned
            ' proceso_id, and PersistirPagosNCND copies it to each payment and bill movement.
            .Proceso = New proceso(.tipo_factura & " VENTA", "Fc " & Factura.tipo & " " & Factura.nro_factura, .fecha, "")
            .Proceso.observacion = Factura.observacion
            .proceso_id = .Proceso.Insert(getConn, gettrn)

            ' The note's id is read after this insert and written into the prefactura, the
            ' route-sheet rows, the lines and the fiscal batch line.
            .Insert(getConn, gettrn)

            ' Only a prefactura with a positive id is linked to the note.
            If Not .Prefactura Is Nothing Then
                If .Prefactura.id > 0 Then
                    .Prefactura.factura_id = .id
                    .Prefactura.Update(getConn, gettrn)
                End If
            End If

            'NOTA CREDITO
            If FacturaDeNota IsNot Nothing Then
                If FacturaDeNota.vTieneHRC Then
                    If FacturaDeNota.lstHojaRutaComprobante.Count > 0 Then
                        ' The first route-sheet entry of the origin invoice with no credit note is
                        ' reused. When every entry already has one, a new entry is added instead.
                        If FacturaDeNota.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                            FacturaDeNota.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = Factura.id
                            ' The entry just updated is looked up again by the new note id, so
                            ' that it can be saved.
                            With FacturaDeNota.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = Factura.id)
                                .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            End With
                        Else
                            ' The new entry takes its hoja_ruta_id and estado from the first
                            ' existing entry, and it has no remito.
                            Dim obj As hoja_ruta_comprobante
                            obj = New hoja_ruta_comprobante With
                            {
                                .hoja_ruta_id = FacturaDeNota.lstHojaRutaComprobante.First.hoja_ruta_id,
                                .remito_id = 0,
                                .factura_id = FacturaDeNota.id,
                                .nota_credito_id = Factura.id,
                                .EstadoFila = "N"c,
                                .estado = FacturaDeNota.lstHojaRutaComprobante.First.estado
                            }
                            ' The new entry is numbered one above the highest existing order. For
                            ' example, orders 1, 2 and 5 give nro_orden 6.
                            obj.setAdicional("nro_orden", CInt(FacturaDeNota.lstHojaRutaComprobante.Max(Function(x) x.vOrdenAdic)) + 1)
                            obj.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If


                    End If

                End If
            End If


            For Each obj As factura_linea In .lst_FacturaLinea
                obj.factura_id = .id

                ' Every note line is stored in pesos, whatever currency the line had before.
                obj.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                obj.Insert(getConn, gettrn)

                If .tipo_factura = "NOTA DE CREDITO" Then
                    ' This exception is thrown after the line has already been inserted. It leaves
                    ' the method, so no later lines, payments or accounting are processed.
                    If obj.vFueDevuelta Then Throw New Exception("Ya se ha devuelto un producto de esta Nota de Crédito")
                End If


                ' A line with no referenced invoice line is tied to the first line of the origin
                ' invoice, but only when an origin invoice exists.
                If obj.CredDeb.factura_linea_id = 0 AndAlso FacturaDeNota IsNot Nothing Then

                    If FacturaDeNota.lst_FacturaLinea.Count > 0 Then
                        obj.CredDeb.Factura_linea = FacturaDeNota.lst_FacturaLinea.First
                    End If

                    ' If the origin invoice has no lines, the id comes from whatever Factura_linea
                    ' the reference already held.
                    obj.CredDeb.factura_linea_id = obj.CredDeb.Factura_linea.id
                End If

                ' The credit/debit reference is saved only when it points at a real invoice line.
                ' It also records the id of the note line just inserted.
                If obj.CredDeb.factura_linea_id > 0 Then

                    obj.CredDeb.cred_deb_linea_id = obj.id
                    obj.CredDeb.Insert(getConn, gettrn)

                End If


                ' A cheque movement is recorded only when the line carries a cheque that has an
                ' id.
                If obj.Cheque_Movimiento.Cheque.id > 0 Then
                    With obj.Cheque_Movimiento

                        ' Servicio.tipo is a comma-separated list. It is compared in upper case,
                        ' so "Cambio cheque,rechazo cheque" matches both options.
                        If obj.Servicio.tipo.ToUpper.Split(",").Contains("RECHAZO CHEQUE") Then
                            ' The rejection date is stamped only while it still holds its type's
                            ' default value, so a date set earlier is kept.
                            If .Cheque.rechazado = dbCOLUMNS.getDefaultValue(.Cheque.rechazado.GetType) Then
                                .Cheque.rechazado = FechaHora
                                .Cheque.Update(getConn, gettrn)
                            End If
                        End If

                        .cheque_id = .Cheque.id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        ' Picks this branch's most recent movement of the cheque: the list is
                        ' sorted newest first, and Find returns the first match.
                        .Cheque.v_UltimoMovimientoSuc = .Cheque.lstChequeMovimiento.OrderByDescending(Function(x) x.fechahora).ToList.Find(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)

                        'NOTA CREDITO
                        If obj.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.efecto = "INGRESO" Then

                            ' RECHAZO wins over CAMBIO. For example, tipo "RECHAZO CHEQUE,CAMBIO
                            ' CHEQUE" gives the state "EN CARTERA - A DEVOLVER por RECHAZO", and
                            ' neither option gives "EN CARTERA - A DEVOLVER".
                            Dim aux As Object = IIf(obj.Servicio.tipo.ToUpper.Split(",").Contains("RECHAZO CHEQUE"), " por RECHAZO", IIf(obj.Servicio.tipo.ToUpper.Split(",").Contains("CAMBIO CHEQUE"), " por CAMBIO", ""))

                            .movimiento_estado_id = movimiento_estado.getIdEstado("EN CARTERA - A DEVOLVER" & aux, "INGRESO")

                        ElseIf obj.Cheque_Movimiento.Cheque.v_UltimoMovimientoSuc.Movimiento_estado.nombre = "TRASLADO" Then

                            ' A cheque whose last movement is a transfer is marked as rejected to
                            ' the customer while in transit.
                            .movimiento_estado_id = movimiento_estado.getIdEstado("EN TRASLADO - RECHAZADO AL CLIENTE", "NEUTRO")
                        Else
                            ' Any other last movement is treated as the cheque being with a
                            ' supplier.
                            .movimiento_estado_id = movimiento_estado.getIdEstado("EN PROVEEDOR - RECHAZADO AL CLIENTE", "NEUTRO")

                        End If
                        .fechahora = FechaHora

                        ' The movement is linked to the note line, whose id was set by the earlier
                        ' insert.
                        .factura_linea_id = obj.id
                        .Insert(getConn, gettrn)
                    End With
                End If

            Next

            If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                ' The origin invoice and the new note are both passed to the web-store update.
                actualizarElvafenSimpleCommerce(FacturaDeNota, Factura, strErrElvafen, False)

                ' The web-store flag is saved only when that update returned no error; the error
                ' text goes back to the caller through strErrElvafen.
                If String.IsNullOrWhiteSpace(strErrElvafen) Then
                    Factura.vElvafenActualizadosAdic = 1
                    Factura.Update(getConn, gettrn)
                End If

            End If

            ' Payments are saved after the note, because each payment needs the note id and
            ' proceso_id.
            PersistirPagosNCND()


            ' A fiscal batch line is added only for a reconciled note. The note must also be of
            ' tipo "T", or come from a fiscal point of sale that does not use the electronic web
            ' service. FiscalLote must already have its id.
            If Factura.conciliado And (.tipo = "T" OrElse (.Pto_vta.vEsFiscal And Not .Pto_vta.v_FEWebService)) Then

                FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                FiscalLoteLinea.factura_id = .id

                FiscalLoteLinea.Insert(getConn, gettrn)
            End If


        End With

        ' Payment currencies are grouped by id, and one currency is taken from each group. For
        ' example, two peso payments and one dollar payment lead to two accounting postings.
        For Each Mon As moneda In Factura.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList.GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).Select(Function(a) a.Group.First).ToList
            ClsVentaContable.VentaContable(Factura, Mon, ClsVariablesSesion.Instancia, Nothing)
        Next


    End Sub

    ''' <summary>
    ''' Acts on EstadoFila: "N" inserts, "U" updates and "D" deletes. Any other state does nothing.
    ''' </summary>
    Public Sub PersistirCreDeb()
        With CredDebTipo
            If .EstadoFila = "N" Then
                .Insert(getConn, gettrn)
            ElseIf .EstadoFila = "U" Then
                .Update(getConn, gettrn)
            ElseIf .EstadoFila = "D" Then
                Try
                    .Delete(getConn, gettrn)
                Catch ex As Exception
                    ' A failed delete is reported to the user and not rethrown, so the caller
                    ' continues.
                    MessageBox.Show("primero debe eliminar las lineas")
                End Try

            End If

        End With
        ' Clears the cached list of credit/debit types so that the next read reloads it.
        ClsEnumerados.Instancia.lst_credDebTipo = Nothing

    End Sub

    ''' <summary>
    ''' Inserts each payment of the note, then the detail rows that depend on its form of payment,
    ''' then any bills and any bank account. Coupon-cost messages are collected and shown once at
    ''' the end.
    ''' </summary>
    Private Sub PersistirPagosNCND()
        ' One timestamp is shared by every card and cheque movement of this save.
        Dim fecha_actual As DateTime = FechaHora
        Dim errores As String = ""
        Dim c As ClsCalculos = New ClsCalculos(ClsVariablesSesion.Instancia)

        With Factura
            For Each obj As pago In .lst_Pago

                obj.factura_id = .id
                obj.proceso_id = .proceso_id

                obj.Insert(getConn, gettrn)

                ' Branches are tested in order on the lower-cased name, so a name containing both
                ' "tarjeta" and "cheque" is handled as a card. The vale branch tests
                ' Forma_pago.tipo instead of the name.
                If obj.NombreFormaPago.ToLower.Contains("tarjeta") Then

                    obj.PagoTarjeta.fecha = .fecha
                    obj.PagoTarjeta.pago_id = obj.id


                    ' The coupon's due date is set to its collection date.
                    obj.PagoTarjeta.vencimiento = obj.PagoTarjeta.FechadeCobro

                    obj.PagoTarjeta.pago_tarjeta_id = obj.PagoTarjeta.Pago_Tarjeta.id

                    obj.PagoTarjeta.Insert(getConn, gettrn)

                    If obj.PagoTarjeta.Lote_.posnet_id > 0 Then

                        ' The last POS terminal used is stored in the user settings and saved at
                        ' once.
                        My.Settings.idPosnet = obj.PagoTarjeta.Lote_.posnet_id
                        My.Settings.Save()
                    End If

                    Dim movT As New movimiento_comprobante
                    With movT
                        .fechahora = fecha_actual
                        .pago_tarjeta_id = obj.PagoTarjeta.id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        .usuario_id = ClsVariablesSesion.Instancia.Usuario.id

                        .movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                        .proceso_id = obj.proceso_id
                        .Insert(getConn, gettrn)
                    End With
                    ' Coupon cost failures stop the save, and calculation messages are
                    ' collected and shown once all payments are saved.
                    Try
                        ' CalcularGastosCupon fills lst_TarjetaCuponGastos and returns a message.
                        ' The message is not an exception, so saving continues.
                        Dim msg As String = c.CalcularGastosCupon(obj.PagoTarjeta)
                        For Each gasto As tarjeta_cupon_gastos In obj.PagoTarjeta.lst_TarjetaCuponGastos
                            If gasto.tarjeta_percepcion_id = 0 Then
                                ' A perception without an id is inserted first, so that the cost
                                ' row refers to it.
                                gasto.tarjeta_percepcion_id = gasto.Tarjeta_Percepcion.Insert(getConn(), gettrn())
                            End If
                            gasto.Insert(getConn, gettrn)
                        Next
                        If msg.Trim <> "" Then
                            errores = errores & msg & vbCrLf
                        End If
                    Catch ex As Exception
                        'punto de parada para verificar los gastos general del pago
                        Throw
                    End Try

                ElseIf obj.NombreFormaPago.ToLower.Contains("cheque") Then

                    ' The cheque is inserted first, and its returned id links the movement to it.
                    obj.ChequeMovimiento.cheque_id = obj.ChequeMovimiento.Cheque.Insert(getConn, gettrn)
                    obj.ChequeMovimiento.pago_id = obj.id
                    obj.ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    obj.ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    obj.ChequeMovimiento.fechahora = fecha_actual
                    obj.ChequeMovimiento.Insert(getConn, gettrn)


                ElseIf obj.NombreFormaPago.ToLower.Contains("cta cte") Then
                    obj.PagoCtaCte.pago_id = obj.id

                    obj.PagoCtaCte.Insert(getConn, gettrn)

                ElseIf obj.Forma_pago.tipo.ToLower.Contains("vale") Then
                    obj.PagoVale.pago_id = obj.id

                    obj.PagoVale.Insert(getConn, gettrn)

                    For Each lin As pago_vale_linea In obj.PagoVale.lstPagoValeLinea
                        ' Each vale line takes the id of the vale header just inserted.
                        lin.pago_vale_id = obj.PagoVale.id

                        lin.Insert(getConn, gettrn)
                    Next

                End If


                For Each b As billete In obj.v_lst_Billete
                    b.InsertUpdate(getConn, gettrn)

                    Dim movBillete As billete_movimiento = New billete_movimiento()

                    ' A bill given as change is recorded as EGRESO, and any other bill as INGRESO.
                    movBillete.tipo = If(obj.vuelto, "EGRESO", "INGRESO")
                    movBillete.proceso_id = .proceso_id
                    movBillete.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    movBillete.billete_id = b.id

                    movBillete.Insert(getConn, gettrn)


                Next

                ' A bank account row is added only when an account is selected.
                If obj.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    obj.PagoCuenta.pago_id = obj.id

                    obj.PagoCuenta.Insert(getConn, gettrn)

                End If

            Next

        End With


        If errores.Trim <> "" Then

            ' The invoice number is put at the top of the collected messages, so the user knows
            ' which save they came from.
            errores = "** Errores de Cálculos de Cupones - Factura Nro " & Factura.nro_factura & " **" & vbCrLf & vbCrLf & errores
            MessageBox.Show(errores)

        End If
    End Sub


#End Region

End Class
