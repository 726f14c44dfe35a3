' Saves the current sale screen either as a quote or as a pre-invoice, each inside one database
' transaction. The quote path copies header fields from the form into Cls.Presupuesto, rebuilds
' its lines by grouping the sale lines, and checks equipment or vehicle data and the agile-order
' rules. It then persists the quote, may create work orders, and prints. The pre-invoice path
' checks required data, client block, payment forms and payments, then persists card lots and the
' pre-invoice and may update the linked quote. Both roll back on any exception, clear card lot ids
' whose lot no longer exists, and then either reset the screen for a new sale or close it with OK.
Option Compare Text

Imports modReportes
Imports modEntities.ClsPermisos
Imports modEntities
Imports System.Windows.Forms
Imports modStock
Imports System.Data.SqlClient
Imports modTarjeta
Imports modPermisos
Imports modFiscal
Imports modFunciones
Imports modEntidad
Imports modServicios
Imports modLogistica
Imports modTesoreria
Imports modImagenes
Imports modComunicacion
Imports modRecursos
Imports modVehiculo
Imports modProduccion
Imports modEntities.Persistencia
Imports Telerik.WinControls.UI
Imports modSeguridad

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' generarOrden creates a work order from the saved quote and generarOrdenAgil creates one
    ''' through the supervised path; both only apply when the screen uses equipment or vehicles.
    ''' Option Compare Text makes the string comparisons in this method case-insensitive, so a
    ''' parameter value of "si" counts as "SI".
    ''' </summary>
    Private Sub persistirPresupuesto(ByVal generarOrden As Boolean, ByVal generarOrdenAgil As Boolean)

        ' Captured before anything is saved, because the quote id changes once it is persisted; it
        ' decides whether rebuilt lines reuse stored ids.
        Dim esNuevo As Boolean = Cls.Presupuesto.id = 0
        Dim clsServ As New modLogistica.ClsServicios
        Dim frmAutorizar As modPermisos.FrmAutorizar
        Dim autorizado As Boolean = False

        ' Equipment or vehicle data is requested before the save confirmation, so the user fills
        ' it in even if they then answer No.
        If usaEquipo Then

            'Pedir Datos del Equipo
            PedirDatosEquipo(False, False, False)

        ElseIf usaVehiculo Then

            'Pedir Datos del Vehiculo
            PedirDatosVehiculo(False, False, False, False)
        End If

        ' All later work, including every validation and the transaction, happens only on Yes; the
        ' default button is No.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            With Cls.Presupuesto
                ' The quote number joins the point-of-sale text and the form number formatted by
                ' CerosAIzq to width 8; CInt throws if the number box does not hold an integer.
                .nro_presupuesto = cbxPtoVta.Text & "-" & modFunciones.FuncUtiles.CerosAIzq(CInt(txtNroFact.Text), 8, 0)
                .observaciones = txtObservacion.Text
                .entidad_id = CType(Cls.Factura.Cliente, entidad).id
                .Cliente = Cls.Factura.Cliente
                .forma_pago_id = cbxFormasPagoPres.SelectedValue
                ' Uses the date chosen on the form, unlike the pre-invoice, which stamps the
                ' current time.
                .fechahora = ClsMain.FechaHoraDB(dtpFecha.Value)

                ' The due date is stored as dd/MM/yyyy text, so 5 March 2024 becomes "05/03/2024".
                If cfg_Configuracion.Param_USA_VENCIMIENTO_EN_PRESUPUESTO Then
                    'Fecha de Vencimiento
                    .vVencimientoAdic = Format(dtpVencimiento.Value, "dd/MM/yyyy")
                End If

                .usuario_id = cbxVendedor.SelectedValue

                ' A hidden branch selector means no client branch applies, stored as 0.
                If cbxSucursalCliente.Visible Then
                    .cliente_sucursal_id = cbxSucursalCliente.SelectedValue
                Else
                    .cliente_sucursal_id = 0
                End If

                ' A hidden sale-condition combo stores an empty condition rather than a stale
                ' selection.
                If cbxCondicionVenta.Visible Then
                    .vCondicionVentaAdic = cbxCondicionVenta.Text
                Else
                    .vCondicionVentaAdic = ""
                End If

                If cfg_Configuracion.Param_ACTIVA_INDICAR_DIAS_VALIDEZ_PRESUPUESTO Then
                    'Se debe indicar los días de validez del presupuesto

                    Dim diasValidez As String = InputBox("Indicar dias de validez para el presupuesto", "Validez Presupuesto", cfg_Configuracion.Param_PRESUPUESTO_DIAS_VENCIMIENTO)
                    ' InputBox returns an empty string on Cancel, which is not numeric, so Cancel,
                    ' blank or "abc" all store the configured default; "15" stores 15.
                    If IsNumeric(diasValidez) Then
                        .setAdicional("DIAS_VALIDEZ", diasValidez)
                    Else
                        .setAdicional("DIAS_VALIDEZ", cfg_Configuracion.Param_PRESUPUESTO_DIAS_VENCIMIENTO)
                    End If

                End If

                .pto_vta_id = cbxPtoVta.SelectedValue
            End With

            ' Later checks read Cls.Presupuesto.lstPresupuestoLinea while lines are added through
            ' clsPres.Presupuesto, so both names are expected to refer to the same quote.
            clsPres.Presupuesto = Cls.Presupuesto
            ' Every line already in the quote is flagged "D" before the rebuilt lines are
            ' appended, so the list ends up holding the old lines flagged and one new line per
            ' group.
            For Each pl In clsPres.Presupuesto.lstPresupuestoLinea
                pl.EstadoFila = "D"c
            Next

            ' Sale lines that match on product, currency, promotion, service, work price, price
            ' list, price, description, discount and contract collapse into one quote line.
            For Each r In (From fl In Cls.Factura.lst_FacturaLinea
                           Group fl By producto_id = fl.vProducto.id, fl.moneda_id, fl.promocion_linea_id, fl.servicio_id, fl.trabajo_precio_id,
                               fl.vAdicListaPrecioId, fl.precio, fl.descripcion, fl.bonificacion, fl.contrato_id Into Group).ToList()

                clsPres.PresupuestoLinea = Nothing
                With clsPres.PresupuestoLinea
                    ' When editing an existing quote, each new line takes its id from the first
                    ' grouped sale line, so it maps back to that line's stored record. A line added
                    ' while editing has no stored record (empty text) and is saved as a new one.
                    If Not esNuevo Then
                        .id = Val(r.Group.First().np_id_auxiliar)
                    End If
                    ' Example: two lines of the same product at price 100 with quantities 2 and 3
                    ' become one line with quantity 5.
                    .cantidad = r.Group.Sum(Function(x) x.cantidad)
                    .producto_id = r.producto_id
                    .Producto = r.Group.First().vProducto
                    .descripcion = r.descripcion
                    .moneda_id = r.moneda_id
                    .precio = r.precio
                    ' Discount is part of the grouping key, so every line in a group has the same
                    ' value; two lines with discount 5 give a summed descuento of 10.
                    .descuento = r.Group.Sum(Function(x) x.bonificacion)
                    .promocion_linea_id = r.promocion_linea_id
                    .servicio_id = r.servicio_id
                    .trabajo_precio_id = r.trabajo_precio_id
                    .contrato_id = r.contrato_id
                    ' Product object and extra data come from the first line of the group only.
                    .adicionales = r.Group.First().adicionales
                End With
                clsPres.Presupuesto.lstPresupuestoLinea.Add(clsPres.PresupuestoLinea)
            Next

            ' All checks from here to the transaction can exit early; the header and rebuilt lines
            ' already set on the quote stay in memory when that happens.
            If usaEquipo Then

                ' permiteSinEquipo decides whether saving can continue with no equipment for the
                ' requested order type; False ends the save.
                If Not permiteSinEquipo(generarOrden, generarOrdenAgil) Then
                    Exit Sub
                End If

                ' The equipment condition survey is offered only when the screen asks for it or an
                ' order is being generated, and only if equipment data is loaded but its state is
                ' not.
                If cargarEstadoEquipo Or (generarOrden OrElse generarOrdenAgil) Then
                    If Cls.Presupuesto.Equipo.vDatosCargados AndAlso Not Cls.Presupuesto.EquipoEstadoPresupuesto.Equipo_estado.vDatosCargados Then
                        If mostrarPrecios Then
                            'Pedir relevamiento del equipo
                            btnEstadoEquipo_Click(Nothing, Nothing)
                        End If
                    End If
                End If

                If generarOrdenAgil Then
                    'Validaciones adicionales

                    frmAutorizar = New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "ORDEN AGIL DESDE PRESUPUESTO")
                    ' A user who already holds this permission skips the dialog; otherwise someone
                    ' must authorize in FrmAutorizar, and its Tag supplies the supervising user
                    ' when the order is generated.
                    autorizado = usuario_autorizado.EstaAutorizado("ORDEN AGIL DESDE PRESUPUESTO")

                    If Not autorizado Then
                        If frmAutorizar.ShowDialog() <> DialogResult.OK Then
                            Exit Sub
                        End If
                    End If


                    ' An agile order needs a real client; id 0 means none was chosen.
                    If Cls.Presupuesto.Cliente.id = 0 Then
                        MessageBox.Show("El Presupuesto para Orden Ágil requiere que se seleccione el cliente. Por favor seleccione uno.", "Falta Indicar Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Stock is checked only for lines with a product (producto_id > 0), so a quote
                    ' made only of services skips the check.
                    If Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.producto_id > 0) Then
                        If Not clsPres.CargarProductoStock(Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.producto_id > 0)) Then
                            MessageBox.Show("No puede aceptar el presupuesto y generar la orden agil porque no hay stock de algunos productos." & vbCrLf & "Revise el presupuesto por favor.", "Falta Stock", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If

                End If

            ElseIf usaVehiculo Then

                ' permiteSinVehiculo decides whether saving can continue with no vehicle for the
                ' requested order type; False ends the save.
                If Not permiteSinVehiculo(generarOrden, generarOrdenAgil) Then
                    Exit Sub
                End If

                ' Unlike the equipment branch, the vehicle survey is offered on every save, not
                ' only when an order is requested.
                If Cls.Presupuesto.Vehiculo.vDatosCargados AndAlso Not Cls.Presupuesto.VehiculoEstadoPresupuesto.Vehiculo_estado.vDatosCargados Then
                    If mostrarPrecios Then
                        'Pedir relevamiento del vehiculo
                        btnVueltaAuto_Click(Nothing, Nothing)
                    End If
                End If

                If generarOrdenAgil Then
                    'Validaciones adicionales

                    frmAutorizar = New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "ORDEN AGIL DESDE PRESUPUESTO")
                    autorizado = usuario_autorizado.EstaAutorizado("ORDEN AGIL DESDE PRESUPUESTO")

                    If Not autorizado Then
                        If frmAutorizar.ShowDialog() <> DialogResult.OK Then
                            Exit Sub
                        End If
                    End If


                    If Cls.Presupuesto.Cliente.id = 0 Then
                        MessageBox.Show("El Presupuesto para Orden Ágil requiere que se seleccione el cliente. Por favor seleccione uno.", "Falta Indicar Cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' And evaluates both sides, so CargarProductoStock runs even when no line has
                    ' a product, then on an empty list; the save stops only when product lines
                    ' exist and the stock check fails.
                    If Cls.Presupuesto.lstPresupuestoLinea.Exists(Function(x) x.producto_id > 0) And Not clsPres.CargarProductoStock(Cls.Presupuesto.lstPresupuestoLinea.FindAll(Function(x) x.producto_id > 0)) Then
                        MessageBox.Show("No puede aceptar el presupuesto y generar la orden agil porque no hay stock de algunos productos." & vbCrLf & "Revise el presupuesto por favor.", "Falta Stock", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                End If
            End If

            ' The form stays disabled and the progress bar open until the transaction ends; the
            ' error handler undoes both before returning.
            Dim frmBar As System.Windows.Forms.Form = modFunciones.FuncUtiles.CargarBarraDeProgreso("Guardando datos. Espere por favor...")
            Me.Enabled = False
            Dim guardado As Boolean = False

            ' Persisting the quote, generating orders and sending SMS all run before Commit, so an
            ' exception in any of them, including the SMS send, rolls the whole save back.
            clsPres.IniciarTrn()
            Try

                If usaEquipo Then

                    clsPres.PersistirPresupuestoEquipo()
                    If generarOrden Then
                        clsServ.GenerarOrdenTrabajoDirecta(clsPres.Presupuesto)
                    End If
                    If generarOrdenAgil Then

                        ' The supervising user is the session user when already authorized,
                        ' otherwise the user returned through the authorization form's Tag.
                        If autorizado Then
                            clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, ClsVariablesSesion.Instancia.Usuario)
                        Else
                            clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, CType(frmAutorizar.Tag, log).Usuario)
                        End If

                        ' The parameter defaults to "NO"; SMS is offered only when it reads SI.
                        If (parametro.GetValor("USA_SMS_ORDEN_SUPERVISADA", "NO", "Indica si utiliza el servicio de envios de SMS. (Valors SI/NO") = "SI") Then
                            If MessageBox.Show("Desea enviar SMS de aviso de Orden Supervisada a el/los Cliente/s?", "Mensaje OT Supervisada", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                                ' The order list is cleared and given only the order just
                                ' generated, so the SMS goes out for this order alone.
                                clsServ.lst_Orden = Nothing
                                clsServ.lst_Orden.Add(clsServ.Orden)
                                clsServ.EnviarSMSOrdenSupervisada(clsServ.lst_Orden)
                            End If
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
                            clsServ.GenerarOrdenTrabajoDirectaYSupervisar(clsPres.Presupuesto, CType(frmAutorizar.Tag, log).Usuario)

                        End If

                        If (parametro.GetValor("USA_SMS_ORDEN_SUPERVISADA", "NO", "Indica si utiliza el servicio de envios de SMS. (Valors SI/NO") = "SI") Then
                            If MessageBox.Show("Desea enviar SMS de aviso de Orden Supervisada a el/los Cliente/s?", "Mensaje OT Supervisada", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                                ' The list is cleared and given only the order just generated, so
                                ' the SMS goes out for this order alone.
                                clsServ.lst_Orden = Nothing
                                clsServ.lst_Orden.Add(clsServ.Orden)
                                clsServ.EnviarSMSOrdenSupervisada(clsServ.lst_Orden)
                            End If
                        End If

                    End If

                Else
                    clsPres.PersistirPresupuesto()
                End If

                ' Reached only when every step above succeeded; guardado gates all printing and
                ' the success message.
                clsPres.gettrn.Commit()
                guardado = True
                ' The saved quote is exposed through Tag for whoever opened this form.
                Me.Tag = clsPres.Presupuesto
            Catch ex As Exception
                ' After rollback the card lot ids held in memory may point to lots that were never
                ' kept.
                clsPres.gettrn.Rollback()

                ' For each card payment with a lot id, the lot is reloaded; if none is found the
                ' id is reset to 0 so a retry does not refer to a lot the rollback removed.
                For Each pg As pago In Cls.Factura.lst_Pago
                    If pg.PagoTarjeta.lote_id > 0 Then
                        'Si hay lote tengo que validar que exista, ya que pude haberse generado dentro de una transaccion que luego hizo rollback
                        Dim loteTemp As New modEntities.lote
                        loteTemp.FillBylote(pg.PagoTarjeta.lote_id, Cls.getConn)
                        If loteTemp.id = 0 Then
                            pg.PagoTarjeta.lote_id = 0
                            pg.PagoTarjeta.Lote_.id = 0
                        End If
                    End If
                Next
                Me.Enabled = True
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBar)
                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Exit Sub
            End Try

            ' The progress bar closes here only on success, because the error path closes it and
            ' returns.
            modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBar)
            If guardado Then

                ' The quote is reloaded after commit and its line list cleared before printing.
                clsPres.Presupuesto.Refresh()
                clsPres.Presupuesto.lstPresupuestoLinea = Nothing

                ' Equipment prints the work order when one was generated, otherwise the configured
                ' quote only when prices are shown.
                If usaEquipo Then

                    If generarOrden Then
                        clsServ.ImprimirOrdenEquipo(Me)
                    ElseIf mostrarPrecios Then
                        clsPres.ImprimirPresupuestoConfigurado(Me, False, False)
                    End If

                ElseIf usaVehiculo Then
                    Dim tipoPresupuesto As String = ""
                    Dim imprimePresupuestoDirecto As Boolean
                    Dim plantilla As salutacion

                    ' The quote is already committed at this point. A blank report type only
                    ' skips printing.
                    tipoPresupuesto = modServicios.ClsPresupuesto.IngresarTipoReporte(Nothing, "")

                    If Not String.IsNullOrWhiteSpace(tipoPresupuesto) Then

                    imprimePresupuestoDirecto = False

                    ' A "PRESUPUESTO" template with id above 0 switches on direct printing for the
                    ' extra copies below.
                    plantilla = salutacion.getPlantilla("PRESUPUESTO")

                    If Not plantilla Is Nothing AndAlso plantilla.id > 0 Then
                        imprimePresupuestoDirecto = True
                    End If

                    ' With a work order, the quote prints without direct mode, then the order,
                    ' then a second order print in direct mode when the template exists.
                    If generarOrden Then
                        'Se imprime orden de trabajo
                        clsPres.ImprimirPresupuesto(False, , , tipoPresupuesto)

                        clsServ.ImprimirOrdenNortario(False, True)
                        If imprimePresupuestoDirecto Then
                            clsServ.ImprimirOrdenNortario(False, True, imprimePresupuestoDirecto)
                        End If

                    Else
                        ' Without a standard order, the agile order prints if generated, then the
                        ' quote: once with the direct flag when prices are hidden, or once
                        ' normally plus once direct when prices are shown and the template exists.
                        If generarOrdenAgil Then
                            'Se imprime orden agil
                            clsServ.ImprimirOrdenNortario(False, False)

                        End If
                        'Se imprime presupuesto de vueltas
                        If Not mostrarPrecios Then
                            clsPres.ImprimirPresupuesto(imprimePresupuestoDirecto, , , tipoPresupuesto)
                        Else
                            clsPres.ImprimirPresupuesto(False, , True, tipoPresupuesto)

                            If imprimePresupuestoDirecto Then
                                clsPres.ImprimirPresupuesto(imprimePresupuestoDirecto, , True, tipoPresupuesto)
                            End If
                        End If

                    End If
                    End If
                Else
                    ' Screens without equipment or vehicles always print the configured quote.
                    clsPres.ImprimirPresupuestoConfigurado(Me, False, False)
                End If

                ' The success notice shows the saved quote number and stays on top of the form.
                frmMje = New modFunciones.FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, clsPres.Presupuesto.nro_presupuesto, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
                frmMje.TopMost = True
                modEstilos.ClsEstilo.AplicarEstilo(frmMje, modEntities.ClsVariablesSesion.Instancia)

                ' Leaving the screen open starts tmrMje, resets the sale for a new entry and
                ' re-enables the form; otherwise the notice shows non-modally and the form closes
                ' with OK.
                If dejarPantallaAbierta Then
                    tmrMje.Start()
                    frmMje.Show()
                    ReiniciarOperacionVenta()
                    Me.Enabled = True
                Else
                    frmMje.Show()
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Has an event-handler signature because sender and e are passed on to ControlarPagos.
    ''' </summary>
    Private Sub persistirPrefactura(sender As Object, e As EventArgs)

        ' And evaluates before AndAlso here, so ValidateChildren always runs even with no rows;
        ' the confirmation appears only when validation passes and the grid has at least one line.
        If Me.ValidateChildren And dgvLineas.RowCount > 0 AndAlso MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            If Not ControlarDatosObligatorios() Then
                Exit Sub
            End If

            ' A blocked client on a VENTA stops the save; ClsCliente.EstaBloqueado is called with
            ' the client before exiting.
            If Cls.Factura.tipo_factura = "VENTA" AndAlso Not Cls.Factura.Cliente Is Nothing AndAlso Cls.Factura.Cliente.id > 0 AndAlso Cls.Factura.Cliente.EstaBloqueado() Then
                'Control de estado de bloqueo de Cliente
                ClsCliente.EstaBloqueado(Cls.Factura.Cliente)

                Exit Sub
            End If

            If ControlarFormasPagoCargadas() Then

                With Cls.Prefactura

                    ' The pre-invoice is stamped with the current time from ClsMain, not the form
                    ' date.
                    .fecha = ClsMain.FechaHora
                    ' The number joins the point-of-sale text and the form number formatted by
                    ' CerosAIzq to width 8, as for quotes.
                    .nro_prefactura = cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0")
                    .usuario_id = cbxVendedor.SelectedValue
                    .entidad_id = Cls.Factura.entidad_id

                    ' The registering user is set only when empty, so editing an existing
                    ' pre-invoice keeps the user who first registered it.
                    If .usuario_registra_id = 0 Then
                        .usuario_registra_id = ClsVariablesSesion.Instancia.Usuario.id
                    End If
                    .observaciones = txtObservacion.Text
                    .adicionales = Cls.Factura.adicionales
                    ' The extra date is set only for a new pre-invoice (id 0) and left unchanged
                    ' on edits.
                    If .id = 0 Then
                        .vFechahoraAdic = .fecha
                    End If
                    .sucursal_id = Cls.Factura.sucursal_id
                    .tipo_factura = Cls.Factura.tipo_factura
                    ' The row state comes from the current sale, so the pre-invoice is saved in
                    ' the same mode as the sale.
                    .EstadoFila = Cls.Factura.EstadoFila

                    If cbxSucursalCliente.Visible Then
                        .vIdClienteSucAdic = cbxSucursalCliente.SelectedValue
                    Else
                        .vIdClienteSucAdic = 0
                    End If

                    If cbxCondicionVenta.Visible Then
                        .vCondicionVentaAdic = cbxCondicionVenta.Text
                    Else
                        .vCondicionVentaAdic = ""
                    End If

                    'Controlar Pagos
                    If Not ControlarPagos(sender, e) Then
                        'no continuar
                        Exit Sub
                    End If

                    ' Credit-note lines are linked to their invoice lines before the transaction
                    ' opens.
                    If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        Cls.VincularLineasFacturaNC()
                    End If

                    Dim frmBar As System.Windows.Forms.Form = modFunciones.FuncUtiles.CargarBarraDeProgreso("Guardando datos. Espere por favor...")
                    Me.Enabled = False
                    Dim msgError As String = ""
                    Dim guardado As Boolean = False

                    ' Card lots are persisted before the pre-invoice in the same transaction, so a
                    ' failure in either rolls both back.
                    Cls.IniciarTrn()
                    Try
                        Cls.PersistirLotesTarjetas()
                        Cls.PersistirPrefactura(msgError, esPreNC)
                        ' The loaded quote is updated only when one exists and belongs to the same
                        ' entity as the pre-invoice.
                        If Cls.Presupuesto.id > 0 AndAlso Cls.Presupuesto.entidad_id = Cls.Prefactura.entidad_id Then
                            Cls.UpdatePresupuestoPrefacturado()
                        End If
                        Cls.gettrn.Commit()
                        guardado = True
                    Catch ex As Exception
                        ' After rollback the card lots created in this transaction may be gone, so
                        ' each lot id is rechecked and reset to 0 when the lot no longer exists; a
                        ' retry then creates it again.
                        Cls.gettrn.Rollback()

                        For Each pg As pago In Cls.Factura.lst_Pago
                            If pg.PagoTarjeta.lote_id > 0 Then
                                'Si hay lote tengo que validar que exista, ya que pude haberse generado dentro de una transaccion que luego hizo rollback
                                Dim loteTemp As New modEntities.lote
                                loteTemp.FillBylote(pg.PagoTarjeta.lote_id, Cls.getConn)
                                If loteTemp.id = 0 Then
                                    pg.PagoTarjeta.lote_id = 0
                                    pg.PagoTarjeta.Lote_.id = 0
                                End If
                            End If
                        Next
                        Me.Enabled = True
                        modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBar)
                        MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End Try

                    modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBar)
                    If guardado Then

                        ' msgError is read back after commit: a non-empty value means the save
                        ' succeeded locally but the web stock upload failed, and the save still
                        ' counts as done.
                        If Not String.IsNullOrWhiteSpace(msgError) Then
                            MessageBox.Show("El stock se actualizó en el sistema, pero no se pudo subir al sistema de Venta Web." & vbCrLf & msgError)
                        End If

                        frmMje = New modFunciones.FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, Cls.Prefactura.nro_prefactura, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
                        frmMje.TopMost = True
                        modEstilos.ClsEstilo.AplicarEstilo(frmMje, modEntities.ClsVariablesSesion.Instancia)

                        ' The pre-invoice receipt prints only when the configuration asks for it,
                        ' before the screen resets or closes.
                        If cfg_Configuracion.Param_IMPRIME_COMPROBANTE_PREFACTURA Then
                            Cls.ImprimirComprobantePrefactura()
                        End If

                        If dejarPantallaAbierta Then
                            tmrMje.Start()
                            frmMje.Show()
                            ReiniciarOperacionVenta()
                            Me.Enabled = True
                        Else
                            ' Unlike the quote path, the notice is modal here, so the form closes
                            ' only after the user dismisses it.
                            frmMje.ShowDialog()
                            Me.DialogResult = DialogResult.OK
                            Me.Close()
                        End If

                    End If

                End With
            End If
        End If

    End Sub
End Class
