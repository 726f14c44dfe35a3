' Builds a quote from the lines loaded on this invoice form and saves it inside one transaction.
' For equipment or vehicle work it can also generate a work order, or a supervised "agile" order,
' and send SMS notices. Afterwards it prints the matching reports and shows a confirmation. Option
' Compare Text makes string comparisons here ignore case, so the "SI" check on the SMS parameter
' also matches "si".
Option Compare Text
Imports modLogistica
Imports modFunciones
Imports modEntities
Imports modServicios
Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' generarOrden and generarOrdenAgil add work-order generation to the save. Any Exit Sub before
    ''' IniciarTrn returns before a transaction opens, so nothing is persisted in those paths.
    ''' </summary>
    Private Sub persistirPresupuesto(ByVal generarOrden As Boolean, ByVal generarOrdenAgil As Boolean)
        ' An id of 0 marks a quote that has never been saved; this decides below whether rebuilt
        ' lines take back the ids of existing lines.
        Dim esNuevoPresupuesto As Boolean = Cls.Presupuesto.id = 0
        Dim clsServ As New modLogistica.ClsServicios
        Dim autorizado As Boolean = False
        Dim autorizar As modPermisos.FrmAutorizar = Nothing
        ' Equipment or vehicle data is requested before the save confirmation, so it runs even if
        ' the user then answers No.
        If usaEquipo Then
            PedirDatosEquipo(False, False, False)
        ElseIf usaVehiculo Then
            PedirDatosVehiculo(False, False, False, False)
        End If

        ' Answering No skips the whole block, and control reaches salir with the quote untouched.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            With Cls.Presupuesto
                ' The number is the point-of-sale text, a dash, and the invoice number. CInt first
                ' drops leading zeros or spaces typed in the box, and throws if the text is not
                ' numeric.
                .nro_presupuesto = cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(CStr(CInt(txtNroFact.Text)), 8, "0", True)
                .observaciones = txtObservacion.Text
                .entidad_id = Cls.Factura.Cliente.id
                .Cliente = Cls.Factura.Cliente
                .forma_pago_id = cbxFormasPagoPres.SelectedValue
                .fechahora = dtpFecha.Value
                If cfg_Configuracion.Param_USA_VENCIMIENTO_EN_PRESUPUESTO Then
                    ' The due date is stored as dd/MM/yyyy text in an additional field rather than
                    ' as a date value.
                    .vVencimientoAdic = Format(dtpVencimiento.Value, "dd/MM/yyyy")
                End If
                .usuario_id = cbxVendedor.SelectedValue
                ' A branch is only taken from the combo while it is visible; otherwise 0 is
                ' stored.
                If cbxSucursalCliente.Visible Then
                    .cliente_sucursal_id = cbxSucursalCliente.SelectedValue
                Else
                    .cliente_sucursal_id = 0
                End If
                If cbxCondicionVenta.Visible Then
                    .vCondicionVentaAdic = cbxCondicionVenta.Text
                Else
                    .vCondicionVentaAdic = ""
                End If
                If cfg_Configuracion.Param_ACTIVA_INDICAR_DIAS_VALIDEZ_PRESUPUESTO Then
                    ' Offers the configured number of days as the default. Cancelling or typing
                    ' non-numeric text falls back to that same configured value.
                    Dim vigencia As String = InputBox("Indicar dias de validez para el presupuesto", "Validez Presupuesto", cfg_Configuracion.Param_PRESUPUESTO_DIAS_VENCIMIENTO)
                    If IsNumeric(vigencia) Then
                        .setAdicional("DIAS_VALIDEZ", vigencia)
                    Else
                        .setAdicional("DIAS_VALIDEZ", cfg_Configuracion.Param_PRESUPUESTO_DIAS_VENCIMIENTO)
                    End If
                End If
                'se supone que para existencia no pide punto de venta
                .pto_vta_id = cbxPtoVta.SelectedValue
                ' The helper and the form share the same quote object, so lines added through
                ' clsPres appear in Cls.Presupuesto.
                clsPres.Presupuesto = Cls.Presupuesto
                ' Every line already on the quote is flagged with state "D" before the lines
                ' rebuilt from the invoice are appended after them.
                For Each lin As presupuesto_linea In clsPres.Presupuesto.lstPresupuestoLinea
                    lin.EstadoFila = "D"c
                Next
                ' Invoice lines are grouped on product, description, currency, price, bonus,
                ' promotion, service, job price and contract. The key fields are copied out next
                ' to the group so the loop can read them directly.
                For Each linFac In Cls.Factura.lst_FacturaLinea _
                    .GroupBy(Function(fac) New With {fac.producto_id, fac.descripcion,
                                                     fac.moneda_id, fac.precio, fac.bonificacion,
                                                     fac.promocion_linea_id, fac.servicio_id,
                                                     fac.trabajo_precio_id, fac.contrato_id}) _
                    .Select(Function(fac) New With {.producto_id = fac.Key.producto_id,
                                                    .descripcion = fac.Key.descripcion,
                                                    .moneda_id = fac.Key.moneda_id, .precio = fac.Key.precio,
                                                    .bonificacion = fac.Key.bonificacion,
                                                    .promocion_linea_id = fac.Key.promocion_linea_id,
                                                    .servicio_id = fac.Key.servicio_id,
                                                    .trabajo_precio_id = fac.Key.trabajo_precio_id,
                                                    .contrato_id = fac.Key.contrato_id,
                                                    .Group = fac})
                    ' Cleared at the start of each group; the With block then fills the line
                    ' object the property returns.
                    clsPres.PresupuestoLinea = Nothing
                    With clsPres.PresupuestoLinea
                        If Not esNuevoPresupuesto Then .id = linFac.Group.First.np_id_auxiliar 'no engancho con clave id porque la cambio
                        ' Quantity is the total over the group. The id, product, stock id and
                        ' additional fields come from the group's first invoice line.
                        .cantidad = linFac.Group.Sum(Function(fac) fac.cantidad)

                        .producto_id = linFac.producto_id
                        .Producto = linFac.Group.First.vProducto
                        .descripcion = linFac.descripcion
                        .moneda_id = linFac.moneda_id
                        .precio = linFac.precio
                        'en este caso aunque sean commodities el stock los pongo sin abierto
                        If linFac.Group.First.producto_stk_id > 0 Then
                            ' For stock products the bonus is treated as per-unit and scaled by
                            ' quantity, for example a bonus of 10 on a quantity of 3 gives a
                            ' discount of 30. Other lines keep the bonus unchanged.
                            .descuento = CType(linFac.bonificacion * .cantidad, Decimal)
                        Else
                            .descuento = linFac.bonificacion
                        End If
                        .promocion_linea_id = linFac.promocion_linea_id
                        .servicio_id = linFac.servicio_id
                        .trabajo_precio_id = linFac.trabajo_precio_id
                        .contrato_id = linFac.contrato_id
                        .adicionales = linFac.Group.First.adicionales
                    End With
                    clsPres.Presupuesto.lstPresupuestoLinea.Add(clsPres.PresupuestoLinea)
                Next
                If usaEquipo Then
                    ' Checks that a missing piece of equipment is acceptable for the requested
                    ' order type, and stops before saving if it is not.
                    If Not permiteSinEquipo(generarOrden, generarOrdenAgil) Then Exit Sub
                    If cargarEstadoEquipo Or generarOrden Or generarOrdenAgil Then
                        ' Opens the equipment-status dialog only when the equipment is loaded, its
                        ' status is not, and prices are being shown.
                        If Cls.Presupuesto.Equipo.vDatosCargados AndAlso Not Cls.Presupuesto.EquipoEstadoPresupuesto.Equipo_estado.vDatosCargados AndAlso mostrarPrecios Then
                            btnEstadoEquipo_Click(Nothing, Nothing)
                        End If
                    End If
                    If generarOrdenAgil Then
                        ' The authorization dialog is built in every case but only shown when the
                        ' current user lacks the permission. Either way, autorizado later decides
                        ' which user supervises the order.
                        autorizar = New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "ORDEN AGIL DESDE PRESUPUESTO", "")
                        autorizado = usuario_autorizado.EstaAutorizado("ORDEN AGIL DESDE PRESUPUESTO", 0)
                        If Not autorizado AndAlso autorizar.ShowDialog <> DialogResult.OK Then Exit Sub
                        ' Agile orders need a selected client; without one the method stops before
                        ' saving.
                        If .Cliente.id = 0 Then
                            MessageBox.Show("El Presupuesto para Orden Ágil requiere que se seleccione el cliente. Por favor seleccione uno.", "Falta Indicar Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        ' Stock is only checked when at least one line has a product; lines for
                        ' services alone pass straight through.
                        If Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(lp) lp.producto_id > 0) Then
                            If Not clsPres.CargarProductoStock(Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(lp) lp.producto_id > 0)) Then
                                MessageBox.Show("No puede aceptar el presupuesto y generar la orden agil porque no hay stock de algunos productos." & vbNewLine & "Revise el presupuesto por favor.", "Falta Stock", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                        End If

                    End If
                ElseIf usaVehiculo Then
                    ' The vehicle branch checks the vehicle status dialog whether or not an order
                    ' was requested, unlike the equipment branch, which also depends on
                    ' cargarEstadoEquipo.
                    If Not permiteSinVehiculo(generarOrden, generarOrdenAgil) Then Exit Sub
                    If Cls.Presupuesto.Vehiculo.vDatosCargados AndAlso Not Cls.Presupuesto.VehiculoEstadoPresupuesto.Vehiculo_estado.vDatosCargados AndAlso mostrarPrecios Then
                        btnVueltaAuto_Click(Nothing, Nothing)
                    End If
                    If generarOrdenAgil Then
                        autorizar = New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "ORDEN AGIL DESDE PRESUPUESTO", "")
                        autorizado = usuario_autorizado.EstaAutorizado("ORDEN AGIL DESDE PRESUPUESTO", 0)
                        If Not autorizado AndAlso autorizar.ShowDialog <> DialogResult.OK Then Exit Sub
                        If .Cliente.id = 0 Then
                            MessageBox.Show("El Presupuesto para Orden Ágil requiere que se seleccione el cliente. Por favor seleccione uno.", "Falta Indicar Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        If Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(lp) lp.producto_id > 0) And Not clsPres.CargarProductoStock(Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(lp) lp.producto_id > 0)) Then
                            MessageBox.Show("No puede aceptar el presupuesto y generar la orden agil porque no hay stock de algunos productos." & vbNewLine & "Revise el presupuesto por favor.", "Falta Stock", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                End If
                ' From here on, the progress form and the disabled window must be undone on both
                ' the success path and the error path.
                Dim msj As Form
                Dim mostrarExito As Boolean
                Dim msjRespuesta As String

                msj = FuncUtiles.CargarBarraDeProgreso("Guardando datos. Espere por favor...")
                Me.Enabled = False
                mostrarExito = False
                msjRespuesta = ""
                ' Persisting the quote, generating orders and sending SMS all run inside this
                ' transaction and commit together at Commit.
                clsPres.IniciarTrn()
                Try
                    If usaEquipo Then
                        clsPres.PersistirPresupuestoEquipo()

                        If generarOrden Then
                            clsServ.GenerarOrdenTrabajoDirecta(clsPres.Presupuesto)
                        End If

                        If generarOrdenAgil Then
                            If autorizado Then
                                ' When the session user holds the permission, that user
                                ' supervises. Otherwise the user recorded in the authorization
                                ' dialog's Tag log is used.
                                clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, ClsVariablesSesion.Instancia.Usuario)
                            Else
                                clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, CType(autorizar.Tag, modEntities.log).Usuario)
                            End If

                            Dim envio_sms_supervisada As Boolean
                            ' The parameter defaults to "NO" with its description when read, so
                            ' SMS is offered only when it is set to SI.
                            If parametro.GetValor("USA_SMS_ORDEN_SUPERVISADA", "NO", "Indica si utiliza el servicio de envios de SMS. (Valors SI/NO") = "SI" Then
                                envio_sms_supervisada = MessageBox.Show("Desea enviar SMS de aviso de Orden Supervisada a el/los Cliente/s?",
                                                                        "Mensaje OT Supervisada", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes
                            Else
                                envio_sms_supervisada = False
                            End If
                            If envio_sms_supervisada Then
                                ' The order list is reset before the order just generated is
                                ' added, so the SMS call receives that order.
                                clsServ.lst_Orden = Nothing
                                clsServ.lst_Orden.Add(clsServ.Orden)
                                msjRespuesta = clsServ.EnviarSMSOrdenSupervisada(clsServ.lst_Orden)
                            End If

                        End If
                    ElseIf usaVehiculo Then
                        clsPres.PersistirPresupuestoVehiculo()
                        If generarOrden Then
                            clsServ.GenerarOrdenTrabajoDirecta(clsPres.Presupuesto)
                        End If
                        If generarOrdenAgil Then
                            If autorizado Then
                                clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, ClsVariablesSesion.Instancia.Usuario)
                            Else
                                clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, CType(autorizar.Tag, modEntities.log).Usuario)
                            End If
                            Dim envio_sms_supervisada As Boolean
                            If parametro.GetValor("USA_SMS_ORDEN_SUPERVISADA", "NO", "Indica si utiliza el servicio de envios de SMS. (Valors SI/NO") = "SI" Then
                                envio_sms_supervisada = MessageBox.Show("Desea enviar SMS de aviso de Orden Supervisada a el/los Cliente/s?",
                                                                        "Mensaje OT Supervisada", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes
                            Else
                                envio_sms_supervisada = False
                            End If
                            If envio_sms_supervisada Then
                                clsServ.lst_Orden = Nothing
                                clsServ.lst_Orden.Add(clsServ.Orden)
                                msjRespuesta = clsServ.EnviarSMSOrdenSupervisada(clsServ.lst_Orden)
                            End If
                        End If
                    Else
                        ' Without equipment or vehicle, only the quote itself is saved, and no
                        ' order is generated.
                        clsPres.PersistirPresupuesto()
                    End If
                    clsPres.gettrn.Commit()
                    mostrarExito = True
                    ' The saved quote is exposed through Tag so a caller can read it after the
                    ' form closes.
                    Me.Tag = clsPres.Presupuesto
                Catch ex As Exception
                    ' Rolls back everything done since IniciarTrn, including any order created in
                    ' the same attempt.
                    clsPres.gettrn.Rollback()

                    ' After the rollback, each card payment's lot is looked up again. If the lot
                    ' is not found (id stays 0), both lot references on the payment are cleared so
                    ' a retry does not point at a missing lot.
                    For Each pag As pago In Cls.Factura.lst_Pago
                        If pag.PagoTarjeta.lote_id > 0 Then
                            Dim lot As New lote
                            lot.FillBylote(pag.PagoTarjeta.lote_id, Cls.getConn)
                            If lot.id = 0 Then
                                pag.PagoTarjeta.lote_id = 0
                                pag.PagoTarjeta.Lote_.id = 0
                            End If
                        End If

                    Next
                    Me.Enabled = True
                    FuncUtiles.CerrarBarraDeProgreso(msj)
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Jumps past the printing and confirmation, which only belong to a successful
                    ' save.
                    GoTo salir
                End Try

                FuncUtiles.CerrarBarraDeProgreso(msj)
                If mostrarExito Then
                    ' The quote is reloaded after the commit and its line list is cleared before
                    ' any report is printed.
                    clsPres.Presupuesto.Refresh()

                    clsPres.Presupuesto.lstPresupuestoLinea = Nothing
                    If usaEquipo Then
                        If generarOrden Then
                            clsServ.ImprimirOrdenEquipo(Me)
                        Else
                            If mostrarPrecios Then
                                clsPres.ImprimirPresupuestoConfigurado(Me, False, False)
                            End If
                        End If
                    ElseIf usaVehiculo Then
                        Dim tipoReporte As String = ""
                        Dim originalNameReporte As String = ""
                        ' Asks for the report type and returns it; the original report name comes
                        ' back through the second argument.
                        tipoReporte = modServicios.ClsPresupuesto.IngresarTipoReporte(Nothing, originalNameReporte)
                        ' With no report type chosen, nothing is printed, but the confirmation is
                        ' still shown.
                        If Not String.IsNullOrWhiteSpace(tipoReporte) Then
                        Dim imprimiSegunPlantilla As Boolean = False
                        Dim plantParam As modEntities.salutacion = salutacion.getPlantilla("PRESUPUESTO")
                        ' A "PRESUPUESTO" template with an id above 0 turns on the extra
                        ' template-based print.
                        If plantParam IsNot Nothing AndAlso plantParam.id > 0 Then imprimiSegunPlantilla = True
                        If generarOrden Then
                            ' With a plain order, the quote is printed first and then the order.
                            ' When a template exists, the order is printed a second time using it.
                            CType(clsPres, modServicios.ClsPresupuesto).ImprimirPresupuesto(False, False, False, tipoReporte, "PESOS")
                            clsServ.ImprimirOrdenNortario(False, True, False)
                            If imprimiSegunPlantilla Then
                                clsServ.ImprimirOrdenNortario(False, True, imprimiSegunPlantilla)
                            End If
                        Else
                            ' An agile order prints only the order here, then falls through to the
                            ' quote printing below.
                            If generarOrdenAgil Then
                                clsServ.ImprimirOrdenNortario(False, False, False)
                            End If
                            ' With prices hidden, one quote is printed, template-based when a
                            ' template exists. With prices shown, the quote is printed with its
                            ' third flag set, plus a template copy when one exists.
                            If Not mostrarPrecios Then
                                CType(clsPres, modServicios.ClsPresupuesto).ImprimirPresupuesto(imprimiSegunPlantilla, False, False, tipoReporte, "PESOS")
                            Else
                                CType(clsPres, modServicios.ClsPresupuesto).ImprimirPresupuesto(False, False, True, tipoReporte, "PESOS")
                                If imprimiSegunPlantilla Then
                                    CType(clsPres, modServicios.ClsPresupuesto).ImprimirPresupuesto(imprimiSegunPlantilla, False, True, tipoReporte, "PESOS")
                                End If
                            End If
                        End If
                        End If
                    Else
                        ' Sales that use neither equipment nor a vehicle always print the
                        ' configured quote.
                        clsPres.ImprimirPresupuestoConfigurado(Me, False, False)
                    End If
                    ' The confirmation shows the quote number that was just saved and stays above
                    ' other windows.
                    frmMje = New modFunciones.FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, clsPres.Presupuesto.nro_presupuesto, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
                    frmMje.TopMost = True
                    modEstilos.ClsEstilo.AplicarEstilo(frmMje, ClsVariablesSesion.Instancia)

                    ' Keeping the screen open starts the message timer, resets the sale for a new
                    ' operation and re-enables the form. Otherwise the form closes with an OK
                    ' result.
                    If dejarPantallaAbierta Then
                        tmrMje.Start()
                        frmMje.Show()
                        ReiniciarOperacionVenta()
                        Me.Enabled = True
                    Else
                        frmMje.Show()
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If

                End If

            End With
        End If
' Shared exit point for a declined confirmation and for a failed save.
salir:
    End Sub


End Class
