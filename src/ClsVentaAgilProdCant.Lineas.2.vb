' Builds and edits the lines of the shared Factura for a quick-sale screen: adding a product,
' concept (service) or promotion line, numbering the invoice, opening the concept and promotion
' pickers, and changing price, discount or quantity of chosen lines. AgregarLinea first asks
' getLineasMismoProductoServicio for lines with the same product, service, price list, promotion
' and deposit; it either grows those lines or builds a new factura_linea and appends it to
' Factura.lst_FacturaLinea. Quantity changes on ordinary invoices go through
' ModificarCantidadLineaFactura, while credit notes take their own path. GetNroFactura writes tipo
' and Pto_vta onto Factura before asking for a number, so numbering also changes shared state.
' Option Compare Text makes every string test here, such as "NOTA DE CREDITO" or "PORCENTAJE",
' case-insensitive.
Option Compare Text

#If codigoParcial <> "NO" Then

Partial Public Class ClsVentaAgilProdCant
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Returns the new or grown line, or Nothing when a product has no price or a concept's
    ''' supplier cannot be chosen. Nothing arguments are swapped for empty entities so the id reads
    ''' below cannot fail. A product id wins over a service id, which wins over a promotion id.
    ''' </summary>
    Friend Function AgregarLinea(prodCant As modEntities.producto_cantidad, servicio As modEntities.servicio, promocionLinea As modEntities.promocion_linea, listaPrecioId As Integer)

        If prodCant Is Nothing Then prodCant = New modEntities.producto_cantidad
        If servicio Is Nothing Then servicio = New modEntities.servicio
        If promocionLinea Is Nothing Then promocionLinea = New modEntities.promocion_linea

        '** Consulto las lineas qcumplen con las condiciones del agregado de linea
        Dim lineas As List(Of modEntities.factura_linea) = getLineasMismoProductoServicio(prodCant.producto_id, servicio.id, listaPrecioId, promocionLinea.id, Deposito.id)

        Dim linea As modEntities.factura_linea = Nothing
        ' Total quantity over every matching line, e.g. lines of 2 and 3 give 5, so adding 1 more
        ' later sends 6 to ModificarCantidadLineaFactura.
        Dim cantLineas As Decimal = 0

        If lineas.Count > 0 Then
            'Si encuntra lineas con las caracteriticas, se toma la primera para el resto de la logica
            linea = lineas.First
            ' The quantities of all matching lines are summed; each line keeps its own.
            cantLineas = lineas.Sum(Function(l) l.cantidad)
        End If

        ' Si no encontré, CREO la LINEA
        If linea Is Nothing Then
            linea = New modEntities.factura_linea
            With linea
                .moneda_id = 1
                If prodCant.producto_id > 0 Then 'PRODUCTO
                    .cantidad = prodCant.v_CantidadSeleccionada
                    .cod_bar = prodCant.Producto.cod_bar
                    .descripcion = prodCant.Producto.descripcion
                    .vDescripcionResguardo = .descripcion
                    .vAdicListaPrecioId = listaPrecioId
                    ' The price comes from the chosen price list; a zero price returns before the
                    ' line is appended or any automatic promotion is applied, so the invoice is
                    ' unchanged.
                    .precio = prodCant.Producto.vPrecioVta(0, listaPrecioId)
                    .producto_id = prodCant.producto_id
                    .Producto = prodCant.Producto
                    .v_deposito_id = Deposito.id
                    .deposito_id = Deposito.id

                    .iva = GetIvaProducto(prodCant)
                    .vTipoIvaAdic = prodCant.Producto.vTipoIvaAdic
                    If .precio = 0 Then
                        MessageBox.Show($"El Producto {.descripcion} no tiene precio, no se va a agregar", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing
                    End If

                    ' Promotions are evaluated only after price, quantity and IVA are set, since
                    ' they work from the finished line.
                    AgregarPromocionAutomatica(linea)
                ElseIf servicio.id > 0 Then
                    ' Concepts tied to a supplier category make the user pick a supplier of that
                    ' category, whose entidad_id goes on the line; cancelling or having no such
                    ' supplier returns Nothing and adds nothing.
                    If servicio.vCategoriaProvIdAdic > 0 Then
                        Dim lst As New List(Of Integer)
                        lst.Add(servicio.vCategoriaProvIdAdic)
                        Dim listProv = modEntities.proveedor.FillListByFilter(getConn, "", "", "", 0, "", False, lst)
                        If listProv.Any Then
                            Dim FrmProv = New modFunciones.FrmIngresar("Indique el proveedor al cual registrar el concepto:", "Proveedor", listProv, "id", "v_ProveedorAyN", "")
                            modEstilos.ClsEstilo.AplicarEstilo(FrmProv, modEntities.ClsVariablesSesion.Instancia)
                            If FrmProv.ShowDialog = DialogResult.OK Then
                                .entidad_id = CType(FrmProv.Tag, modEntities.proveedor).entidad_id
                            Else
                                Return Nothing
                            End If
                        Else
                            MessageBox.Show($"No se puede utilizar este concepto porque no existe ningún proveedor con la categoría '{servicio.vCategoriaProvAdic.categoria}'.")
                            Return Nothing
                        End If
                    End If

                    .cantidad = 1
                    .descripcion = servicio.descripcion
                    .precio = servicio.importe
                    .servicio_id = servicio.id
                    .iva = servicio.iva
                ElseIf promocionLinea.id > 0 Then 'PROMOCION
                    .cantidad = 1
                    .descripcion = promocionLinea.descripcion
                    .promocion_linea_id = promocionLinea.id
                    ' On a conciliado invoice the promotion line copies IVA from the line with the
                    ' largest positive subtotal, ignoring "D" rows; e.g. subtotals 100 at 21 and
                    ' 300 at 10.5 give 10.5. With no such line the configured default sale IVA is
                    ' used.
                    If Factura.conciliado Then
                        Dim lstIva = (From x In Factura.lst_FacturaLinea
                                      Select v_Subtotal = x.v_Subtotal, x
                                      Where x.EstadoFila <> "D" And v_Subtotal > 0
                                      Order By v_Subtotal Descending
                                      Select x.iva, x.vTipoIvaAdic).ToList()
                        If Not lstIva Is Nothing AndAlso lstIva.Any Then
                            .iva = lstIva.First().iva
                            .vTipoIvaAdic = lstIva.First().vTipoIvaAdic
                        Else
                            Dim ivaPorDefecto As Decimal = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If IsNumeric(ivaPorDefecto) Then
                                .iva = ivaPorDefecto
                            End If
                        End If
                    End If
                    ' The percentage discount is taken from the invoice total at the moment of
                    ' adding and rounded to 2 decimals, e.g. 1234.50 at 10 gives 123.45. Any other
                    ' tipo leaves bonificacion unset.
                    If promocionLinea.tipo = "PORCENTAJE" Then
                        .bonificacion = Math.Round(Factura.v_TotalFactura * promocionLinea.descuento / 100, 2)
                        .setAdicional("porcentaje_promocion", promocionLinea.descuento)
                    ElseIf promocionLinea.tipo = "IMPORTE" Then
                        .bonificacion = promocionLinea.descuento
                        .setAdicional("importe_promocion", promocionLinea.descuento)
                    End If
                End If
            End With

            ' Only new lines are appended; the branch below changes existing lines in place.
            Factura.lst_FacturaLinea.Add(linea)

        Else 'SI EXISTE
            ' On a credit note only the first matching line grows. Otherwise the new total across
            ' all matching lines is handed to ModificarCantidadLineaFactura and promotions are
            ' re-evaluated. Concepts and promotions simply add 1 to the first line.
            If prodCant.producto_id > 0 Then 'PRODUCTO
                If Factura.tipo_factura = "NOTA DE CREDITO" Then
                    linea.cantidad += prodCant.v_CantidadSeleccionada
                Else
                    Dim cantSuma = cantLineas + prodCant.v_CantidadSeleccionada
                    ModificarCantidadLineaFactura(lineas, cantSuma)
                    AgregarPromocionAutomatica(linea)
                End If
            Else
                linea.cantidad += 1
            End If
        End If

        Return linea

    End Function

    ''' <summary>
    ''' Returns 0 unless the invoice is conciliado. Then, if the product has an IVA calculation row
    ''' for the session company with proveedor_id 0, ObtenerIVA runs over all of that company's
    ''' rows; otherwise the default sale IVA parameter is returned.
    ''' </summary>
    Private Function GetIvaProducto(prodCant As modEntities.producto_cantidad) As Decimal
        If Factura.conciliado Then
            Dim preciosIVA = prodCant.Producto.lstProductoCalculo.FindAll(Function(x) x.proveedor_id = 0 And x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA")
            If preciosIVA.Any Then
                Return prodCant.Producto.ObtenerIVA(prodCant.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
            Else
                Dim ivaPorDefecto As Decimal = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                If IsNumeric(ivaPorDefecto) Then
                    Return ivaPorDefecto
                End If
            End If
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Sets Factura.tipo and Factura.Pto_vta as a side effect. A fiscal point with a linked fiscal
    ''' config asks the device for its last number and adds 1. EPSON_TICKET gets its own handler,
    ''' other brands reuse iFiscal, which is created once and kept. A non-fiscal point uses
    ''' ReturnLastNro as returned, without adding 1. Each result goes to CerosAIzq with width 8 and
    ''' fill "0".
    ''' </summary>
    Friend Function GetNroFactura(tipo As String, ptoVta As modEntities.pto_vta) As String
        Factura.tipo = tipo
        Factura.Pto_vta = ptoVta

        Dim pv As modEntities.pto_vta = Factura.Pto_vta
        If pv.vEsFiscal AndAlso pv.PtoVtaFiscal.pto_vta_id > 0 Then

            If pv.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                Dim impFiscal = New modFiscal.ClsFiscalEPSONTICKET(ptoVta)
                Return modFunciones.FuncUtiles.CerosAIzq(impFiscal.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1, 8, "0", True)
            Else
                If iFiscal Is Nothing Then iFiscal = New modFiscal.ClsFiscal
                Return modFunciones.FuncUtiles.CerosAIzq(iFiscal.getUltimoNroFactura(Factura) + 1, 8, "0", True)
            End If
        Else
            Return modFunciones.FuncUtiles.CerosAIzq(Factura.ReturnLastNro(Factura.sucursal_id, tipo, Factura.conciliado, pv.id), 8, "0", True)
        End If

    End Function

    ''' <summary>
    ''' Joins the point of sale's vNro and the number with a hyphen; it shares GetNroFactura's
    ''' changes to Factura.
    ''' </summary>
    Public Function GetPrefijoNroFactura(tipo As String, ptoVta As modEntities.pto_vta) As String
        Return $"{ptoVta.vNro}-{GetNroFactura(tipo, ptoVta)}"
    End Function

    ''' <summary>
    ''' Only VENTA and NOTA DE CREDITO map to a caller name; other types pass an empty one. The
    ''' chosen service is read from the dialog's Tag, and cancelling returns Nothing.
    ''' </summary>
    Friend Function AbrirBuscarConcepto() As modEntities.servicio

        Dim llamadoDesde = ""
        Select Case tipoFactura
            Case "VENTA"
                llamadoDesde = "FACTURA"
            Case "NOTA DE CREDITO"
                llamadoDesde = "CREDITO"
        End Select
        Dim f = modPermisos.ClsPermisos.loadMForm(New FrmServicios("", True, llamadoDesde, "CLIENTE"))
        f.MdiParent = Nothing
        If f.ShowDialog = DialogResult.OK Then
            Return DirectCast(f.Tag, modEntities.servicio)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Allows one general promotion per invoice: a non-"D" line with a promotion and a price of 0
    ''' blocks another. On cancel or block an empty promocion_linea is returned rather than Nothing.
    ''' </summary>
    Friend Function AbrirBuscarPromocion() As modEntities.promocion_linea
        Dim f = modPermisos.ClsPermisos.loadMForm(New DlgPromocion("FACTURA CLIENTE", 0, Factura.v_TotalFactura, Nothing, True, True, Nothing, Nothing, Factura.Entidad, Nothing, True, Nothing, Nothing, False))
        f.MdiParent = Nothing
        If f.ShowDialog = DialogResult.OK Then
            Dim existeLineaPromo = Factura.lst_FacturaLinea.Any(Function(x) (x.EstadoFila <> "D" AndAlso x.promocion_linea_id > 0) And x.precio = 0)
            If Not existeLineaPromo Then
                Return DirectCast(f.Tag, modEntities.promocion_linea)
            Else
                MessageBox.Show("La factura ya posee una promoción general.", "Atención")
            End If
        End If
        Return New modEntities.promocion_linea()
    End Function

    ''' <summary>
    ''' The prompt starts at the first line's price, and the entered amount is set on every line
    ''' passed in; returns True only when confirmed.
    ''' </summary>
    Friend Function ModificarImporte(lstFl As List(Of modEntities.factura_linea)) As Boolean
        If lstFl.Count > 0 Then
            Dim FrmImporte As New modFunciones.FrmIngresar($"Indique el Importe para: {lstFl.First.descripcion}", "Importe", lstFl.First.precio, "D"c, 0D, True, False)
            modEstilos.ClsEstilo.AplicarEstilo(FrmImporte, modEntities.ClsVariablesSesion.Instancia)

            If FrmImporte.ShowDialog = DialogResult.OK Then
                Dim importe = FrmImporte.Tag
                Dim primerFl = lstFl.First
                Dim lineas = getLineasMismoProductoServicio(primerFl.producto_id, primerFl.servicio_id, CInt(primerFl.vAdicListaPrecioId), primerFl.promocion_linea_id, Deposito.id)
                For Each fl In lstFl
                    fl.precio = importe
                Next

                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clears discount and promotion link on each given line and tags it with QUITAR_PROMO so later
    ''' processing can tell; an empty list returns False.
    ''' </summary>
    Friend Function QuitarBonificacion(lstFl As List(Of modEntities.factura_linea)) As Boolean
        If lstFl.Count > 0 Then
            Dim primerFl = lstFl.First
            Dim lineas = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id > 0 AndAlso x.producto_id = primerFl.producto_id AndAlso x.deposito_id = Deposito.id)

            For Each fl In lstFl
                fl.bonificacion = 0D
                fl.promocion_linea_id = 0
                fl.Promocion_linea = Nothing
                fl.setAdicional("QUITAR_PROMO", "1")
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works only when at least one given line is not a promotion line. On ordinary invoices the
    ''' list is replaced by every line matching the first non-promotion line.
    ''' </summary>
    Friend Function ModificarCantidadUnificado(lstFl As List(Of modEntities.factura_linea)) As Boolean
        If (If(lstFl.Count > 0, lstFl.Exists(Function(x) x.vEsLineaPromocion = False), False)) Then
            Dim lstLineas = (From x In lstFl
                             Select x).ToList

            Dim esNC = Factura.tipo_factura = "NOTA DE CREDITO"
            If Not esNC Then
                Dim fl = lstFl.Find(Function(x) x.vEsLineaPromocion = False)
                lstFl = getLineasMismoProductoServicio(fl.producto_id, fl.servicio_id, CInt(fl.vAdicListaPrecioId), fl.promocion_linea_id, fl.deposito_id)
            End If

            ' When a non-promotion line exists only the first one's quantity counts, e.g. matches
            ' of 4 and 2 show 4 as the current total.
            Dim lstFiltrada As New List(Of modEntities.factura_linea)

            If lstFl.Exists(Function(x) x.vEsLineaPromocion = False) Then
                lstFiltrada.Add(lstFl.Find(Function(x) x.vEsLineaPromocion = False))
            Else
                lstFiltrada = lstFl
            End If

            Dim cantUnificada As Decimal = lstFiltrada.Sum(Function(x) x.cantidad)

            Dim tipoCant = "I"
            ' The prompt accepts decimals only when product quantities are configured to use them;
            ' otherwise it asks for an integer.
            If (modStock.ClsProductoCantidad.UsaProductoCantidadDecimales) Then tipoCant = "D"
            Dim fm = New modFunciones.FrmIngresar($"Indique la cantidad total para: {lstFl.Find(Function(x) x.vEsLineaPromocion = False).descripcion}", "Cantidad", cantUnificada, CChar(tipoCant), 0D, True, False)
            modEstilos.ClsEstilo.AplicarEstilo(fm, modEntities.ClsVariablesSesion.Instancia)
            If fm.ShowDialog() = DialogResult.OK Then
                Dim cant = fm.Tag

                ' The parameter is created with "0" when missing, so authorisation is off by
                ' default.
                Dim requiereAut = "1" = modEntities.parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.", modEntities.ClsEnumerados.Acceso.Sistema, "VENTA")

                ' AndAlso binds tighter than OrElse: raising the quantity always proceeds,
                ' lowering it proceeds only when authorisation is off or the user holds QUITAR
                ' LINEA FACTURA VENTA, and an unchanged quantity returns False. E.g. 5 to 7
                ' applies, 5 to 3 needs the permission when the parameter is "1".
                If cant > cantUnificada OrElse cant < cantUnificada AndAlso (Not requiereAut OrElse modPermisos.ClsPermisos.EstaAutorizadoPara(modEntities.ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA", True, "", "Creado dinamicamente, agregar descripcion")) Then
                    If esNC Then
                        ' Credit notes receive both the old and new totals.
                        Return ModificarCantidadLineaNC(lstFl, cantUnificada, cant)
                    Else
                        Return ModificarCantidadLineaFactura(lstFl, cant)
                    End If
                End If
            End If
        End If

        Return False
    End Function

End Class

#End If
