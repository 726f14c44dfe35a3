' Voids sales pre-invoices and supports invoice annulment for this partial sales-invoice class.
' AnularPrefactura picks where returned goods go and asks the user to confirm the removal of card
' and cheque payments. It then writes an audit log and, when enabled, a communication line,
' reverses stock line by line and stamps the pre-invoice as annulled, all on the connection and
' transaction from getConn and gettrn. The private helpers act on the class's Factura: copying its
' annulment to related transport invoices, checking the pre-printed paper line limit and undoing
' the last delivered work-order line. Option Compare Text makes the = string comparisons below
' ignore case.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports modReportes
Imports modComunicacion
Imports modPermisos
Imports modProduccion
Imports modFiscal
Imports modWebServices
Imports Telerik.WinControls.UI
Imports modServicios
Imports modEstilos
Imports System.Linq
Imports modImagenes
Imports modEcom
Imports modStock
Imports modTesoreria
Imports modLogistica
Imports modCuentas

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' exito becomes True only after every step has finished. esPreNC skips both the deposit choice
    ''' and the stock reversal. Cancelling the deposit dialog returns silently with exito still
    ''' False, while refusing a payment prompt throws, so callers must handle both outcomes.
    ''' </summary>
    Public Sub AnularPrefactura(Optional ByRef exito As Boolean = False, Optional esPreNC As Boolean = False)
        Dim lst_productoCntd As New List(Of producto_cantidad)
        Dim dep_sist_OT As New deposito
        Dim dep_seleccion As New deposito
        Dim lstDeposito As New List(Of deposito)

        Try

            ' When deposit permissions are filtered, the choices come from the user's own deposit
            ' assignments, deduplicated. Otherwise every branch deposit is offered. In both cases
            ' only VENTA-sector deposits are listed, ordered by nro_deposito.
            If deposito_entidad.FiltrarPermisoDepositos(modEntities.ClsEnumerados.PermisoDeposito.AnularPrefacturaVenta) Then
                lstDeposito = ClsVariablesSesion.Instancia.Usuario.lst_DepositoEntidad.Where(Function(de) de.Deposito.Sector.tipo = "VENTA").Select(Function(de) de.Deposito).Distinct.OrderBy(Function(Deposito) Deposito.nro_deposito).ToList
            Else
                lstDeposito = ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA").Select(Function(d) d).OrderBy(Function(d) d.nro_deposito).ToList
            End If

            ' A return deposit is only needed when some line carries stock, either a serialized
            ' item (producto_stk_id) or a quantity product with its own deposit.
            If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.producto_stk_id > 0 OrElse (x.producto_id > 0 AndAlso x.deposito_id > 0)) AndAlso Not esPreNC Then
                ''Si hay 1 o más productos en la prefactura, que tienen ordenes de trabajo asociadas
                If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.vProductoTieneOrdenAsociada) Then
                    'esta condición discrimina los productos de una prefactura
                    'que tengan una orden de trabajo asociada


                    If Prefactura.lst_PrefacturaLinea.FindAll(Function(l) l.producto_id > 0 Or l.producto_stk_id > 0).Exists(Function(x) Not x.vProductoTieneOrdenAsociada) Then
                        ' Reached only for a mixed pre-invoice. The user picks the deposit for the
                        ' lines without a work order, and the lines with one go to DepositoOrden.
                        Dim frm As New frmIngresar("Ingrese el depósito de devolución de la mercadería sin orden trabajo asociada.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")
                        If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                            dep_seleccion = frm.Tag
                        Else
                            ' Nothing has been written yet, so leaving here changes no data.
                            Exit Sub
                        End If
                        dep_sist_OT = DepositoOrden 'asigno el deposito sistema de orden de trabajo
                    Else
                        dep_sist_OT = DepositoOrden 'asigno el deposito sistema de orden de trabajo
                    End If
                Else
                    'Si NO hay 1 o más productos en la prefactura que tienen ordenes de trabajo asociadas
                    If Not anularPrefacSinOTAsociada(dep_seleccion, lstDeposito) Then Exit Sub
                End If

            End If


            With Prefactura

                'Si hay Pagos con TARJETA
                If .lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo = "TARJETA") Then
                    ' Button2 (No) is the default, so pressing Enter cancels. The exception is
                    ' raised before the log, so no row is inserted.
                    If MessageBox.Show("La Prefactura contiene pagos con tarjeta. Estos cupones serán eliminados. ¿Desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Throw New Exception("Operación cancelada.")
                    End If
                End If

                'Si hay Pagos CON CHEQUES
                If .lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo.Contains("CHEQUE")) Then
                    If MessageBox.Show("La Prefactura contiene pagos con cheques. Estos cheques serán eliminados. ¿Desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Throw New Exception("Operación cancelada.")
                    End If
                End If

                ' The same text is reused as the communication observations further down.
                Dim detalle As String = "ANULACION PREFACTURA VENTA " & .nro_prefactura & " - Fecha: " & .fecha & " - Entidad: " & .v_ClienteAyN & " - Importe: $" & .v_Total
                Dim log As New log("ANULACION PREFACTURA VENTA", "prefactura", detalle)
                log.setAdicional("id", .id)
                log.Insert(getConn, gettrn)

                'COMUNICACION
                If parametro.GetValor("USA COMUNICACIONES", "0", "Si el sistema utiliza o no comunicaciones en los procesos.") = "1" Then
                    Dim comunicacion_linea As New comunicacion_linea
                    comunicacion_linea.comunicacion_id = .Comunicacion_linea.comunicacion_id
                    comunicacion_linea.entidad_id = .Cliente.id
                    comunicacion_linea.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    ' A missing motive aborts the whole annulment before any stock is touched.
                    Dim motivo_id As Integer = modEntities.motivo.getMotivoId("ANULACION PREFACTURA VENTA", 0, "")
                    If motivo_id = 0 Then
                        Throw New Exception("No se encontró el motivo de comunicación ANULACION PREFACTURA VENTA")
                    End If
                    comunicacion_linea.motivo_id = motivo_id
                    comunicacion_linea.valoracion = .Comunicacion_linea.valoracion
                    comunicacion_linea.observaciones = detalle
                    comunicacion_linea.Insert(getConn, gettrn)
                End If

                If Not esPreNC Then


                    For Each l In .lst_PrefacturaLinea

                        ' A serialized item is returned as a single unit through movement records.
                        If l.producto_stk_id > 0 Then

                            Dim mov_a As New movimiento
                            mov_a.fechahora = FechaHora
                            mov_a.producto_stk_id = l.Producto_stk.id
                            mov_a.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION PREFACTURA", "INGRESO")
                            'Debe quedar en depósito de ordenes de trabajo los productos ingresados
                            Dim deposito_id As Integer
                            ' Lines without an order go to the chosen deposit and lines with an
                            ' order go to the work-order deposit. For example, with
                            ' dep_seleccion.id = 3 and DepositoOrden.id = 9, a line with orden_id
                            ' 0 gets 3 and a line with orden_id 7 gets 9. Any other combination
                            ' leaves 0.
                            If dep_seleccion.id > 0 AndAlso l.orden_id = 0 Then
                                deposito_id = dep_seleccion.id
                            ElseIf dep_sist_OT.id > 0 AndAlso l.orden_id > 0 Then
                                deposito_id = dep_sist_OT.id
                            End If

                            mov_a.deposito_id = deposito_id
                            mov_a.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            mov_a.prefactura_id = .id
                            Dim egr6 As Boolean = False
                            ' If the item is still counted in stock, an egress from the deposit of
                            ' its last movement is recorded first, so it leaves its current place
                            ' before the ingress.
                            If l.Producto_stk.isStock(0) Then
                                Dim mov_r6 As New movimiento
                                mov_r6.fechahora = FechaHora
                                mov_r6.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION", "EGRESO")
                                mov_r6.producto_stk_id = l.Producto_stk.id
                                mov_r6.deposito_id = l.Producto_stk.vUltimoMovimiento.deposito_id
                                mov_r6.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                                mov_r6.prefactura_id = l.Prefactura.id
                                mov_r6.Insert(getConn, gettrn)
                                egr6 = True
                            End If
                            mov_a.Insert(getConn, gettrn)

                            If egr6 Then
                                ' Called only when that egress was written, since both movements
                                ' carry the same FechaHora.
                                mov_a.IncrementarSegundos(getConn, gettrn)
                            End If

                            ' Clearing vendido marks the item as no longer sold.
                            l.Producto_stk.vendido = 0
                            l.Producto_stk.Update(getConn, gettrn)

                        ElseIf l.producto_id > 0 AndAlso Not l.Producto.es_producto_stk AndAlso l.deposito_id > 0 Then

                            ' The deposit and the line id are set on the value returned by Clone,
                            ' not on the line's own ProductoCantidad.
                            Dim producto_cntd As producto_cantidad = l.ProductoCantidad.Clone
                            Dim deposito_id As Integer
                            If dep_seleccion.id > 0 AndAlso l.orden_id = 0 Then
                                deposito_id = dep_seleccion.id 'asigno el deposito de seleccion
                            ElseIf dep_sist_OT.id > 0 AndAlso l.orden_id > 0 Then
                                deposito_id = dep_sist_OT.id 'asigno el deposito sistema de orden de trabajo
                            End If
                            ' The same rule as for serialized items picks the deposit.
                            producto_cntd.deposito_id = deposito_id
                            producto_cntd.v_prefactura_linea_id = l.id

                            ' Lines that end up with no deposit are left out of the stock
                            ' reversal.
                            If deposito_id > 0 Then
                                lst_productoCntd.Add(producto_cntd)
                            End If

                        End If

                    Next

                End If

                If lst_productoCntd.Any Then
                    ' The reserved-goods deposit is a per-branch parameter that defaults to 51. It
                    ' must be one of the branch's deposits, or the annulment stops here.
                    Dim Deposito_Reservados = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                    If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = Deposito_Reservados) Then
                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                    End If
                    ' Each collected quantity gets a twin with the same product, quantity and line
                    ' id but placed in the reserved deposit.
                    Dim lstproductoCntd2 As New List(Of producto_cantidad)
                    For Each cntd In lst_productoCntd
                        lstproductoCntd2.Add(New producto_cantidad() With {.producto_id = cntd.producto_id, .cantidad = cntd.cantidad, .deposito_id = Deposito_Reservados, .v_prefactura_linea_id = cntd.v_prefactura_linea_id})
                    Next
                    ClsProductoCantidad.ActualizarStock("EGRESO", "ANULACION", False, lstproductoCntd2, Prefactura, True, 0)
                    ClsProductoCantidad.ActualizarStock("INGRESO", "ANULACION", False, lst_productoCntd, Prefactura, True, 0)
                End If

                ' The annulment timestamp is the last write, after the log, communication and
                ' stock changes.
                .anulada = ClsMain.FechaHora
                .Update(getConn, gettrn)

            End With

            exito = True

        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies Factura.anulado to every transport invoice linked to this invoice. The list is read
    ''' with getConn alone, while each update goes through the transaction.
    ''' </summary>
    Private Sub AnularFacturasTransporteDeHoja()
        Dim lstFacturas As New List(Of modEntities.factura)
        lstFacturas = modEntities.factura.GetListFacturasTransporteDeHoja(Factura.id, getConn)
        For Each fact In lstFacturas
            fact.anulado = Factura.anulado
            fact.Update(getConn, gettrn)
        Next
    End Sub

    Private Function esUnaFacturaLimitadaPorPapelPreImpreso() As Boolean
        Dim result As Boolean = False
        Dim TipoPapelConciliada = modEntities.parametro.GetValor("TIPO PAPEL CONCILIADO", "EN BLANCO", "Tipo papel para facturas conciliadas", ClsVariablesSesion.Instancia.Sucursal.id)
        Dim TipoPapelNoConciliada = modEntities.parametro.GetValor("TIPO PAPEL NO CONCILIADO", "EN BLANCO", "Tipo papel para facturas conciliadas", ClsVariablesSesion.Instancia.Sucursal.id)
        Dim cantLineasPreImpresoConciliada = CInt(modEntities.parametro.GetValor("CANTIDAD DE LINEAS EN PRE IMPRESO", 20, "Especifica la cantidad de lineas que se pueden imprimir en el papel pre impreso"))
        ' True only when the line count is strictly above the configured limit (default 20) and
        ' the paper type for the invoice's conciliado state is PRE IMPRESO. For example, 25 lines
        ' with conciliado True and TIPO PAPEL CONCILIADO set to PRE IMPRESO gives True, while 20
        ' lines gives False. The line limit is read without the branch id, unlike the two paper
        ' types.
        If Me.Factura.lst_FacturaLinea.Count > cantLineasPreImpresoConciliada AndAlso ((TipoPapelConciliada = "PRE IMPRESO" AndAlso Me.Factura.conciliado) OrElse (TipoPapelNoConciliada = "PRE IMPRESO" AndAlso Not Me.Factura.conciliado)) Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes a log entry first. It then removes the most recent ENTREGADA line of the invoice
    ''' line's order, deleting that line's movements before the line itself. If the order has no
    ''' such line, only the log is written.
    ''' </summary>
    Private Sub EliminarOrdenLineaEntregada(fl As factura_linea, motivo As String)
        Dim observaciones = "DESHACER ORDEN ENTREGADA Nro " & fl.Orden.nro_orden & " por " & motivo & "."
        Dim log As New log("DESHACER ORDEN ENTREGADA", "orden", fl.orden_id, observaciones)
        log.Insert(getConn, gettrn)
        ' Sorting by fechahora and then taking FindLast picks the latest delivered line.
        Dim ol = fl.Orden.lst_OrdenLinea.OrderBy(Function(x) x.fechahora).ToList.FindLast(Function(x) x.estado = "ENTREGADA")
        If ol IsNot Nothing Then
            For Each m In ol.lstMovimiento
                m.Delete(getConn, gettrn)
            Next
            ol.Delete(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' True when the invoice's point of sale is fiscal.
    ''' </summary>
    Public Function FacturaFiscal() As Boolean
        Return Me.Factura.Pto_vta.vEsFiscal
    End Function

End Class
