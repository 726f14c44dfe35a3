' Voids a sale pre-invoice and puts back the stock it took, with helpers for the current invoice:
' copying its voiding onto the sheet's transport invoices, checking pre-printed paper line limits,
' undoing a delivered order line and reading whether its point of sale is fiscal. AnularPrefactura
' asks for the return deposit before it writes anything, then writes a log, an optional
' communication line, stock movements and finally the voided mark. Every write goes through
' getConn and gettrn. Option Compare Text makes the = string comparisons below case-insensitive,
' but not the String.Contains call used for cheques.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modStock
Imports modFiscal
Imports modComunicacion
Imports System.Windows.Forms
Imports Telerik.Reporting.Expressions
Imports MySql.Data.MySqlClient
Imports modEcom.ClsEcommerce
Imports modCuentas
Imports modEstilos
Imports modWebServices
Imports modEcom
Imports modLogistica

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Anular Prefactura"

    ''' <summary>
    ''' Leaving early through Exit Sub keeps exito False without an error, while the card or cheque
    ''' refusal throws instead. esPreNC skips every deposit prompt and every stock movement, so only
    ''' the log, communication and voided mark are written.
    ''' </summary>
    Public Sub AnularPrefactura(Optional ByRef exito As Boolean = False, Optional esPreNC As Boolean = False)

        Try

            Dim lst_Movimiento As New List(Of producto_cantidad)
            Dim deposito_ As deposito = New modEntities.deposito
            Dim DepositoAux As deposito = New modEntities.deposito

            Dim lst_Depositos As New List(Of deposito)
            ' Candidate return deposits are the sale-sector ones, taken from the user's own
            ' permitted deposits when that permission filter is on, otherwise from all branch
            ' deposits, ordered by nro_deposito.
            If deposito_entidad.FiltrarPermisoDepositos(ClsEnumerados.PermisoDeposito.VENTA) Then
                lst_Depositos = ClsVariablesSesion.Instancia.Usuario.lst_DepositoEntidad.
                    Where(Function(de) de.Deposito.Sector.tipo = "VENTA").
                    Select(Function(de) de.Deposito).Distinct().OrderBy(Function(Deposito) Deposito.nro_deposito).ToList
            Else
                lst_Depositos = modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Where(Function(d) d.Sector.tipo = "VENTA").Select(Function(d) d).OrderBy(Function(d) d.nro_deposito).ToList()
            End If

            ' The deposit prompts run only if some line holds a stock item, or a product together
            ' with a deposit.
            If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.producto_stk_id > 0 OrElse (x.producto_id > 0 AndAlso x.deposito_id > 0)) AndAlso Not esPreNC Then


                If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.vProductoTieneOrdenAsociada) Then
                    ' True when at least one product or stock item line has no associated order,
                    ' so a return deposit for those lines must still be chosen by hand.
                    Dim lst_PrefacSinOt = Prefactura.lst_PrefacturaLinea.FindAll(Function(l) (l.producto_id > 0 Or l.producto_stk_id > 0)).Exists(Function(x) Not x.vProductoTieneOrdenAsociada)
                    If lst_PrefacSinOt Then

                        Using frm = New FrmIngresar("Ingrese el depósito de devolución de la mercadería sin orden trabajo asociada.", "Depósito", lst_Depositos, "id", "v_NombreDesc", "")

                        If frm.ShowDialog() = DialogResult.OK Then
                            deposito_ = frm.Tag
                        Else
                            ' Cancelling the dialog ends the voiding before any write, leaving
                            ' exito False.
                            Exit Sub
                        End If
                        End Using
                        ' Lines with an associated order go back to DepositoOrden. DepositoAux is
                        ' only assigned on this path, so without orders no line uses it.
                        DepositoAux = Me.DepositoOrden()
                    Else
                        DepositoAux = Me.DepositoOrden()
                    End If
                Else


                    ' When no line has an order, anularPrefacSinOTAsociada takes deposito_ and the
                    ' candidate list, and a False result aborts before anything is written.
                    If Not anularPrefacSinOTAsociada(deposito_, lst_Depositos) Then
                        Exit Sub
                    End If
                End If
            End If

            Dim oPrefactura As prefactura = Prefactura

            ' Si la prefactura tiene un pago con tarjeta de crédito o débito, pedir permisos
            If oPrefactura.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo = "TARJETA") Then
                If MessageBox.Show("La Prefactura contiene pagos con tarjeta. Estos cupones serán eliminados. ¿Desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    ' Refusing throws rather than exiting, so the caller sees an error with this
                    ' message.
                    Throw New Exception("Operación cancelada.")
                End If
            End If
            If oPrefactura.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo.Contains("CHEQUE")) Then
                If MessageBox.Show("La Prefactura contiene pagos con cheques. Estos cheques serán eliminados. ¿Desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If

            Dim mensaje = "ANULACION PREFACTURA VENTA " & oPrefactura.nro_prefactura & " - " & "Fecha: " & oPrefactura.fecha & " - " & _
                   "Entidad: " & oPrefactura.v_ClienteAyN & " - " & "Importe: $" & oPrefactura.v_Total

            ' The log keeps the pre-invoice id as an extra value, so the entry can be tied back to
            ' the record.
            Dim ologprefactura = New log("ANULACION PREFACTURA VENTA", "prefactura", mensaje)
            ologprefactura.setAdicional("id", oPrefactura.id)
            ologprefactura.Insert(getConn, gettrn)

            ''Actualizado de comunicaciones
            If parametro.GetValor("USA COMUNICACIONES", "0", "Si el sistema utiliza o no comunicaciones en los procesos.") = "1" Then
                Dim oComLinea As New comunicacion_linea
                oComLinea.comunicacion_id = oPrefactura.Comunicacion_linea.comunicacion_id
                oComLinea.entidad_id = oPrefactura.Cliente.id
                oComLinea.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id


                Dim motivos_id = modEntities.motivo.getMotivoId("ANULACION PREFACTURA VENTA", 0, "")
                ' A missing motive stops the whole voiding, because the communication line cannot
                ' be written without it.
                If motivos_id = 0 Then
                    Throw New Exception("No se encontró el motivo de comunicación ANULACION PREFACTURA VENTA")
                End If

                oComLinea.motivo_id = motivos_id
                oComLinea.valoracion = oPrefactura.Comunicacion_linea.valoracion
                oComLinea.observaciones = mensaje
                oComLinea.Insert(getConn, gettrn)
            End If

            If Not esPreNC Then
                For Each prefacturalinea As prefactura_linea In oPrefactura.lst_PrefacturaLinea
                    If prefacturalinea.producto_stk_id > 0 Then 'Se repone al stock.

                        Dim Movimiento As New movimiento
                        Movimiento.fechahora = FechaHora
                        Movimiento.producto_stk_id = prefacturalinea.Producto_stk.id
                        Movimiento.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION PREFACTURA", "INGRESO")
                        Dim deposito_id As Integer

                        ' Deposit rule for each line: deposito_ for lines without an order,
                        ' DepositoAux for lines with one, otherwise 0. For example, with deposito_
                        ' id 7, a line with orden_id 0 gets 7.
                        If deposito_.id > 0 AndAlso prefacturalinea.orden_id = 0 Then
                            deposito_id = deposito_.id
                        ElseIf DepositoAux.id > 0 AndAlso prefacturalinea.orden_id > 0 Then
                            deposito_id = DepositoAux.id
                        End If

                        Movimiento.deposito_id = deposito_id
                        Movimiento.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                        Movimiento.prefactura_id = oPrefactura.id

                        Dim isIngresoStockAConsignacion = False

                        ' When isStock(0) holds, an egress is first recorded from the deposit of
                        ' the item's last movement, so the item leaves that deposit before the
                        ' return ingress is written.
                        If prefacturalinea.Producto_stk.isStock(0) Then
                            Dim egreso = New movimiento
                            egreso.fechahora = FechaHora
                            egreso.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION", "EGRESO")
                            egreso.producto_stk_id = prefacturalinea.Producto_stk.id
                            egreso.deposito_id = prefacturalinea.Producto_stk.vUltimoMovimiento.deposito_id
                            egreso.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                            egreso.prefactura_id = prefacturalinea.Prefactura.id
                            egreso.Insert(getConn, gettrn)
                            isIngresoStockAConsignacion = True
                        End If

                        Movimiento.Insert(getConn, gettrn)
                        If isIngresoStockAConsignacion Then
                            ' Called only when an egress was inserted just before with the same
                            ' FechaHora.
                            Movimiento.IncrementarSegundos(getConn, gettrn)
                        End If

                        'Cambiamos la marca de vendido
                        prefacturalinea.Producto_stk.vendido = False
                        ' The stock item is marked unsold again so it can be sold later.
                        prefacturalinea.Producto_stk.Update(getConn, gettrn)

                    ElseIf prefacturalinea.producto_id > 0 AndAlso Not prefacturalinea.Producto.es_producto_stk AndAlso prefacturalinea.deposito_id > 0 Then
                        'Solo lo agregamos si se tiene especificado el deposito.
                        Dim ProductoCantidad As producto_cantidad = prefacturalinea.ProductoCantidad.Clone

                        Dim deposito_id As Integer

                        ' Same deposit rule as for stock items. For example, a line with orden_id
                        ' 5 while DepositoAux id is 0 ends with deposit 0 and is skipped below.
                        If deposito_.id > 0 AndAlso prefacturalinea.orden_id = 0 Then
                            deposito_id = deposito_.id
                        ElseIf DepositoAux.id > 0 AndAlso prefacturalinea.orden_id > 0 Then
                            deposito_id = DepositoAux.id
                        End If

                        ProductoCantidad.deposito_id = deposito_id
                        ProductoCantidad.v_prefactura_linea_id = prefacturalinea.id
                        If deposito_id > 0 Then
                            lst_Movimiento.Add(ProductoCantidad)
                        End If
                    End If
                Next
            End If
            ' Quantity products are returned in two steps, first leaving the reserved deposit and
            ' then entering the chosen deposits, in the same quantities.
            If lst_Movimiento.Any Then

                ' The reserved deposit id is read per branch with a default of "51". CInt throws
                ' if the value is not numeric, and an id that is not a branch deposit stops the
                ' voiding.
                Dim depositoReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)

                If Not modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = CInt(depositoReservados)) Then
                    Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                End If

                Dim lst_ProductoCantidadStockCambiado = New List(Of producto_cantidad)

                For Each PrdCantAsignado As producto_cantidad In lst_Movimiento
                    ' Each copy keeps product, quantity and line id but points at the reserved
                    ' deposit, so the egress mirrors the later ingress line by line.
                    lst_ProductoCantidadStockCambiado.Add(New producto_cantidad With {.producto_id = PrdCantAsignado.producto_id, _
                                                                  .cantidad = PrdCantAsignado.cantidad, _
                                                                  .deposito_id = CInt(depositoReservados), _
                                                                  .v_prefactura_linea_id = PrdCantAsignado.v_prefactura_linea_id})
                Next

                ' The egress call runs before the ingress call so the quantities leave the
                ' reserved deposit before entering the return deposits.
                ClsProductoCantidad.ActualizarStock( _
                    "EGRESO", _
                    "ANULACION", _
                    False, lst_ProductoCantidadStockCambiado, Prefactura, True, 0)

                ClsProductoCantidad.ActualizarStock( _
                    "INGRESO", _
                    "ANULACION", _
                    False, lst_Movimiento, Prefactura, True, 0)

            End If

            ' The voided mark is written last, after all stock work, and exito is set only if
            ' every step succeeded.
            oPrefactura.anulada = FechaHora
            oPrefactura.Update(getConn, gettrn)
            oPrefactura = Nothing

            exito = True

        Catch ex As Exception
            ' Every failure, cancellations included, reaches the caller as a new Exception
            ' carrying only the original message.
            Throw New Exception(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Copies the current invoice's anulado value onto each transport invoice linked to it, whether
    ''' that value voids or restores them.
    ''' </summary>
    Private Sub AnularFacturasTransporteDeHoja()

        Dim oListFacturasTransporte = New List(Of factura)
        oListFacturasTransporte = factura.GetListFacturasTransporteDeHoja(Me.Factura.id, getConn)

        For Each oFac As factura In oListFacturasTransporte
            oFac.anulado = Me.Factura.anulado
            oFac.Update(getConn, gettrn)

        Next
    End Sub

    ''' <summary>
    ''' An invoice is limited only when it has more lines than the configured maximum, default 20,
    ''' and the paper type for its conciliado state is "PRE IMPRESO". For example, 25 lines on a
    ''' conciliated invoice with conciliated paper "PRE IMPRESO" gives True, while exactly 20 lines
    ''' gives False.
    ''' </summary>
    Private Function esUnaFacturaLimitadaPorPapelPreImpreso() As Boolean
        Dim limitada = False
        Dim tipopapelConciliado As String = parametro.GetValor("TIPO PAPEL CONCILIADO", "EN BLANCO", "Tipo papel para facturas conciliadas", ClsVariablesSesion.Instancia.Sucursal.id)
        Dim tipopapelNoConciliado As String = parametro.GetValor("TIPO PAPEL NO CONCILIADO", "EN BLANCO", "Tipo papel para facturas conciliadas", ClsVariablesSesion.Instancia.Sucursal.id)
        Dim cantidad_lineas_papelPreImpreso As Integer = CInt(parametro.GetValor("CANTIDAD DE LINEAS EN PRE IMPRESO", 20, "Especifica la cantidad de lineas que se pueden imprimir en el papel pre impreso"))


        ' Strictly greater, so an invoice that exactly fills the paper is not limited.
        If Factura.lst_FacturaLinea.Count > cantidad_lineas_papelPreImpreso Then
            If tipopapelConciliado = "PRE IMPRESO" AndAlso Factura.conciliado Then
                limitada = True
            ElseIf tipopapelNoConciliado = "PRE IMPRESO" AndAlso Not Factura.conciliado Then
                limitada = True
            End If
        End If

        Return limitada

    End Function
#End Region

    ''' <summary>
    ''' Logs the undo, then removes the most recent delivered line of the invoice line's order
    ''' together with its movements.
    ''' </summary>
    Private Sub EliminarOrdenLineaEntregada(fl As factura_linea, motivo As String)

        Dim mensajeDeshacerOrden = "DESHACER ORDEN ENTREGADA Nro " & fl.Orden.nro_orden & " por " & motivo & "."
        Dim log = New modEntities.log("DESHACER ORDEN ENTREGADA", "orden", fl.orden_id, mensajeDeshacerOrden)
        log.Insert(getConn, gettrn)

        ' Lines are sorted by fechahora, so FindLast picks the latest line in state "ENTREGADA".
        Dim Ordenlinea = fl.Orden.lst_OrdenLinea.OrderBy(Function(x) x.fechahora).ToList.FindLast(Function(x) x.estado = "ENTREGADA")

        ' The log entry is already written even when no delivered line exists.
        If Ordenlinea Is Nothing Then Exit Sub

        ' The movements are deleted before the order line itself.
        For Each oMov In Ordenlinea.lstMovimiento
            oMov.Delete(getConn, gettrn)
        Next

        Ordenlinea.Delete(getConn, gettrn)

    End Sub


    ''' <summary>
    ''' The answer depends only on the invoice's point of sale, not on the invoice's own data.
    ''' </summary>
    Public Function FacturaFiscal() As Boolean

        Return Me.Factura.Pto_vta.vEsFiscal
    End Function

End Class
