' Saves the sale held in Me.Factura as a prefactura snapshot, lists the stored prefacturas, and
' soft-deletes the current one. Every write goes through the shared Me.getConn connection and
' Me.gettrn transaction. The header is inserted first so that its id can be stamped on the child
' rows. Each line is inserted before its delivery lines, and each payment before its card, cheque
' or current-account detail. With Option Compare Text, the string = and <> tests on EstadoFila
' below ignore case, so "u" counts as "U".
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntidad
Imports modEntities
Imports modFiscal
Imports modStock
Imports System.Windows.Forms

Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports modEcom
Imports Telerik.ReportViewer.WinForms
Imports modComunicacion
Imports Newtonsoft.Json
Imports modReportes

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "METODOS PUBLICOS"

    ''' <summary>
    ''' With actualizar True, only the current prefactura is flagged baja and updated; nothing else
    ''' is written. Otherwise a new prefactura is inserted, and a previously saved and modified one
    ''' is first flagged baja. After that the lines, delivery lines, payments with their details and
    ''' non-deleted taxes are copied from Me.Factura.
    ''' </summary>
    Public Sub PersistirPrefacturaCantidad(actualizar As Boolean)
        Dim prefacturaActual As prefactura
        If actualizar Then
            prefacturaActual = Me.Prefactura
            prefacturaActual.baja = True
            prefacturaActual.Update(Me.getConn, Me.gettrn)
            ' This only clears the local variable. Me.Prefactura still refers to the same object,
            ' now with baja True.
            prefacturaActual = Nothing
        Else
            ' Example: id 15 with EstadoFila "U" soft-deletes row 15 before the insert below. With
            ' id 0 the prefactura is simply inserted.
            If (Me.Prefactura.id > 0 And Me.Prefactura.EstadoFila = "U") Then
                Me.Prefactura.baja = True
                Me.Prefactura.Update(Me.getConn, Me.gettrn)
            End If
            ' The same object was just flagged baja when an old row was retired. Without this
            ' reset, the new row would be inserted already marked as deleted.
            Me.Prefactura.baja = False
            ' This insert must run before the loops, because every child row reads
            ' Me.Prefactura.id.
            Me.Prefactura.Insert(Me.getConn, Me.gettrn)
            For Each linea As factura_linea In Me.Factura.lst_FacturaLinea
                Dim pre_linea As New prefactura_linea
                With pre_linea
                    .cantidad = linea.cantidad
                    .descripcion = linea.descripcion
                    .bonificacion = linea.bonificacion
                    .iva = linea.iva
                    .precio = linea.precio
                    .cod_bar = linea.cod_bar
                    .prefactura_id = Me.Prefactura.id
                    .producto_id = linea.producto_id
                    .promocion_linea_id = linea.promocion_linea_id
                    'AGREGO ESTO PARA SABER SI SE QUITO O SE MODIFICO UN PRODUCTO EN EL LISTADO DE CARRITO CAIDO.
                    If linea.producto_id > 0 And linea.FacturaPendiente.producto_id > 0 Then
                        pre_linea.pendiente = True
                    End If
                    .orden_entrega_linea_id = linea.v_orden_entrega_linea_id
                    ' The line is inserted before the loop so that each delivery line can read
                    ' pre_linea.id. Each delivery line is inserted and then added to
                    ' lst_PreOrdenEntregaLinea.
                    .Insert(Me.getConn, Me.gettrn)
                    ' Each delivery line of the invoice line is copied into a
                    ' preorden_entrega_linea linked through pre_linea.id.
                    For Each peol As orden_entrega_linea In linea.lst_OrdenEntregaLinea
                        Dim preol As New preorden_entrega_linea
                        With preol
                            .cantidad = peol.cantidad
                            .cod_bar = peol.cod_bar
                            .deposito_id = peol.deposito_id
                            .descripcion = peol.descripcion
                            .prefactura_linea_id = pre_linea.id
                            .producto_id = peol.producto_id
                            .Producto = peol.Producto
                            .tipo_entrega = peol.tipo_entrega
                            .Insert(Me.getConn, Me.gettrn)
                            pre_linea.lst_PreOrdenEntregaLinea.Add(preol)
                        End With
                    Next
                    ' This keeps the in-memory prefactura in step with what was inserted.
                    Me.Prefactura.lst_PrefacturaLinea.Add(pre_linea)
                    ' From here on, the invoice line carries the id of its prefactura line, not
                    ' its own earlier id.
                    linea.id = pre_linea.id
                End With
            Next
            ' Every payment gets a prefactura_pago row. Its id, read after the insert, links the
            ' detail row chosen below.
            For Each pago As pago In Me.Factura.lst_Pago
                Dim pago_pre As New prefactura_pago
                With pago_pre
                    .importe = pago.importe
                    .anulado = pago.anulado
                    .prefactura_id = Me.Prefactura.id
                    .forma_pago_id = pago.forma_pago_id
                    .recargo = pago.recargo
                    .Insert(Me.getConn, Me.gettrn)
                End With
                ' The detail type is chosen by substring of the lowercased payment-method name,
                ' tested in this order. For example, "Tarjeta Visa" takes the card branch. A name
                ' that matches none of "tarjeta", "cheque" or "cta cte" stores only the
                ' prefactura_pago row.
                If pago.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    Dim prepago_tarjeta As New prepago_tarjeta
                    With prepago_tarjeta
                        .cuotas = pago.PagoTarjeta.cuotas
                        .cupon = pago.PagoTarjeta.cupon
                        .fecha = pago.PagoTarjeta.fecha
                        .lote = pago.PagoTarjeta.lote
                        .pago_id = pago_pre.id
                        .tarjeta_cobro_id = pago.PagoTarjeta.tarjeta_cobro_id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                ElseIf pago.NombreFormaPago.ToLower.Contains("cheque") Then
                    Dim precheque As New precheque
                    With precheque
                        .banco = pago.ChequeMovimiento.Cheque.banco
                        .fecha_emision = pago.ChequeMovimiento.Cheque.fecha_emision
                        .importe = pago.ChequeMovimiento.Cheque.importe
                        .nro_cheque = pago.ChequeMovimiento.Cheque.nro_cheque
                        ' The supplier-payment link comes from the cheque movement; the other
                        ' fields come from the cheque itself.
                        .pago_prov_id = pago.ChequeMovimiento.pago_prov_id
                        .pertenece = pago.ChequeMovimiento.Cheque.pertenece
                        .vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                        .pago_id = pago_pre.id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                ElseIf pago.NombreFormaPago.ToLower.Contains("cta cte") Then
                    Dim prepago_ctacte As New prepago_ctacte
                    With prepago_ctacte
                        .cuotas = pago.PagoCtaCte.cuotas
                        .vencimiento = pago.PagoCtaCte.vencimiento
                        .pago_id = pago_pre.id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                End If
            Next
            ' Taxes whose EstadoFila is "D" (in either case) are left out.
            For Each imp As factura_impuesto In Me.Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                Dim prefactura_impuesto As New prefactura_impuesto
                With prefactura_impuesto
                    .importe = imp.importe
                    .impuesto_id = imp.impuesto_id
                    ' The column is named factura_id, but it receives the prefactura id.
                    .factura_id = Me.Prefactura.id
                    .Insert(Me.getConn, Me.gettrn)
                End With
            Next
            ' Entity, branch and user are copied back from the prefactura onto the invoice, so the
            ' invoice matches what was just saved.
            With Me.Factura
                .entidad_id = Me.Prefactura.entidad_id
                .Entidad = Me.Prefactura.Entidad
                .sucursal_id = Me.Prefactura.sucursal_id
                .Sucursal = Me.Prefactura.Sucursal
                .Usuario = Me.Prefactura.Usuario
            End With
        End If
    End Sub
    ''' <summary>
    ''' Follows the same actualizar rules and header handling as PersistirPrefacturaCantidad. It
    ''' stores lines and payments but no delivery lines or taxes. It also leaves Me.Factura
    ''' untouched: line ids and entity, branch and user are not copied back.
    ''' </summary>
    Public Sub PersistirPreOrdenEntrega(actualizar As Boolean)
        Dim prefacturaActual As prefactura
        If actualizar Then
            prefacturaActual = Me.Prefactura
            prefacturaActual.baja = True
            prefacturaActual.Update(Me.getConn, Me.gettrn)
            prefacturaActual = Nothing
        Else
            If (Me.Prefactura.id > 0 And Me.Prefactura.EstadoFila = "U") Then
                Me.Prefactura.baja = True
                Me.Prefactura.Update(Me.getConn, Me.gettrn)
            End If
            ' This reset is needed for the same reason as above: the object may have just been
            ' flagged baja.
            Me.Prefactura.baja = False
            Me.Prefactura.Insert(Me.getConn, Me.gettrn)
            For Each linea As factura_linea In Me.Factura.lst_FacturaLinea
                Dim pre_linea As New prefactura_linea
                With pre_linea
                    .cantidad = linea.cantidad
                    .descripcion = linea.descripcion
                    .bonificacion = linea.bonificacion
                    .iva = linea.iva
                    .precio = linea.precio
                    .cod_bar = linea.cod_bar
                    .prefactura_id = Me.Prefactura.id
                    .producto_id = linea.producto_id
                    .promocion_linea_id = linea.promocion_linea_id
                    'AGREGO ESTO PARA SABER SI SE QUITO O SE MODIFICO UN PRODUCTO EN EL LISTADO DE CARRITO CAIDO.
                    If linea.producto_id > 0 And linea.FacturaPendiente.producto_id > 0 Then
                        pre_linea.pendiente = True
                    End If
                    ' Only the line itself is inserted; no delivery-line rows are written here.
                    .Insert(Me.getConn, Me.gettrn)
                End With
            Next
            For Each pago As pago In Me.Factura.lst_Pago
                Dim pago_pre As New prefactura_pago
                With pago_pre
                    .importe = pago.importe
                    .anulado = pago.anulado
                    .prefactura_id = Me.Prefactura.id
                    .forma_pago_id = pago.forma_pago_id
                    .recargo = pago.recargo
                    .Insert(Me.getConn, Me.gettrn)
                End With
                ' The branch choice by payment-method name is the same as in
                ' PersistirPrefacturaCantidad.
                If pago.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    Dim prepago_tarjeta As New prepago_tarjeta
                    With prepago_tarjeta
                        .cuotas = pago.PagoTarjeta.cuotas
                        .cupon = pago.PagoTarjeta.cupon
                        .fecha = pago.PagoTarjeta.fecha
                        .lote = pago.PagoTarjeta.lote
                        .pago_id = pago_pre.id
                        .tarjeta_cobro_id = pago.PagoTarjeta.tarjeta_cobro_id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                ElseIf pago.NombreFormaPago.ToLower.Contains("cheque") Then
                    Dim precheque As New precheque
                    With precheque
                        .banco = pago.ChequeMovimiento.Cheque.banco
                        .fecha_emision = pago.ChequeMovimiento.Cheque.fecha_emision
                        .importe = pago.ChequeMovimiento.Cheque.importe
                        .nro_cheque = pago.ChequeMovimiento.Cheque.nro_cheque
                        .pago_prov_id = pago.ChequeMovimiento.pago_prov_id
                        .pertenece = pago.ChequeMovimiento.Cheque.pertenece
                        .vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                        .pago_id = pago_pre.id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                ElseIf pago.NombreFormaPago.ToLower.Contains("cta cte") Then
                    Dim prepago_ctacte As New prepago_ctacte
                    With prepago_ctacte
                        .cuotas = pago.PagoCtaCte.cuotas
                        .vencimiento = pago.PagoCtaCte.vencimiento
                        .pago_id = pago_pre.id
                        .Insert(Me.getConn, Me.gettrn)
                    End With
                End If
            Next
        End If
    End Sub

    Public Sub CargarPrefacturas()
        ' Replaces LstPreFacturas with a freshly loaded list, discarding any previous contents.
        Me.LstPreFacturas = prefactura.FillList(Me.getConn, False, 0, True, 0, 0, False)
    End Sub
    ''' <summary>
    ''' Returns True when both updates complete. Any exception returns False, including the Find at
    ''' the state lookup returning Nothing because no state is named "FINALIZADA".
    ''' </summary>
    Public Function EliminarPrefactura() As Boolean
        Try
            With Me.Prefactura
                .baja = True
                ' The cancellation time is stamped alongside the baja flag.
                .anulada = ClsMain.FechaHora
                ' The name is uppercased before comparing, so a state stored as "Finalizada" also
                ' matches.
                .Comunicacion_linea.Comunicacion.comunicacion_estado_id = ClsEnumerados.Instancia.lst_ComunicacionEstado.Find(Function(x) x.nombre.ToUpper = "FINALIZADA").id
                .Update(Me.getConn, Me.gettrn)
                ' The prefactura is updated before the communication. If this second update
                ' throws, False is returned after the first update was already issued on the
                ' transaction.
                .Comunicacion_linea.Comunicacion.Update(Me.getConn, Me.gettrn)
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
