Option Compare Text

Imports modEntities
Imports modFunciones
Imports modProduccion
Imports modStock
Imports modTesoreria
Imports modTarjeta
Imports Telerik.WinControls.UI
Imports modImagenes
Imports System.Linq.Expressions
Imports Telerik.WinControls

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Agrupa pedidos y calcula totales por producto
    ''' </summary>
    Public Function CalcularResumen() As IList

        ' Only order lines not yet invoiced (factura_linea_id = 0) are summed, grouped by product;
        ' stock, description and product come from the first line of each group. An empty order
        ' list gives an empty list.
        Return lstPedido.
            SelectMany(Function(p) p.lst_Pedido_linea, Function(p, pl) New With {p, pl}).
            Where(Function(a) a.pl.factura_linea_id = 0).
            GroupBy(Function(a) a.pl.producto_id, Function(a) a.pl, Function(producto_id, a) New With {producto_id, .Group = a}).
            Select(Function(a) New With {
                       .vStockSuc = a.Group.First.Producto.vSucursalStock,
                       .vdescripcion = a.Group.First.Producto.descripcion,
                       .producto_id = a.Group.First.producto_id,
                       .cantidad = a.Group.Sum(Function(x) x.cantidad),
                       .producto = a.Group.First.Producto
            }).ToList

    End Function

    ''' <summary>
    ''' debe LLamarse antes de agregar las líneas de la nota de crédito.
    ''' </summary>
    Public Sub VincularLineasFacturaNC()

        ' Lines are linked only when there is no prefactura, so with one this method changes
        ' nothing.
        If Prefactura.id = 0 Then
            ' Takes one line per service, skipping deleted rows and card-interest services, so the
            ' reason is asked once per service.
            For Each LineaServicio As factura_linea In Factura.lst_FacturaLinea.
                    Where(Function(l) l.EstadoFila <> "D" And l.servicio_id > 0 And l.Servicio.tipo.Trim.ToUpper <> "INTERES TARJETA").
                    GroupBy(Function(l) l.servicio_id, Function(servicio_id, a) New With {servicio_id, .Group = a}).
                    Select(Function(a) a.Group.First())

                Dim frmMotivoNC As FrmMotivoNC = New FrmMotivoNC(LineaServicio.descripcion)
                Dim obs As String = ""
                If modEntities.cfg_Configuracion.Param_INDICAR_MOTIVO_DEVOLUCION_NOTA_DE_CREDITO Then
                    ' obs stays empty when the dialog is cancelled or the parameter is off.
                    If frmMotivoNC.ShowDialog = Windows.Forms.DialogResult.OK Then obs = CStr(frmMotivoNC.Tag)
                End If


                ' Every line coming from an order line of this service gets the same reason and is
                ' linked to its own id.
                For Each FactLinea In Factura.lst_FacturaLinea.FindAll(Function(l) l.InfoPedidoLinea.servicio_id = LineaServicio.servicio_id)
                    FactLinea.CredDeb.factura_linea_id = FactLinea.id
                    FactLinea.CredDeb.observaciones = obs
                Next

                LineaServicio.CredDeb.Factura_linea = Nothing

            Next

            ' Non-service lines are each linked to themselves. Promotion lines get no reason
            ' prompt.
            For Each linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And x.servicio_id = 0)
                linea.CredDeb.factura_linea_id = linea.id
                If Not linea.vEsLineaPromocion Then
                    If modEntities.cfg_Configuracion.Param_INDICAR_MOTIVO_DEVOLUCION_NOTA_DE_CREDITO Then

                        Dim frmMotivoNC As FrmMotivoNC = New FrmMotivoNC(linea.descripcion)
                        If frmMotivoNC.ShowDialog = Windows.Forms.DialogResult.OK Then
                            linea.CredDeb.observaciones = CStr(frmMotivoNC.Tag)
                        Else
                            '-SI el usuario no ingreso el motivo, no guardar interfacturas.
                        End If

                    End If
                    '-No tienen interfacturas los productos en promocion.
                End If
                ' Clears the reference, leaving only factura_linea_id as the link.
                linea.CredDeb.Factura_linea = Nothing
            Next


        End If

    End Sub
    ''' <summary>
    ''' La idea de esta rutina es utilizar los importes de la factura normales positivos
    ''' y "invertirlos" para devoluciones. Esto básicamente es lo que hago.
    ''' </summary>
    Public Sub ImportesNegativos(Optional ByVal InvertirTodo As Boolean = False)

        With Factura

            For Each l In .lst_FacturaLinea

                ' Credit notes keep prices negative and other invoices keep them positive.
                ' InvertirTodo flips every line. A zero price is never flipped unless InvertirTodo
                ' is set. Example: a credit-note line with precio 150 and bonificacion 10 becomes
                ' -150 and -10.
                If InvertirTodo OrElse (.tipo_factura = "NOTA DE CREDITO" And l.precio > 0) _
                    OrElse (.tipo_factura <> "NOTA DE CREDITO" And l.precio < 0) Then
                    l.precio = l.precio * -1
                    l.bonificacion = l.bonificacion * -1
                End If
            Next

            For Each p In .lst_Pago
                ' Payments follow the same sign rule as the lines.
                If InvertirTodo OrElse (.tipo_factura = "NOTA DE CREDITO" And p.importe > 0) _
                    OrElse (.tipo_factura <> "NOTA DE CREDITO" And p.importe < 0) Then
                    p.importe *= -1
                End If
            Next

        End With

    End Sub
    ''' <summary>Controla que los productos a ingresar en una nota de crédito no esten dados de baja.</summary>
    Public Function ControlarProductosADevolver() As Boolean
        If Factura.tipo_factura = "NOTA DE CREDITO" Then

            ' Only non-deleted lines with a stock product are checked. Other invoice types always
            ' pass.
            Dim lstProdBaja As List(Of producto) = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.producto_stk_id > 0 AndAlso x.Producto_stk.Producto.vDadoDeBajo).
            Select(Function(x) x.Producto_stk.Producto).ToList

            If lstProdBaja IsNot Nothing AndAlso lstProdBaja.Count > 0 Then
                Dim titulo As String = "No se pueden ingresar los productos porque fueron dados de baja. Quítelos de la Nota de Crédito, o reactívelos antes de ingresarlos."
                ' Distinct lists a product once even if it appears on several lines.
                Dim codsDesc As String = String.Join(", ", lstProdBaja.Select(Function(x) x.vCodDesc).Distinct())
                Dim confirmar As New FrmConfirmar(titulo, codsDesc, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
                confirmar.ShowDialog()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>Obtiene la Id del cliente,el configurado en Factura o el Id de Sucursal para "Consumidor Final"</summary>
    Public Function GetClienteDefectoId() As Integer

        ' A customer already set on the invoice takes precedence over the parameter.
        If Me.Cliente.id > 0 Then Return Me.Cliente.id
        'Devolver Cliente 0 si no existe cliente en sucursal
        Dim ClienteActualId = parametro.GetValor("ID CLIENTE CONSUMIDOR FINAL", "0", "ID identificador del cliente CONSUMIDOR FINAL. Consúltelo al administrador del sistema.", ClsEnumerados.Acceso.Administrador, "VENTA")
        ' A blank or non-numeric parameter falls back to 0.
        If Not String.IsNullOrWhiteSpace(ClienteActualId) AndAlso IsNumeric(ClienteActualId) Then
            Return CInt(ClienteActualId)
        End If

        Return 0
    End Function
    ''' <summary>Asigna pie en Factura y en el Adicional.</summary>
    Public Sub AsignarPie(c As caracteristica)
        ' The characteristic id is stored even when it is 0. In that case the footer text is
        ' cleared instead of generated.
        Factura.setAdicional(Factura.vNombreAdicCaracteristicaPie, c.id)
        If c.id > 0 Then Me.Factura.setAdicional(Factura.vNombreAdicPie, factura.generarPie(Factura, c)) Else Me.Factura.setAdicional(Factura.vNombreAdicPie, "")
    End Sub
    Public Sub AsignarSucursal(c As caracteristica)
        Factura.setAdicional(Factura.vNombreAdicCaracteristicaPie, c.id)
        If c.id > 0 Then Me.Factura.setAdicional(Factura.vNombreAdicPie, factura.generarPie(Factura, c)) Else Me.Factura.setAdicional(Factura.vNombreAdicPie, "")
    End Sub
