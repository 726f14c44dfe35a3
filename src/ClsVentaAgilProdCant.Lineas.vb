' Keeps the lines of a quick-sale invoice held in Me.Factura. It adds product, service-concept and
' promotion lines, picks their VAT, works out the next invoice number, and edits the price,
' discount or total quantity of existing lines. AgregarLinea first looks up lines that already
' match through getLineasMismoProductoServicio, then either merges into them or builds a new
' factura_linea and appends it to Factura.lst_FacturaLinea. Several methods open modal dialogs and
' read the user's choice from the form's Tag; a cancelled dialog makes them return Nothing, False
' or an empty promocion_linea. Option Compare Text makes string tests such as "PORCENTAJE", "NOTA
' DE CREDITO" or EstadoFila "D" case-insensitive.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain


    ''' <summary>
    ''' Sources are checked in the order product, service, promotion, and the first with a positive
    ''' id wins. Null arguments are replaced by new instances so the id checks need no null tests.
    ''' Returns the new or merged line, or Nothing when a product has no price or a service's
    ''' provider choice fails or is cancelled.
    ''' </summary>
    Friend Function AgregarLinea(prodCant As producto_cantidad,
                                 servicio As servicio,
                                 promocionLinea As promocion_linea,
                                 listaPrecioId As Integer)


        If prodCant Is Nothing Then prodCant = New producto_cantidad
        If servicio Is Nothing Then servicio = New servicio
        If promocionLinea Is Nothing Then promocionLinea = New promocion_linea


        ' Lines match on product, service, price list, promotion and the current deposit. The
        ' first match is the one merged into, and cantLineas is the total over all matches, e.g.
        ' lines of 2 and 3 give 5.
        Dim lineas As List(Of factura_linea) = Me.getLineasMismoProductoServicio(prodCant.producto_id,
                                                                                 servicio.id, listaPrecioId, promocionLinea.id, Deposito.id)
        Dim facturaLinea As factura_linea = Nothing
        Dim cantLineas As Decimal = 0

        If lineas.Count > 0 Then
            facturaLinea = lineas.First
            cantLineas = lineas.Sum(Function(l) l.cantidad)
        End If

        If facturaLinea Is Nothing Then

            facturaLinea = New factura_linea
            With facturaLinea

                .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                If prodCant.producto_id > 0 Then
                    .cantidad = prodCant.v_CantidadSeleccionada
                    .cod_bar = prodCant.Producto.cod_bar
                    .descripcion = prodCant.Producto.descripcion
                    .vDescripcionResguardo = .descripcion
                    .vAdicListaPrecioId = listaPrecioId
                    ' The price comes from the product for the chosen list. A zero price stops the
                    ' addition before the Add below, so the invoice is left unchanged.
                    .precio = prodCant.Producto.vPrecioVta(0, listaPrecioId)
                    .producto_id = prodCant.producto_id
                    .Producto = prodCant.Producto
                    .v_deposito_id = Me.Deposito.id
                    .deposito_id = Me.Deposito.id
                    .iva = GetIvaProducto(prodCant)
                    .vTipoIvaAdic = prodCant.Producto.vTipoIvaAdic
                    If .precio = 0 Then
                        MessageBox.Show(String.Format("El Producto {0} no tiene precio, no se va a agregar", .descripcion), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing
                    End If

                    ' The automatic promotion is evaluated once the line's fields are filled and
                    ' before the line joins the invoice.
                    Me.AgregarPromocionAutomatica(facturaLinea)
                ElseIf servicio.id > 0 Then

                    ' Services tied to a provider category require the user to pick a provider of
                    ' that category, whose entidad_id goes on the line. No provider with that
                    ' category, or a cancelled dialog, aborts the addition.
                    If servicio.vCategoriaProvIdAdic > 0 Then

                        Dim lstCat As New List(Of Integer)
                        lstCat.Add(servicio.vCategoriaProvIdAdic)
                        Dim lstProv As List(Of proveedor) = proveedor.FillListByFilter(getConn, "", "", "", 0, "", False, lstCat)

                        If lstProv.Any() Then

                            Dim dlg As New FrmIngresar("Indique el proveedor al cual registrar el concepto:", "Proveedor", lstProv, "id", "v_ProveedorAyN", "")
                            ClsEstilo.AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
                            If dlg.ShowDialog() = DialogResult.OK Then
                                .entidad_id = DirectCast(dlg.Tag, proveedor).entidad_id
                            Else
                                Return Nothing
                            End If
                        Else
                            MessageBox.Show(String.Format("No se puede utilizar este concepto porque no existe ningún proveedor con la categoría '{0}'.", servicio.vCategoriaProvAdic.categoria))
                            Return Nothing
                        End If
                    End If

                    ' A service line starts at quantity 1, with the service's fixed amount as its
                    ' price.
                    .cantidad = 1
                    .descripcion = servicio.descripcion
                    .precio = servicio.importe
                    .servicio_id = servicio.id
                    .iva = servicio.iva

                ElseIf promocionLinea.id > 0 Then
                    .cantidad = 1
                    .descripcion = promocionLinea.descripcion
                    .promocion_linea_id = promocionLinea.id

                    ' On conciliado invoices, the promotion takes the VAT of the active line with
                    ' the largest positive subtotal. If no such line exists, it takes the default
                    ' sale VAT when that setting is numeric. Otherwise iva keeps its default.
                    If Me.Factura.conciliado Then


                        Dim lstIva = Me.Factura.lst_FacturaLinea.Select(Function(x) New With {x.v_Subtotal, x}).
                                        Where(Function(a) a.x.EstadoFila <> "D" And a.v_Subtotal > 0).
                                        OrderByDescending(Function(a) a.v_Subtotal).
                                        Select(Function(a) New With {a.x.iva, a.x.vTipoIvaAdic}).ToList


                        If Not lstIva Is Nothing AndAlso lstIva.Any Then
                            .iva = lstIva.First.iva
                            .vTipoIvaAdic = lstIva.First.vTipoIvaAdic
                        Else
                            Dim v = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If IsNumeric(v) Then
                                .iva = CDec(v)
                            End If
                        End If
                    End If

                    ' A percentage promotion discounts the current invoice total, rounded to 2
                    ' decimals: a total of 1500 at 10 gives a bonificacion of 150. An amount
                    ' promotion uses descuento as is. Both store the value as an adicional.
                    If promocionLinea.tipo = "PORCENTAJE" Then
                        .bonificacion = Math.Round(Me.Factura.v_TotalFactura * promocionLinea.descuento / 100, 2)
                        .setAdicional("porcentaje_promocion", promocionLinea.descuento)
                    ElseIf promocionLinea.tipo = "IMPORTE" Then
                        .bonificacion = promocionLinea.descuento
                        .setAdicional("importe_promocion", promocionLinea.descuento)
                    End If

                End If
            End With
            Me.Factura.lst_FacturaLinea.Add(facturaLinea)

        Else
            ' Merging a product into a credit note adds only to the first matching line. On other
            ' invoices, the new total across all matching lines is set through
            ' ModificarCantidadLineaFactura (existing 5 plus 2 selected gives 7), and the
            ' automatic promotion is rechecked. Service and promotion matches add 1.
            If prodCant.producto_id > 0 Then
                If Me.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    facturaLinea.cantidad += prodCant.v_CantidadSeleccionada
                Else
                    Dim cant As Decimal = cantLineas + prodCant.v_CantidadSeleccionada
                    ModificarCantidadLineaFactura(lineas, cant)
                    Me.AgregarPromocionAutomatica(facturaLinea)
                End If
            Else
                facturaLinea.cantidad += 1
            End If

        End If

        Return facturaLinea
    End Function
    ''' <summary>
    ''' VAT is only worked out for conciliado invoices; all others get 0. When the product has an
    ''' IVA calculation rule for the session's company with no provider, ObtenerIVA is applied to
    ''' that company's rules. Otherwise the numeric default setting is used, else 0.
    ''' </summary>
    Private Function GetIvaProducto(prodCant As producto_cantidad) As Decimal
        If Me.Factura.conciliado Then

            If prodCant.Producto.lstProductoCalculo.FindAll(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA").Any Then
                Return prodCant.Producto.ObtenerIVA(prodCant.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
            Else
                Dim v = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                If IsNumeric(v) Then
                    Return CDec(v)
                End If
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Sets the type and point of sale on Me.Factura as a side effect before the number is
    ''' computed. Fiscal points of sale take the printer's last number plus 1: EPSON_TICKET uses its
    ''' own class, while other brands use the shared iFiscal, created on first use. Non-fiscal
    ''' points use ReturnLastNro without adding 1. The result is formatted by CerosAIzq to 8 places.
    ''' </summary>
    Friend Function GetNroFactura(tipo As String, ptoVta As pto_vta) As String

        Dim nroAImprimir As String

        Me.Factura.tipo = tipo
        Me.Factura.Pto_vta = ptoVta

        With Me.Factura.Pto_vta

            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                If .PtoVtaFiscal.marca = "EPSON_TICKET" Then

                    Dim tmpIFiscal As New modFiscal.ClsFiscalEPSONTICKET(ptoVta)
                    nroAImprimir = FuncUtiles.CerosAIzq(tmpIFiscal.BuscarUltimoNroGenerado(Me.Factura.tipo, Me.Factura.tipo_factura) + 1, 8, "0", True)
                Else
                    If iFiscal Is Nothing Then
                        iFiscal = New modFiscal.ClsFiscal
                    End If
                    nroAImprimir = FuncUtiles.CerosAIzq(iFiscal.getUltimoNroFactura(Me.Factura) + 1, 8, "0", True)

                End If

            Else
                nroAImprimir = FuncUtiles.CerosAIzq(Me.Factura.ReturnLastNro(Me.Factura.sucursal_id, tipo, Me.Factura.conciliado, .id), 8, "0", True)

            End If
        End With

        Return nroAImprimir
    End Function

    ''' <summary>
    ''' Joins the point of sale's vNro and the invoice number with a hyphen. It shares
    ''' GetNroFactura's side effect on Me.Factura.
    ''' </summary>
    Public Function GetPrefijoNroFactura(tipo As String, ptoVta As pto_vta) As String
        Return $"{ptoVta.vNro}-{Me.GetNroFactura(tipo, ptoVta)}"
    End Function

    ''' <summary>
    ''' The concept search is filtered by a subrubro that follows tipoFactura: VENTA gives FACTURA,
    ''' NOTA DE CREDITO gives CREDITO, and any other type gives an empty filter. Returns the chosen
    ''' service, or Nothing on cancel.
    ''' </summary>
    Friend Function AbrirBuscarConcepto() As servicio
        Dim subRubroConcepto As String = ""
        Select Case tipoFactura
            Case Is = "VENTA"
                subRubroConcepto = "FACTURA"
            Case Is = "NOTA DE CREDITO"
                subRubroConcepto = "CREDITO"
        End Select

        Dim dlg As New FrmServicios("", True, subRubroConcepto, "CLIENTE")
        Dim frm As Form = modPermisos.ClsPermisos.loadMForm(dlg)
        frm.MdiParent = Nothing
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return DirectCast(frm.Tag, servicio)
        End If
        Return Nothing
    End Function

    Friend Function AbrirBuscarPromocion() As promocion_linea
        ' The promotion dialog gets the invoice total and the client. Only one general promotion
        ' is allowed, meaning an active promotion line with zero price. When one already exists,
        ' or the dialog is cancelled, an empty promocion_linea is returned, so AgregarLinea skips
        ' the promotion path.
        Dim frmPromocion As Form = modPermisos.ClsPermisos.loadMForm(New DlgPromocion("FACTURA CLIENTE", 0, Me.Factura.v_TotalFactura, Nothing, True, True, Nothing, Nothing, Me.Factura.Entidad, Nothing, True, Nothing, Nothing, False))
        frmPromocion.MdiParent = Nothing
        If frmPromocion.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            If Not Me.Factura.lst_FacturaLinea.Any(Function(x) x.EstadoFila <> "D" AndAlso x.promocion_linea_id > 0 And x.precio = 0) Then
                Return DirectCast(frmPromocion.Tag, promocion_linea)
            Else
                MessageBox.Show("La factura ya posee una promoción general.", "Atención")
            End If
        End If
        Return New promocion_linea
    End Function
    ''' <summary>
    ''' Asks for a new price, starting from the first line's price, and writes it to every line in
    ''' lstFl. Returns True only when the user confirms.
    ''' </summary>
    Friend Function ModificarImporte(lstFl As List(Of factura_linea)) As Boolean
        If lstFl.Count > 0 Then
            Dim dlg As New FrmIngresar($"Indique el Importe para: {lstFl.First.descripcion}", "Importe", lstFl.First.precio, "D"c, 0, True, False)
            ClsEstilo.AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
            If dlg.ShowDialog() = DialogResult.OK Then
                Dim valor = dlg.Tag

                Dim lin = lstFl.First
                Dim lst = Me.getLineasMismoProductoServicio(lin.producto_id, lin.servicio_id, lin.vAdicListaPrecioId, lin.promocion_linea_id, Me.Deposito.id)
                For Each l In lstFl
                    l.precio = valor
                Next

                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Clears the discount and the promotion link on each given line and flags it with
    ''' QUITAR_PROMO. Returns False only for an empty list.
    ''' </summary>
    Friend Function QuitarBonificacion(lstFl As List(Of factura_linea)) As Boolean
        If lstFl.Count > 0 Then
            Dim lin = lstFl.First
            Dim lines = Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.promocion_linea_id = lin.promocion_linea_id)
            For Each l In lstFl
                l.bonificacion = 0
                l.promocion_linea_id = 0
                l.Promocion_linea = Nothing
                l.setAdicional("QUITAR_PROMO", "1")
            Next

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Acts only when the list holds at least one non-promotion line. On normal invoices, the list
    ''' is widened to every line matching the first non-promotion line, using that line's own
    ''' deposit. Credit notes keep the list as passed.
    ''' </summary>
    Friend Function ModificarCantidadUnificado(lstFl As List(Of factura_linea)) As Boolean
        If lstFl.Count > 0 Then

            If lstFl.Exists(Function(x) Not x.vEsLineaPromocion) Then

                Dim lstDeps = lstFl.Select(Function(x) x).ToList
                Dim esNc As Boolean = Me.Factura.tipo_factura = "NOTA DE CREDITO"
                If Not esNc Then
                    Dim lin = lstFl.Find(Function(x) Not x.vEsLineaPromocion)
                    lstFl = Me.getLineasMismoProductoServicio(lin.producto_id, lin.servicio_id, lin.vAdicListaPrecioId, lin.promocion_linea_id, lin.deposito_id)
                End If


                Dim lstFacLin As New List(Of factura_linea)

                ' When some line has neither product nor service, only the first non-promotion
                ' line sets the current quantity; otherwise the quantities of all lines are
                ' summed.
                If lstFl.Exists(Function(x) x.producto_id = 0 AndAlso x.servicio_id = 0) Then
                    lstFacLin.Add(lstFl.Find(Function(x) Not x.vEsLineaPromocion))
                Else
                    lstFacLin = lstFl
                End If

                Dim cant As Decimal = lstFacLin.Sum(Function(x) x.cantidad)
                Dim f As String = "I"
                ' The dialog accepts decimals only when stock quantities are configured to use
                ' them; otherwise it takes integers.
                If modStock.ClsProductoCantidad.UsaProductoCantidadDecimales Then

                    f = "D"
                End If

                Dim dlg As New FrmIngresar($"Indique la cantidad total para: {lstFl.Find(Function(x) Not x.vEsLineaPromocion).descripcion}", "Cantidad", cant, f, 0, True, False)
                ClsEstilo.AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
                If dlg.ShowDialog() = DialogResult.OK Then
                    Dim v = dlg.Tag
                    Dim paramAutorReq As Boolean = "1" = modEntities.parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.", ClsEnumerados.Acceso.Sistema, "VENTA")

                    ' Increases are always applied. Decreases need the setting to be off or the
                    ' user to hold QUITAR LINEA FACTURA VENTA: with the setting at "1", going from
                    ' 5 to 3 needs that permission. An equal value changes nothing and returns
                    ' False.
                    If (v > cant) OrElse
                        (v < cant AndAlso (paramAutorReq = False OrElse modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA", True, "", "Creado dinamicamente, agregar descripcion"))) Then
                        ' Credit notes get both the old and new totals, while invoices get only
                        ' the new total.
                        If esNc Then
                            Return Me.ModificarCantidadLineaNC(lstFl, cant, v)
                        Else
                            Return Me.ModificarCantidadLineaFactura(lstFl, v)
                        End If
                    End If

                End If
            End If
        End If

        Return False
    End Function


End Class
