' Turns pending order lines into sales invoices, delivery orders, stock movements, payments and
' accounting entries, and holds smaller helpers for credit payments, credit-note numbering and
' continuation sheets for pre-printed paper. Every write goes through getConn and gettrn, so a
' whole run shares one connection and transaction. Headers are always inserted before their
' details, because the details need the header's id (invoice before invoice lines and stock
' movements, delivery order before delivery lines, process before invoice). Option Compare Text
' makes the string = comparisons below case-insensitive, such as the IVA condition and the "NC
' ANTICIPOS" payment name.
Option Compare Text

Imports System.Windows.Forms
Imports modEntities
Imports MySql.Data.MySqlClient
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Each order that still has at least one line with factura_linea_id = 0 becomes one invoice.
    ''' Orders are taken by zone and then by delivery order. Me.Factura is replaced on each pass,
    ''' and each invoice is appended to lstFactura. pagoRecibido keeps the caller's payment so that
    ''' Pago is reset to it before each invoice. When a payment is passed in, that same object gets
    ''' each invoice's ids and is inserted again.
    ''' </summary>
    Public Sub FacturarPedidosOTro(ByVal lstPedidos As IList, ByVal fechaDefacturacion As Date, Optional ByVal formaPagoId As Integer = 0, Optional ByVal Pago As modEntities.pago = Nothing, Optional ByVal puntoVenta As modEntities.pto_vta = Nothing)
        Dim Body As New Form
        Dim prgBar As New ProgressBar
        Dim lblCont As New Label
        Dim pagoRecibido As modEntities.pago = Pago
        Try
            Body = modFunciones.FuncUtiles.FormularioProgreso(prgBar, lblCont)
            prgBar.Value = 0
            ' The maximum equals the order count, so an empty list skips the loop and the
            ' percentage below never divides by zero.
            prgBar.Maximum = lstPedidos.Count
            Body.Show()
            ';Ordena la lista por zona y orden de reparto
            For Each pedido As pedido In lstPedidos.Cast(Of pedido)().OrderBy(Function(p) p.ClienteSucursal.zona_id).ThenBy(Function(p) p.ClienteSucursal.orden_reparto)
                prgBar.Value += 1
                ' Example: on the 3rd of 8 orders, 300 / 8 = 37.5, and Math.Round gives 38, so the
                ' label shows "38%".
                lblCont.Text = Math.Round((prgBar.Value * 100) / prgBar.Maximum).ToString() & "%"
                Body.Refresh()
                ' Orders whose lines all carry an invoice line id were already invoiced and are
                ' skipped, so running this again does not bill them twice.
                If pedido.lst_Pedido_linea.Where(Function(pl) pl.factura_linea_id = 0).ToList.Count > 0 Then
                    With pedido
                        'Creo Encabezado de facura
                        Me.Factura = New modEntities.factura
                        Me.Factura.entidad_id = .ClienteSucursal.cliente_id
                        Me.Factura.usuario_id = .vendedor_id
                        Me.Factura.sucursal_id = .sucursal_id
                        Me.Factura.fecha = fechaDefacturacion
                        Me.Factura.vencimiento = fechaDefacturacion
                        ' The first type returned by getTipoDeFactura is used. Only when it
                        ' returns nothing does the fallback apply: "RESPONSABLE INSCRIPTO" gets M
                        ' or A depending on the EMITE_FACTURA_M setting, and any other IVA
                        ' condition gets B.
                        Dim Tipo As String = modEntities.factura.getTipoDeFactura(modEntities.ClsVariablesSesion.Instancia.Empresa.condicion_iva, .ClienteSucursal.Cliente.iva, False, If(puntoVenta IsNot Nothing, puntoVenta.conciliado, False), True, True).FirstOrDefault
                        If Tipo IsNot Nothing Then
                            Me.Factura.tipo = Tipo
                        Else
                            If .ClienteSucursal.Cliente.iva = "RESPONSABLE INSCRIPTO" Then
                                If modEntities.cfg_Configuracion.Param_EMITE_FACTURA_M Then
                                    Me.Factura.tipo = "M"
                                Else
                                    Me.Factura.tipo = "A"
                                End If
                            Else
                                Me.Factura.tipo = "B"
                            End If
                        End If
                        Me.Factura.tipo_factura = "VENTA"
                        ' The observation is the branch address and the order notes, both trimmed
                        ' and joined by a line break.
                        Me.Factura.observacion = .ClienteSucursal.direccion.Trim & vbCrLf & pedido.observaciones.Trim


                        Me.Factura.cliente_sucursal_id = pedido.cliente_sucursal_id

                        Dim pto_vta As New modEntities.pto_vta
                        ' A point of sale passed in by the caller wins. Otherwise the first branch
                        ' point of sale with conciliado False and not deleted is used, and finding
                        ' none stops the whole run with an exception.
                        If puntoVenta IsNot Nothing Then
                            pto_vta = puntoVenta
                        Else
                            pto_vta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.conciliado = False AndAlso x.v_Baja = False)
                            If pto_vta Is Nothing OrElse pto_vta.id = 0 Then
                                Throw New Exception("No se encontró un punto de venta conciliado y activo para facturar.")
                            End If
                        End If
                        ' Any failure while numbering, including from ReturnLastNro, is rethrown
                        ' with the original message appended.
                        Try
                            Me.Factura.conciliado = pto_vta.conciliado
                            Me.Factura.pto_vta_id = pto_vta.id
                            Me.Factura.Pto_vta = pto_vta
                            ' The number is the point-of-sale nro padded to 4, a hyphen, and the
                            ' number from ReturnLastNro padded to 8. For example, nro 3 and 125
                            ' give 0003-00000125. GenerarFacturasExtrasDebidoAlPreImpreso relies
                            ' on this 5 + 8 character layout.
                            Me.Factura.nro_factura = FuncUtiles.CerosAIzq(pto_vta.nro, 4, "0", True) & "-" & FuncUtiles.CerosAIzq(Me.Factura.ReturnLastNro(pto_vta.sucursal_id, Me.Factura.tipo, pto_vta.conciliado, pto_vta.id), 8, "0", True)
                        Catch ex As Exception
                            Throw New Exception("No se encontro el punto de venta configurado en paramentros." & ex.Message)
                        End Try

                        ' The process is inserted first so that its id can be stored in proceso_id
                        ' before the invoice row is written.
                        Me.Factura.Proceso = New modEntities.proceso("FACTURA VENTA", Me.Factura.nro_factura, Me.Factura.fecha, "")
                        Me.Factura.Proceso.fecha_operacion = Me.Factura.fecha
                        Me.Factura.proceso_id = Me.Factura.Proceso.Insert(getConn, gettrn)

                        ' The insert must come before the lines, which copy Me.Factura.id into
                        ' factura_id.
                        Me.Factura.Insert(getConn, gettrn)
                        Me.lstFactura.Add(Me.Factura)
                        ';creo encabezado de entrega
                        Dim ordenEntrega As New modEntities.orden_entrega
                        ordenEntrega.fecha_entrega = fechaDefacturacion
                        ordenEntrega.fechahora = fechaDefacturacion
                        ordenEntrega.nro_factura = Me.Factura.nro_factura
                        ordenEntrega.entidad_id = Me.Factura.entidad_id
                        ordenEntrega.cliente_sucursal_id = pedido.cliente_sucursal_id
                        ordenEntrega.usuario_id = pedido.usuario_id
                        ordenEntrega.Usuario = pedido.Usuario
                        ordenEntrega.tipo = "ENTREGA"

                        ' The delivery order is inserted before the loop, because each delivery
                        ' line stores ordenEntrega.id.
                        ordenEntrega.Insert(getConn, gettrn)
                        'Creo el detalle de la factura
                        For Each Linea As modEntities.pedido_linea In .v_lstPedidoLineaPendiente

                            ' Each pending line produces one invoice line, one stock movement when
                            ' it has a product, one delivery line and a stock decrement, and is
                            ' then marked as invoiced.
                            Dim FactLinea As New modEntities.factura_linea ';Crea los detalles de la factura
                            Me.Factura.lst_FacturaLinea.Add(FactLinea)
                            FactLinea.cantidad = Linea.cantidad
                            FactLinea.producto_id = Linea.producto_id
                            FactLinea.Producto = Linea.Producto
                            FactLinea.cod_bar = Linea.v_ProdCodigo
                            FactLinea.descripcion = Linea.descripcion
                            FactLinea.bonificacion = Linea.bonificacion
                            FactLinea.promocion_linea_id = Linea.promocion_linea_id
                            FactLinea.iva = Linea.iva
                            FactLinea.precio = Linea.precio
                            FactLinea.moneda_id = 1
                            FactLinea.adicionales = Linea.adicionales
                            FactLinea.factura_id = Me.Factura.id
                            Dim o As modEntities.orden_entrega_linea ';Crea los detalles de la orden de Entrega
                            ' The invoice line is inserted before the delivery line and the order
                            ' line, which both take FactLinea.id.
                            FactLinea.Insert(getConn, gettrn)

                            ' Lines with producto_id 0 get no stock movement.
                            If Linea.producto_id > 0 Then
                                Dim MovCantidad As New modEntities.movimiento_cantidad
                                With MovCantidad
                                    .fechahora = fechaDefacturacion
                                    .cantidad = FactLinea.cantidad
                                    .movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("EGRESO", "EGRESO")
                                    ' The depot comes from the "Deposito por Defecto" parameter,
                                    ' with the first branch depot as its default. The same lookup
                                    ' at the delivery line keeps the movement and the delivery
                                    ' line on the same depot.
                                    .deposito_id = modEntities.parametro.GetValor("Deposito por Defecto", modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString, "Deposito predeterminado de la sucursal", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                                    .usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                                    .EstadoFila = "N"c
                                    .factura_id = Me.Factura.id
                                    .producto_id = Linea.producto_id
                                    .Insert(getConn, gettrn)
                                End With
                            End If
                            'Creo linea de Entrega
                            o = New modEntities.orden_entrega_linea
                            o.cantidad = FactLinea.cantidad
                            o.cod_bar = FactLinea.Producto.cod_bar
                            o.descripcion = FactLinea.Producto.descripcion
                            o.tipo_entrega = "ENTREGA A DOMICILIO"
                            o.orden_entrega_id = ordenEntrega.id
                            o.factura_linea_id = FactLinea.id

                            o.deposito_id = modEntities.parametro.GetValor("Deposito por Defecto", modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.First.id.ToString, "Deposito predeterminado de la sucursal", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                            o.Insert(getConn, gettrn)
                            'Elimino la cantidad de productos de la sucursal
                            Dim Cant As modEntities.producto_cantidad = Linea.Producto.v_ProductoCantidadSucursalDeposito(o.deposito_id)
                            ' The invoiced quantity is subtracted from the product's stock record
                            ' for the delivery line's depot.
                            Cant.cantidad = Cant.cantidad - Linea.cantidad
                            Dim auxCantidad As modEntities.producto_cantidad = Linea.Producto.v_ProductoCantidadSucursalDeposito(o.deposito_id)

                            auxCantidad.Update(getConn, gettrn)

                            ' Storing the invoice line id on the order line takes it out of the
                            ' pending filter used at the start of the loop.
                            Linea.factura_linea_id = FactLinea.id
                            Linea.Update(getConn, gettrn)

                        Next

                        'Creo el nuevo pago
                        Pago = pagoRecibido
                        ' With no payment supplied, a new one covers the full invoice total. With
                        ' formaPagoId 0, it uses the first payment form whose name contains "cta
                        ' cte" and gets a pago_ctacte record with 1 installment due today. If no
                        ' such form exists, First throws.
                        If Pago Is Nothing Then
                            Pago = New modEntities.pago
                            Pago.factura_id = Factura.id
                            Pago.importe = Factura.v_TotalFactura
                            If formaPagoId = 0 Then
                                Pago.forma_pago_id = modEntities.ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.nombre.ToLower.Contains("cta cte")).ToList.First.id
                            Else
                                Pago.forma_pago_id = formaPagoId
                            End If

                            Pago.proceso_id = Factura.proceso_id
                            Pago.Insert(getConn, gettrn)
                            'Creo el pago de cuenta cte si en el caso que la forma de pago sea vacia
                            If formaPagoId = 0 Then
                                '// crea el pago de ctacte
                                Dim PagCtaCte As New modEntities.pago_ctacte
                                PagCtaCte.pago_id = Pago.id
                                PagCtaCte.cuotas = 1
                                PagCtaCte.vencimiento = modEntities.ClsMain.FechaHoy
                                PagCtaCte.Insert(getConn, gettrn)
                            End If

                        Else
                            ' A supplied payment is linked to this invoice and its process. Its
                            ' PagoCtaCte record is inserted only when the payment form name
                            ' contains "CTA CTE".
                            Pago.factura_id = Factura.id
                            Pago.proceso_id = Factura.proceso_id
                            Pago.Insert(getConn, gettrn)
                            If Pago.Forma_pago.nombre.ToUpper.Contains("CTA CTE") Then
                                Pago.PagoCtaCte.pago_id = Pago.id
                                Pago.PagoCtaCte.Insert(getConn, gettrn)
                            End If
                        End If
                    End With

                    Dim m As New modEntities.moneda
                    ' The first currency in the list is passed, with the session, to
                    ' VentaContable, which builds the accounting entry for the invoice.
                    m = modEntities.ClsEnumerados.Instancia.lst_Moneda.First
                    ';creacion del asiento contable
                    ClsVentaContable.VentaContable(Me.Factura, m, modEntities.ClsVariablesSesion.Instancia, Nothing)
                End If
            Next
            ' The progress form is closed on both paths. Callers receive a plain Exception
            ' carrying only the message.
            Body.Close()
        Catch ex As Exception
            Body.Close()
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the customer's balance is negative, and builds the payment in memory without
    ''' inserting it. For example, a balance of -1500 gives an amount of 1500. The payment form is
    ''' the first with tipo "CTA CTE" and moneda_id 1. The payment and its ctacte record are both
    ''' flagged EstadoFila "N" and added to Factura.lst_Pago for later persistence.
    ''' </summary>
    Public Sub CrearPagoCuentaCorriente()
        If Factura.Cliente.Saldo < 0 Then
            '/// debe se un credito 
            Pago = New modEntities.pago
            With Pago
                .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo = "CTA CTE" And fp.moneda_id = 1).First
                .forma_pago_id = .Forma_pago.id
                .Factura = Factura
                .factura_id = Factura.id
                .importe = Factura.Cliente.Saldo() * -1
                .recargo = 0
                '// crea el pago de ctacte
                With .PagoCtaCte
                    .cuotas = 1
                    .vencimiento = modEntities.ClsVariablesSesion.Instancia.FechaHoy
                    .Pago = Me.Pago
                    .EstadoFila = "N"c
                End With
                .EstadoFila = "N"c
            End With
            Factura.lst_Pago.Add(Pago)
        End If
    End Sub

    ''' <summary>
    ''' Writes the current invoice through the shared connection and transaction.
    ''' </summary>
    Public Sub ActualizarFactura()
        Factura.Update(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Same as above, for the pre-invoice.
    ''' </summary>
    Public Sub ActualizarPreFactura()
        Prefactura.Update(getConn, gettrn)
    End Sub
    ''' <summary>
    ''' Each advance credit note is numbered from its own point of sale, sucursal, tipo and
    ''' conciliado flag. When the main invoice has an "NC ANTICIPOS" payment, its amount is negated
    ''' into the note's first line price and first payment. For example, 500 becomes -500.
    ''' </summary>
    Protected Sub PrepararNCPorAnticipos()

        For Each fact As factura In lstNCAnticipos
            With fact
                .nro_factura = .Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq(.ReturnLastNro(.sucursal_id, .tipo, .conciliado, .pto_vta_id), 8, "0", True)

                Dim pagoNCAnt As modEntities.pago = Factura.lst_Pago.Find(Function(p) p.forma_pago_id = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(fp) fp.nombre = "NC ANTICIPOS").id)
                If pagoNCAnt IsNot Nothing Then
                    .lst_FacturaLinea.First.precio = pagoNCAnt.importe * -1
                    .lst_Pago.First.importe = pagoNCAnt.importe * -1
                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Adds continuation invoices when the lines exceed the per-sheet limit, which defaults to 20.
    ''' Example: 45 lines give can 2 and resto 5, so max is 3 and fx runs 1 to 2, creating sheets 2
    ''' and 3. With 40 lines, max is 2 and one extra is made. With 20 or fewer, none is made.
    ''' </summary>
    Private Sub GenerarFacturasExtrasDebidoAlPreImpreso()
        'Compruebo la cantidad de lineas en el formulario
        Dim cantCli As Integer = modEntities.parametro.GetValor("CANTIDAD DE LINEAS EN PRE IMPRESO", 20, "Especifica la cantidad de lineas que se pueden imprimir en el papel pre impreso")
        'variable de maximo
        Dim max As Integer = 1
        Dim can As Integer = 0
        Dim resto As Integer = Factura.lst_FacturaLinea.Count
        can = Factura.lst_FacturaLinea.Count \ cantCli
        resto = Factura.lst_FacturaLinea.Count Mod cantCli
        max = can
        If resto > 0 Then max += 1
        'creo n Facturas
        For fx = 1 To max - 1
            Dim fac_ext As New modEntities.factura
            Dim Proceso As modEntities.proceso
            fac_ext = Factura.Clone
            ' Sheet fx takes the main number plus fx and keeps the 5-character prefix. For
            ' example, 0003-00000125 yields 0003-00000126 and then 0003-00000127.
            Dim nro_ini As Integer = CInt(Microsoft.VisualBasic.Right(Factura.nro_factura, 8))
            Dim nro As String = Microsoft.VisualBasic.Left(Factura.nro_factura, 5) & FuncUtiles.CerosAIzq(nro_ini + fx, 8, "0", True)
            ' Each continuation sheet gets its own process, inserted first so that its id goes
            ' into proceso_id.
            Proceso = New modEntities.proceso("FACTURA VENTA TRANSPORTE", nro, fac_ext.fecha, "")
            Proceso.fechahora = modEntities.ClsMain.FechaHora
            Proceso.Insert(getConn, gettrn)
            fac_ext.nro_factura = nro
            fac_ext.observacion = "Factura principal nro.: " & Me.Factura.nro_factura & " - Hoja nº : " & fx + 1 & " de " & max.ToString
            fac_ext.proceso_id = Proceso.id
            fac_ext.Insert(getConn, gettrn)
            Dim f As New modEntities.factura_linea
            'crea detalle
            With f
                .cantidad = 0
                .factura_id = fac_ext.id
                .moneda_id = 1
                .descripcion = "Factura principal nro.: " & Me.Factura.nro_factura & " - Hoja nº : " & fx + 1 & " de " & max.ToString
                .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                .cod_bar = Me.Factura.id
                .Insert(getConn, gettrn)
            End With
            fac_ext.lst_FacturaLinea = Nothing
            fac_ext.lst_FacturaLinea.Add(f)
            Dim m As New modEntities.moneda
            m = modEntities.ClsEnumerados.Instancia.lst_Moneda.First
            ' Only conciliado copies get a libro_diario row, on the account from
            ' getCuentaId("IVA", "DEBITO", 21). It is written through the session's connection and
            ' transaction.
            If fac_ext.conciliado Then
                Dim ld As New modEntities.libro_diario(modEntities.impuesto.getCuentaId("IVA", "DEBITO", 21), 0, 0, fac_ext.conciliado, fac_ext.fecha, fac_ext.proceso_id, fac_ext.Cliente.id, 1, True, fac_ext.nro_factura, 0, 0)
                ld.Insert(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
            End If


        Next

    End Sub

    ''' <summary>
    ''' Delegates to the two-flag overload with both flags False.
    ''' </summary>
    Public Sub PersistirFacturaVentaCantidad()
        PersistirFacturaVentaCantidad(False, False)
    End Sub

End Class
