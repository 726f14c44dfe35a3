' Sales-invoice calculations: summarising pending order lines, choosing credit/debit services,
' linking invoice lines to their credit/debit records, fixing the signs of prices and payments to
' match the document type, blocking credit notes that would restock deactivated products, setting
' footer extras, binding grids and rebuilding payments. Nearly every method reads and changes the
' shared Factura object and its lst_FacturaLinea and lst_Pago lists, so each result depends on
' what those lists hold when it is called. Option Compare Text makes every string comparison here
' case-insensitive, including the "NOTA DE CREDITO" and "CTA CTE" checks.
Option Compare Text

Imports modEntities
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Calculos"

    Public Function CalcularResumen() As IList
        ' Only order lines not yet invoiced (factura_linea_id = 0) are grouped by product; each
        ' row sums the pending quantity and takes stock, description and product from the group's
        ' first line. For example, two pending lines of one product with quantities 2 and 3 give a
        ' single row with totalPedido 5.
        Dim Items = From p In lstPedido
                    From pl In p.lst_Pedido_linea
                    Where pl.factura_linea_id = 0
                    Group pl By producto_id = pl.producto_id Into Group
                    Select totalStock = Group.First.Producto.vSucursalStock,
                        descripcion = Group.First.Producto.descripcion,
                        producto_id = Group.First.producto_id,
                        totalPedido = Group.Sum(Function(x) x.cantidad),
                        Producto = Group.First.Producto
        Return Items.ToList
    End Function

    Public Function getServiciosNCND(paraLinea As Boolean) As List(Of servicio)
        ' Any invoice type other than a credit note maps to "DEBITO", so ordinary invoices get
        ' debit services.
        Dim TipoCredeb = IIf(Factura.tipo_factura = "NOTA DE CREDITO", "CREDITO", "DEBITO")
        Dim lstServ As List(Of servicio)

        If paraLinea Then
            lstServ = ClsEnumerados.Instancia.lstServicio.Where(Function(s) s.tipo_credeb = TipoCredeb).ToList
        Else
            lstServ = ClsEnumerados.Instancia.lstServicio.Where(Function(s) s.tipo_credeb = TipoCredeb).ToList
        End If

        Return lstServ
    End Function

    Public Sub VincularLineasFacturaNC()
        If Prefactura.id = 0 Then
            'Esto es para que me enlace siempre las líneas de la factura comercial con las del cred deb
            'De esta manera puedo calcular el vinculable de cada línea de la factura para hacer la NC sin necesidad de grabar el thistory
            For Each lf As factura_linea In (From l In Factura.lst_FacturaLinea Where l.EstadoFila <> "D" And l.servicio_id > 0 And l.Servicio.tipo.Trim.ToUpper <> "INTERES TARJETA" Group By servicio_id = l.servicio_id Into Group Select Group.First)
                ' One dialog per distinct service among non-deleted lines, skipping "INTERES
                ' TARJETA" services; the motive is kept only when the configuration asks for it
                ' and the user confirms.
                Dim frmMot As New FrmMotivoNC(lf.descripcion)
                Dim Motivo = ""
                If modEntities.cfg_Configuracion.Param_INDICAR_MOTIVO_DEVOLUCION_NOTA_DE_CREDITO AndAlso frmMot.ShowDialog = DialogResult.OK Then
                    Motivo = frmMot.Tag
                End If
                frmMot.Dispose()

                ' Matching is by tipo_credeb alone, so each pass rewrites the same set of lines;
                ' with two services of the same kind, the motive from the later dialog is the one
                ' that stays.
                For Each lfc As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(u) u.Servicio.tipo_credeb = lf.Servicio.tipo_credeb)
                    lfc.CredDeb.factura_linea_id = lfc.id
                    lfc.CredDeb.observaciones = Motivo
                Next

                ' Only the id link set above remains; the object reference on CredDeb is cleared.
                lf.CredDeb.Factura_linea = Nothing
            Next

            ' Product lines (servicio_id 0) that are not deleted each get their own link and,
            ' unless they are promotion lines, their own motive dialog.
            For Each lf As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And x.servicio_id = 0)
                lf.CredDeb.factura_linea_id = lf.id

                If Not lf.vEsLineaPromocion Then
                    If modEntities.cfg_Configuracion.Param_INDICAR_MOTIVO_DEVOLUCION_NOTA_DE_CREDITO Then
                        Dim frmMot As New FrmMotivoNC(lf.descripcion)
                        If frmMot.ShowDialog = DialogResult.OK Then
                            lf.CredDeb.observaciones = frmMot.Tag
                        End If
                    End If
                End If

                lf.CredDeb.Factura_linea = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sign rule: in a credit note prices and payments are negative, in any other type positive;
    ''' InvertirTodo flips everything regardless. For example, a credit-note line with precio 100
    ''' and bonificacion 10 becomes -100 and -10, while a line already at -100 is left alone.
    ''' </summary>
    Public Sub ImportesNegativos(Optional ByVal InvertirTodo As Boolean = False)
        With Factura
            For Each fl As factura_linea In .lst_FacturaLinea
                If (InvertirTodo) OrElse
                    (.tipo_factura = "NOTA DE CREDITO" And fl.precio > 0) OrElse
                    (.tipo_factura <> "NOTA DE CREDITO" And fl.precio < 0) Then
                    fl.precio *= -1
                    ' The discount is flipped together with the price, whatever its own sign.
                    fl.bonificacion *= -1
                End If
            Next
            ' Payments follow the same sign rule, tested on importe.
            For Each pago As pago In Factura.lst_Pago
                If (InvertirTodo) OrElse
                    (.tipo_factura = "NOTA DE CREDITO" And pago.importe > 0) OrElse
                    (.tipo_factura <> "NOTA DE CREDITO" And pago.importe < 0) Then
                    pago.importe *= -1
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns False after showing the distinct code-descriptions of deactivated products found on
    ''' non-deleted stock lines of a credit note; every other invoice type returns True without
    ''' checking.
    ''' </summary>
    Public Function ControlarProductosADevolver() As Boolean
        'DEVOLUCION: Controlo que no quieran ingresar al stock productos dados de baja
        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            'Controlo que hayan devuelto productos ya dados de baja, porque no pueden reingresar al stock
            Dim lstProdDadosBaja As List(Of producto) = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.producto_stk_id > 0 AndAlso x.Producto_stk.Producto.vDadoDeBajo).Select(Function(x) x.Producto_stk.Producto).ToList
            If lstProdDadosBaja IsNot Nothing AndAlso lstProdDadosBaja.Count > 0 Then
                Dim Mensaje As String = "No se pueden ingresar los productos porque fueron dados de baja. Quítelos de la Nota de Crédito, o reactívelos antes de ingresarlos."
                Dim Titulo = String.Join(", ", lstProdDadosBaja.Select(Function(x) x.vCodDesc).Distinct())
                Dim Fc As New FrmConfirmar(Mensaje, Titulo, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False, False)
                Fc.ShowDialog()
                'Si han devuelto productos dados de baja, no se puede grabar
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>El id del cliente por defecto (Consumidor final), aunque la venta tenga otro cliente.</summary>
    Public Function GetClienteDefectoId() As Integer
        Dim IdCli As String = modEntities.parametro.GetValor("ID CLIENTE CONSUMIDOR FINAL",
                                                             "0",
                                                             "ID identificador del cliente CONSUMIDOR FINAL. Consúltelo al administrador del sistema.",
                                                             ClsEnumerados.Acceso.AVANZADO,
                                                             "VENTA")
        ' A blank or non-numeric parameter value yields 0.
        If Not String.IsNullOrWhiteSpace(IdCli) AndAlso IsNumeric(IdCli) Then
            Return CInt(IdCli)
        End If
        Return 0
    End Function

    Public Sub AsignarPie(ByVal c As caracteristica)
        ' The characteristic id is stored first; an id above 0 generates footer text from the
        ' invoice and that characteristic, while 0 or less clears the footer.
        Factura.setAdicional(factura.vNombreAdicCaracteristicaPie, c.id)
        If c.id > 0 Then
            Factura.setAdicional(factura.vNombreAdicPie, factura.generarPie(Factura, c))
        Else
            Factura.setAdicional(factura.vNombreAdicPie, "")
        End If
    End Sub
    ''' <summary>
    ''' Writes the same footer extras as AsignarPie.
    ''' </summary>
    Public Sub AsignarSucursal(ByVal c As caracteristica)
        Factura.setAdicional(factura.vNombreAdicCaracteristicaPie, c.id)
        If c.id > 0 Then
            Factura.setAdicional(factura.vNombreAdicPie, factura.generarPie(Factura, c))
        Else
            Factura.setAdicional(factura.vNombreAdicPie, "")
        End If
    End Sub

#End Region
#Region "GRILLAS"

    Public Sub ActualizarGrilla(dgv As DataGridView)
        ' The grid shows what getSourceLineas returns at call time; later line changes show only
        ' after another call.
        dgv.DataSource = Factura.getSourceLineas
    End Sub

    Public Sub ActualizarGrillaPrefactura(dgv As DataGridView)
        dgv.DataSource = Prefactura.getSourceLineasPrefactura
    End Sub

#End Region
#Region "PAGOS"
    ''' <summary>
    ''' Existing current-account payments are kept with their sign flipped, and all other payments
    ''' collapse into one new current-account payment holding their negated sum. For example, an
    ''' account payment of 100 plus cash 300 and card 200 become account payments of -100 and -500.
    ''' </summary>
    Public Overridable Sub ActualizarPagos()
        Dim Pagos As New List(Of pago)
        'CTA CTE
        For Each pagoCtaCte As pago In Factura.lst_Pago
            If pagoCtaCte.Forma_pago.tipo = "CTA CTE" Then
                pagoCtaCte.importe *= -1
                Pagos.Add(pagoCtaCte)
            End If
        Next

        If Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo <> "CTA CTE").Count > 0 Then
            Dim vPago As New pago

            With vPago
                ' First throws if no payment form of type "CTA CTE" is enumerated.
                .forma_pago_id = (From f In ClsEnumerados.Instancia.Formas_Pago
                                      Where f.tipo = "CTA CTE"
                                      Select f.id).First
                .importe = Factura.lst_Pago.Where(Function(pa) pa.Forma_pago.tipo <> "CTA CTE").Sum(Function(pa) pa.importe)
                .importe *= -1

                ' The generated payment has one instalment, no surcharge and is due today.
                .PagoCtaCte.cuotas = 1
                vPago.recargo = 0
                .PagoCtaCte.vencimiento = FechaHoy
            End With

            Pagos.Add(vPago)
        End If

        ' Replacing the list drops every non-account payment from the invoice.
        Factura.lst_Pago = Pagos
    End Sub

    Public Sub ActualizarPagosCredito()
        ' Calls the two-flag overload with both flags True.
        ActualizarPagosCredito(True, True)
    End Sub

#End Region
End Class