#Region "Rutinas frmFactura"

    ''' <summary>
    ''' Asigna como datasource la lista de líneas de la factura para actualizar la grilla.
    ''' </summary>
    Public Sub ActualizarGrilla(ByVal dgv As System.Windows.Forms.DataGridView)

        dgv.DataSource = Me.Factura.getSourceLineas

    End Sub
    Public Sub ActualizarGrillaPrefactura(ByVal dgv As System.Windows.Forms.DataGridView)

        dgv.DataSource = Me.Prefactura.getSourceLineasPrefactura

    End Sub
    Public Overridable Sub ActualizarPagos()


        'Para CTA CTE, los importes son y deben ser iguales entre Facturas y Pagos,
        'siempre se le aplica un pago por el total a la forma 'CTA CTE'
        'NOTA: Esto aplicaría para las facturas normales y crédito.
        Dim lstPagos As New List(Of pago)

        For Each p As pago In Me.Factura.lst_Pago
            If p.Forma_pago.tipo = "CTA CTE" Then
                ' CTA CTE payments are kept with their sign inverted. Every other payment is
                ' dropped and replaced by one CTA CTE payment for the negated total, e.g. cash 100
                ' plus card 50 becomes a single CTA CTE payment of -150.
                p.importe *= -1
                lstPagos.Add(p)
            End If
        Next

        'Sumar todo lo que no sea cta cte
        'de manera que sea negativo para facturas o positivo para notas de crédito.
        If Me.Factura.lst_Pago.
                Where(Function(p) p.Forma_pago.tipo <> "CTA CTE").
                Count > 0 Then

            Dim pagoCta As New pago
            With pagoCta
                ' First() throws InvalidOperationException if no form of payment of type CTA CTE
                ' is loaded.
                .forma_pago_id = modEntities.ClsEnumerados.Instancia.Formas_Pago.
                    Where(Function(f) f.tipo = "CTA CTE").
                    Select(Function(f) f.id).
                    First()
                .importe = Me.Factura.lst_Pago.
                    Where(Function(pa) pa.Forma_pago.tipo <> "CTA CTE").
                    Sum(Function(pa) pa.importe)
                .importe *= -1
                .PagoCtaCte.cuotas = 1
                pagoCta.recargo = 0
                ' The folded payment is one instalment with no surcharge, due today.
                .PagoCtaCte.vencimiento = Me.FechaHoy


            End With
            lstPagos.Add(pagoCta)

        End If


        ' Replaces the payment list, so the original non-CTA CTE payments are no longer on the
        ' invoice.
        Me.Factura.lst_Pago = lstPagos
    End Sub


    Public Sub ActualizarPagosCredito()
        ActualizarPagosCredito(True, True)
    End Sub



#End Region


End Class
