' Generates sales invoices for a range of numbers and voids them inside one transaction, and also
' voids existing invoices after permission and cash-register checks. For each number,
' crearFacturaAAnular builds the invoice in the shared Factura field, persistirFacturaAAnular
' writes it, and the transactional AnularFactura overload voids it, so those three calls must run
' in that order. AnularFactura either works inside a caller's transaction, leaving commit and
' rollback to the caller, or opens and settles its own session transaction. Option Compare Text
' makes every string comparison here case-insensitive, including the "CTA CTE", "VENTA" and
' empty-motive checks.
Option Compare Text
Imports modEntities
Imports modProduccion
Imports modStock
Imports MySql.Data.MySqlClient
Imports modFunciones
Imports modTesoreria
Imports modServicios
Imports modPermisos
Imports modEstilos
Imports System.Windows.Forms

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Anulación de Facturas"

    ''' <summary>
    ''' Every number from nroDesde to nroHasta, inclusive, is handled in one transaction, so any
    ''' exception rolls back the whole range and only an error message is shown. If nroDesde is
    ''' greater than nroHasta the loop does nothing and an empty transaction is committed.
    ''' </summary>
    Public Sub GenerarYAnularFacturas(tipo As String, ptoVta As pto_vta, nroDesde As Integer, nroHasta As Integer, fechaAnulacion As Date, motivoAnulacion As String)
        ' Reset so that lstFactura holds only the invoices from this run.
        lstFactura = New List(Of factura)

        Dim lstNroError As New List(Of Integer)
        Dim resp As Boolean = False

        ' This transaction is passed to AnularFactura as _tran, so that method neither commits nor
        ' rolls back; it rethrows instead, and the Catch below undoes every number.
        Me.IniciarTrn()
        Try
            For nuevoNro = nroDesde To nroHasta
                'Crear Factura y Completar sus datos
                If Not crearFacturaAAnular(tipo, ptoVta, nuevoNro, fechaAnulacion) Then
                    lstNroError.Add(nuevoNro)
                    ' A number that already exists is skipped, not treated as an error. With a
                    ' range of 1 to 5 where 3 already exists, 3 goes to lstNroError and the other
                    ' four are generated and voided.
                    Continue For 'Para el caso que ya estuviera generada. 
                End If

                'Persistir Factura
                persistirFacturaAAnular(fechaAnulacion)

                'Anular la Factura
                AnularFactura(0, motivoAnulacion, Me.gettrn)
                ' The void's process record is stamped with fechaAnulacion and updated in the same
                ' transaction, so it carries the requested date. A non-empty motivoAnulacion
                ' avoids the motive dialog inside AnularFactura.
                Factura.ProcesoAnulacion.fechahora = fechaAnulacion
                Factura.ProcesoAnulacion.UpdateConFecha(Me.getConn, Me.gettrn)


                'Agrego la case Factura al Lista
                lstFactura.Add(Me.Factura)
            Next

            ' The commit happens only once every number in the range has been processed.
            Me.gettrn.Commit()
            resp = True

        Catch ex As Exception
            Me.gettrn.Rollback()
            MessageBox.Show(My.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' The summary appears only after a commit. For example, two generated and one skipped
        ' gives both the count sentence and the list of existing numbers.
        If resp Then
            Dim strResp As String = ""
            If lstFactura.Count > 0 Then strResp = "Se generaron y anularon " & lstFactura.Count & " facturas. "
            If lstNroError.Count > 0 Then strResp &= vbCrLf & "No se generaron los siguientes números porque ya existían las facturas: " & String.Join(", ", lstNroError)
            MessageBox.Show(My.Resources.EXITO_GUARDAR & vbCrLf & strResp, "Atención", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the Factura field with a new in-memory invoice for one number. It returns False
    ''' before adding any line or payment when get_nroRepetido reports the number as taken.
    ''' </summary>
    Private Function crearFacturaAAnular(tipo As String, vPtoVta As pto_vta, nuevoNro As Integer, fechaAnulacion As Date) As Boolean
        Factura = New factura
        With Factura
            .entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
            .fecha = fechaAnulacion
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            'Realizar la carga de la Factura 
            .nro_factura = vPtoVta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(nuevoNro, 8)
            .observacion = "Factura Anulada por Vencimiento"
            .tipo = tipo
            .tipo_factura = "VENTA"
            .pto_vta_id = vPtoVta.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True

            If Not .get_nroRepetido() Then
                Dim facturaLinea As New factura_linea
                ' The parameter must be a numeric account. Otherwise an exception is thrown, and
                ' in GenerarYAnularFacturas that aborts the whole range.
                Dim cuentaCero As String = parametro.GetValor("CUENTA AJUSTE FACTURA CERO", , "Cuenta que permite identificar el concepto para ajuste de facturas de importe cero.")
                If String.IsNullOrWhiteSpace(cuentaCero) OrElse Not IsNumeric(cuentaCero) Then Throw New Exception("No está configurado el parámetro 'CUENTA AJUSTE FACTURA CERO'")
                ' The service is found by matching its account to the parameter, and a missing or
                ' zero-id service stops the run.
                facturaLinea.Servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.cuenta = cuentaCero)
                If facturaLinea.Servicio Is Nothing OrElse facturaLinea.Servicio.id = 0 Then Throw New Exception("No se encontró el servicio para la cuenta " & cuentaCero)
                facturaLinea.servicio_id = facturaLinea.Servicio.id
                facturaLinea.moneda_id = 1
                ' One line of quantity 1 at 0.01 with VAT 21 and moneda_id 1 gives the invoice a
                ' non-zero total.
                facturaLinea.precio = 0.01
                facturaLinea.iva = 21
                facturaLinea.descripcion = .observacion
                facturaLinea.cantidad = 1
                .lst_FacturaLinea.Add(facturaLinea)

                ' The payment method must be of type CTA CTE and applicable to clients.
                Dim fp As forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "CTA CTE" And x.aplicable.ToUpper.Contains("CLIENTE"))
                If fp Is Nothing Then Throw New Exception("No se encontró la forma de pago para Cuenta Corriente de Cliente.")
                Dim p As New pago
                p.forma_pago_id = fp.id
                ' v_TotalFactura is read after the line was added above, so the payment matches
                ' that line's total.
                p.importe = .v_TotalFactura
                Dim pCta As New pago_ctacte
                pCta.cuotas = 1
                pCta.comprobante = .nro_factura
                pCta.vencimiento = fechaAnulacion
                ' The payment and its current-account detail reference each other before being
                ' added to the invoice.
                p.PagoCtaCte = pCta
                pCta.Pago = p
                .lst_Pago.Add(p)
            Else
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Writes the invoice built by crearFacturaAAnular with the session transaction. Database
    ''' errors surface as exceptions, since the function returns True whenever it finishes.
    ''' </summary>
    Private Function persistirFacturaAAnular(fechaAnulacion As Date) As Boolean
        Dim resp As Boolean
        Dim lstMonedas As New List(Of moneda)

        With Factura
            'Seteamos el proceso
            .Proceso = New proceso("FACTURA VENTA", .nro_factura, fechaAnulacion, "")
            .Proceso.fechahora = fechaAnulacion
            ' The process is inserted first because its id is needed by both the invoice and the
            ' payments.
            .proceso_id = .Proceso.InsertConFecha(Me.getConn, Me.gettrn)
            'Persiste Factura 
            .Insert(Me.getConn, Me.gettrn)

            'Persiste Lineas
            For Each fl In .lst_FacturaLinea
                ' Each line gets the invoice id assigned by the Insert above, and each distinct
                ' currency of the lines is collected for the accounting entries.
                fl.factura_id = .id
                fl.Insert(Me.getConn, Me.gettrn)

                'Actualizo la Lista de Moneda para la VentaContable
                If Not lstMonedas.Exists(Function(mo) mo.id = fl.Moneda.id) Then lstMonedas.Add(fl.Moneda)
            Next

            'Persiste Medios de Cobro
            For Each p In .lst_Pago
                ' Payments need both the invoice id and the process id before they are inserted.
                p.factura_id = .id
                p.proceso_id = .proceso_id
                p.Insert(Me.getConn, Me.gettrn)

                ' Only current-account payments get a pago_ctacte row, which needs the payment id
                ' just assigned.
                If p.Forma_pago.tipo = "CTA CTE" Then
                    p.PagoCtaCte.pago_id = p.id
                    p.PagoCtaCte.Insert(Me.getConn, Me.gettrn)
                End If
            Next
        End With

        'Hago los asientos contables por Moneda
        For Each mo In (From a In lstMonedas Group By id = a.id Into Group).Select(Function(a) a.Group.First).ToList 'Agrupo por Id de Moneda
            ' One accounting entry is created per distinct currency id, so lines in a single
            ' currency produce one entry.
            ClsVentaContable.VentaContable(Me.Factura, mo)
        Next

        resp = True
        Return resp
    End Function


    ''' <summary>
    ''' Returns False when the user lacks ANULAR_FACTURA_VENTA. When cash control is in use, it also
    ''' returns False if the branch has no valid cash operation. Otherwise that operation's id, or
    ''' 0, is passed on, and the void runs in its own transaction with a motive prompt.
    ''' </summary>
    Public Function AnularFacturaControles(factura As factura) As Boolean
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR_FACTURA_VENTA") Then

            Me.Factura = factura
            If caja.UsaControlDeCaja Then    'A Futuro se validará si la Factura de Venta tiene asociada una Forma de Cobro Efectivo
                'Se identifica el CajaOperacion del día para luego anular la Factura o Facturas
                Dim cajaOp As caja_operacion = ClsCaja.OperacionQueAfectaACaja(ClsVariablesSesion.Instancia.Sucursal)
                If cajaOp Is Nothing OrElse cajaOp.id = 0 Then
                    Return False
                Else
                    Return AnularFactura(cajaOp.id)
                End If
            Else
                Return AnularFactura()
            End If

        Else
            'El usuario con el que Anular la Factura no está autorizado
            Return False
        End If
    End Function
    ''' <summary>
    ''' Uses cash operation 0 when cash control is off.
    ''' </summary>
    Private Function AnularFactura() As Boolean
        Return AnularFactura(0)
    End Function
    ''' <summary>
    ''' The empty motive makes the full overload ask for one in a dialog.
    ''' </summary>
    Private Function AnularFactura(cajaOpId As Integer) As Boolean
        Return AnularFactura(cajaOpId, "")
    End Function
    ''' <summary>
    ''' Refuses to void when the invoice is linked to credit notes. The motive is taken from the
    ''' argument or from a dialog, and cancelling that dialog returns False before any transaction
    ''' starts.
    ''' </summary>
    Private Function AnularFactura(cajaOpId As Integer, ByRef motivoAnulacion As String, Optional ByRef _tran As MySqlTransaction = Nothing) As Boolean
        Dim resp As Boolean

        'verifica que la factura no este asociada a una Nota de Credito
        If (Factura.v_isHaveNotaCredito) Then
            If Factura.vLstNotaCredito.Any Then
                Dim nro As String = Factura.vNroNotaCredito
                MessageBox.Show(String.Format("La Factura está asociada a la Nota de Crédito Nro: {0}. Primero debe eliminar/anular la NC para poder continuar.", nro))
                Return False
            End If
        End If

        Dim motivo As String = motivoAnulacion
        If motivo = "" Then
            Dim frmIng As New FrmIngresar("Indique el motivo de la anulación.", "Motivo", "", "V")
            ClsEstilo.AplicarEstilo(frmIng)
            If frmIng.ShowDialog() = DialogResult.OK Then
                motivo = frmIng.Tag
            Else
                Return False
            End If
        End If

        Using _cmd As New MySqlCommand()
            ' A session transaction starts only when no _tran is given. In this method _tran only
            ' decides who commits and who rolls back.
            If _tran Is Nothing Then ClsVariablesSesion.Instancia.IniciarTrn()
            Dim strDelicoin As String = ""
            Dim trnCerrada As Boolean = False

            Try
                Dim depActual As New deposito
                Dim depOrden As New deposito
                ' Only branch deposits whose sector type is VENTA are offered as return deposits.
                Dim lstDepositos As List(Of deposito) = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA").Select(Function(d) d).ToList        'Para optimizar elementos a traer de la BD
                Dim depDevolucion As New deposito

                Dim hayOrdenEntrega As Boolean = Factura.v_TieneOrdenDeEntrega
                Dim estadoOrdenTrabajo As String = ""
                ' Stock and order handling applies only when vRealAdic is set and some line
                ' carries a stock product or a product with a deposit. Otherwise no deposit or
                ' order state is chosen.
                If Me.Factura.vRealAdic AndAlso Me.Factura.lst_FacturaLinea.Exists(Function(x) x.producto_stk_id > 0 OrElse (x.producto_id > 0 AndAlso x.deposito_id > 0)) Then
                    ' First case: some line's product has an associated order, and there is no
                    ' last prefactura.
                    If Me.Factura.lst_FacturaLinea.Exists(Function(x) x.vProductoTieneOrdenAsociada) AndAlso (Me.Factura.vUltimaPrefactura Is Nothing OrElse Me.Factura.vUltimaPrefactura.id = 0) Then
                        '-------------------------------------------------------------------------------
                        'Hay Ordenes de Trabajo Asociadas a los PRODUCTOS IMPORTABLES sin Prefactura. 
                        '-------------------------------------------------------------------------------
                        If Me.Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_stk_id > 0 Or l.producto_id > 0).Exists(Function(x) x.vProductoTieneOrdenAsociada = False) Then
                            ' Some product lines have no order, so a return deposit is requested
                            ' for them first, and then the order question is asked. Cancelling
                            ' returns False, and the Finally block rolls back a self-owned
                            ' transaction.
                            Dim frmIng As New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin orden trabajo asociada.", "Depósito", lstDepositos, "id", "v_NombreDesc")
                            If frmIng.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                depDevolucion = frmIng.Tag
                            Else
                                Return False
                            End If
                            If Not anularFacOTAsociada(depActual, estadoOrdenTrabajo, hayOrdenEntrega, lstDepositos) Then Return False
                        Else
                            ' When every product line has an order, a sale asks the order
                            ' question. A credit note whose order is SUPERVISADA uses
                            ' DepositoOrden and marks the order ENTREGADA.
                            If Factura.tipo_factura = "VENTA" Then
                                If Not anularFacOTAsociada(depActual, estadoOrdenTrabajo, hayOrdenEntrega, lstDepositos) Then Return False
                            ElseIf Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Me.Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0).Orden.v_Estado = "SUPERVISADA" Then
                                depActual = Me.DepositoOrden
                                estadoOrdenTrabajo = "ENTREGADA"
                            End If
                        End If

                    ElseIf Not (Me.Factura.vUltimaPrefactura Is Nothing) AndAlso Me.Factura.vUltimaPrefactura.id > 0 Then
                        '-------------------------------------------------------------------------------
                        'Hay Prefactura Asociada a los PRODUCTOS IMPORTABLES con o sin Ordenes de Trabajo Asociada. 
                        '-------------------------------------------------------------------------------
                        Dim strOT As String = ""
                        ' Second case: there is a prefactura, which stays pending to be invoiced,
                        ' and any linked order goes back to SUPERVISADA.
                        If Me.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then strOT = "La OT asociada se colocará en estado Supervisada."

                        If MessageBox.Show($"La Factura tiene asociada la Prefactura Nro {Me.Factura.vUltimaPrefactura.v_PrefijoNro}, la misma quedará pendiente a facturar. " & strOT, "Atención", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.OK Then
                            estadoOrdenTrabajo = "SUPERVISADA"

                            ' Products not covered by the prefactura still need a return deposit
                            ' chosen by the user.
                            If Me.Factura.lst_FacturaLinea.FindAll(Function(l) l.producto_id > 0 Or l.producto_stk_id > 0).Exists(Function(x) x.vProductoTienePrefacturaAsociada = False) Then
                                Dim frmIng As New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin prefactura asociada.", "Depósito", lstDepositos, "id", "v_NombreDesc")
                                If frmIng.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                    depDevolucion = frmIng.Tag
                                Else
                                    Return False
                                End If
                            End If

                            'carga los depositos nuevos
                            If Me.Factura.vUltimaPrefactura.tipo_factura = "VENTA" Then
                                ' The reserved-stock deposit is read per branch, defaulting to
                                ' "51", and must be one of the branch's deposits. Otherwise the
                                ' exception rolls the void back.
                                Dim idDepReservados = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                                If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = idDepReservados) Then Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                                depOrden = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.id = idDepReservados)

                            End If

                        Else
                            Return False

                        End If

                    Else
                        '-------------------------------------------------------------------------------
                        'Sin Prefactura ni Ordenes de Trabajo Asociada
                        '-------------------------------------------------------------------------------

                        If Not anularFacSinOTAsociada(depDevolucion, estadoOrdenTrabajo, hayOrdenEntrega, lstDepositos) Then Return False


                    End If
                End If

                'anula la factura                 
                AnularFactura(depActual.id, depDevolucion.id, hayOrdenEntrega, cajaOpId, motivo, depOrden.id, strDelicoin)

                'Verifico si tiene alguna ODT asociada a reanudarlas, ya sea que se anula en forma independiente
                If Me.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                    ' Orders from non-service lines are grouped by orden_id, so each order is
                    ' reverted once. For example, three lines on one order produce a single
                    ' VolverEstadoAnterior call.
                    Dim cOrden As New modServicios.ClsServicios()
                    'Agrupamos las Lineas de Facturas por la Orden para devolverlas al estado anterior, evita que haya datos duplicados
                    '    Cuya asociación se la ha eliminado.
                    For Each o In (From fl In Me.Factura.lst_FacturaLinea
                                  Where fl.orden_id > 0 And fl.servicio_id = 0
                                  Group By orden_id = fl.orden_id Into Group).
                                  Select(Function(a) a.Group.First.Orden).
                                  ToList
                        ' The state stays empty when no branch above chose one, and then orders
                        ' are left unchanged.
                        If estadoOrdenTrabajo <> "" Then
                            cOrden.Orden = o
                            cOrden.VolverEstadoAnterior(estadoOrdenTrabajo)
                        End If
                    Next
                End If


                ' Only a transaction opened here is committed here.
                If _tran Is Nothing Then ClsVariablesSesion.Instancia.getTrn.Commit()
                resp = True
            Catch ex As Exception
                'Manejar el error si surgió debido a un roolback o al Try
                If _tran Is Nothing Then
                    ' trnCerrada stops the Finally block from rolling back a second time.
                    trnCerrada = True
                    ClsVariablesSesion.Instancia.getTrn.Rollback()
                    MessageBox.Show(ex.Message)
                Else
                    ' With a caller's transaction, the error goes back to the caller carrying only
                    ' its message, so the caller rolls back the whole batch.
                    Throw New Exception(ex.Message)
                End If
            Finally
                ' This covers the early Return False paths inside the Try, such as cancelled
                ' dialogs, which leave a self-owned transaction open.
                If _tran Is Nothing AndAlso Not resp AndAlso Not trnCerrada Then ClsVariablesSesion.Instancia.getTrn.Rollback()
            End Try

            ' Any text in strDelicoin is shown after the transaction has ended and does not change
            ' the result.
            If Not String.IsNullOrWhiteSpace(strDelicoin) Then
                MessageBox.Show("No se pudo actualizar los delicoins al sistema de Venta Web." & vbCrLf & strDelicoin)
            End If

        End Using
        Return resp
    End Function

    ''' <summary>
    ''' Yes sends the goods to DepositoOrden and sets SUPERVISADA. No asks for a return deposit and
    ''' sets ENTREGADA. Cancelling that deposit dialog returns False and leaves both ByRef values
    ''' unchanged.
    ''' </summary>
    Private Function anularFacOTAsociada(ByRef dep As deposito, ByRef estadoOrdenTrabajo As String, ordenEntregaAsociada As Boolean, lstDeposito As List(Of deposito)) As Boolean
        If MessageBox.Show("¿Colocar orden de trabajo en estado Supervisada?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            dep = Me.DepositoOrden
            estadoOrdenTrabajo = "SUPERVISADA"
        Else
            Dim frmIng As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc")
            If frmIng.ShowDialog() = DialogResult.OK Then
                dep = frmIng.Tag
            Else
                Return False
            End If

            ' Without supervision, the order is treated as delivered, and that state is applied
            ' later by VolverEstadoAnterior.
            estadoOrdenTrabajo = "ENTREGADA"
        End If

        Return True
    End Function

#End Region

End Class
