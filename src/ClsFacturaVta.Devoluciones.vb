' Decides which lines of a sale invoice can be returned or credited, and updates prices and builds
' extra lines for a credit note. The checks read the class's shared state: Factura, Prefactura,
' LstPreFacturas (refilled by CargarPrefacturasPendientes) and ServicioSenia.
' LineaDisponibleParaDevolucion is the main gate and calls EsSeniaUtilizada and
' EsSeniaNoDisponible, and sePuedeAnularPrefac reuses it. With Option Compare Text, string
' equality tests such as "NOTA DE CREDITO" ignore case.
Option Compare Text

Imports modEntities
Imports modPermisos

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "DataGrid"

    ''' <summary>
    ''' Reprices the lines of the credit note. It runs only if at least one line has stock, the
    ''' invoice is older than the day limit and the session user holds the permission. Only stock
    ''' lines change, and each repriced line gets its discount reset to 0.
    ''' </summary>
    Public Sub DevolucionNcActualizaPrecio(ByVal Nc As factura)

        If Nc.lst_FacturaLinea.Find(Function(x) x.producto_stk_id > 0) IsNot Nothing Then
            Dim limiteDias As String = parametro.GetValor("LIMITE DIAS ACTUALIZA PRECIO NC", "30", "Despues de xx dias con autorizacion se puede actualizar el precio de los productos a devolver")
            ' A non-numeric parameter value skips repricing entirely.
            If IsNumeric(limiteDias) Then
                ' The test is strict: with the default of 30, an invoice 31 days old is repriced
                ' and one 30 days old is not.
                If DateDiff(DateInterval.Day, Nc.fecha, FechaHoy) > limiteDias Then
                    'habilitar atotizar precio si puede ser llamado
                    If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ACTUALIZA PRECIO PROD NC") Then
                        For Each x In Nc.lst_FacturaLinea
                            If x.producto_stk_id > 0 Then
                                ' si hay un precio de prov para la empresa usa ese
                                If x.Producto_stk.Producto.lstProductoCalculo.Exists(Function(xx) xx.proveedor_id = 0 And xx.empresa_id = ClsVariablesSesion.Instancia.Empresa.id) Then
                                    x.precio = x.Producto_stk.Producto.vPrecioVta
                                    x.bonificacion = 0
                                Else
                                    ' sino  busca si hay promo con un condicional 
                                    Dim lstProd As New List(Of Integer)
                                    lstProd.Add(x.Producto_stk.producto_id)
                                    ' The query is filtered to this single product id. If it
                                    ' returns nothing, the line keeps its original price and
                                    ' discount.
                                    Dim lstPrstk = producto_stk.FillListByParameters(False, lstProd, "", 0, 0, 0, True, 0, "", False, False, Nothing, "", x.Producto_stk.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)
                                    If lstPrstk.Count > 0 Then
                                        x.precio = lstPrstk.First.vTotalPrecioPublico
                                        x.bonificacion = 0
                                    End If

                                End If

                            End If

                        Next

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns False when the line must not be offered for return. The checks run in order and the
    ''' first decisive one wins, so promotion lines are accepted before any pending pre-invoice or
    ''' deposit check is made.
    ''' </summary>
    Public Function LineaDisponibleParaDevolucion(ByVal fl As factura_linea, ByVal CargarPrefacturasPendientes As Boolean, ByVal paraOtraEntidad As Boolean, Optional ByVal ControlarEnPrefact As Boolean = True) As Boolean
        If fl.vEsLineaPromocion = True Then
            Return True
        End If
        If fl.servicio_id > 0 Then
            If fl.Servicio.tipo.Trim.ToUpper = "INTERES TARJETA" Then
                Return False
            End If
        End If

        If CargarPrefacturasPendientes Then
            ' Refills LstPreFacturas, which both ControlarEnPrefact lookups below search.
            Me.CargarPrefacturasPendientes(False)

        End If
        If ControlarEnPrefact Then
            If fl.vFueDevuelta Then
                'está entre todas las prefacturas pendientes
                Return False
            End If
        End If
        If EsSeniaUtilizada(fl) Then
            'Si la linea corresponde a un crédito de cliente (seña) que ya ha sido utilizada la línea no está disponible para devolver
            Return False
        End If

        If EsSeniaNoDisponible(fl, paraOtraEntidad) Then
            Return False

        End If
        If ControlarEnPrefact Then
            ' Another pending pre-invoice holding this very invoice line; the pre-invoice being billed is left out.
            Dim pfLinea As prefactura = LstPreFacturas.Find(Function(x) x.id > 0 AndAlso x.id <> Factura.prefactura_id AndAlso x.lst_PrefacturaLinea.Exists(Function(y) y.vFacturaLineaOrigen.id = fl.id))
            If pfLinea IsNot Nothing AndAlso pfLinea.id > 0 Then
                Dim lstPrefacEnNC = pfLinea.lst_PrefacturaLinea.FindAll(Function(x) x.vFacturaLineaOrigen.id = fl.id)
                ' Example: an invoice line of quantity 2 held as 1 + 1 in the other pre-invoice is
                ' still available, while 3 units held makes it unavailable. Either answer returns
                ' early and skips the credit-note check below.
                If lstPrefacEnNC.Sum(Function(x) x.cantidad) <= fl.cantidad Then
                    Return True '"si hay cant disponible para llevar 1 (o más(aunq ahora estoy mas cerca de q sean sólo enteros))"
                Else
                    Return False
                End If
            End If
            ' Any other pending credit-note pre-invoice that credits an invoice line this note
            ' also credits blocks the line.
            Dim pfLineaNC As prefactura = LstPreFacturas.Find(Function(x) x.id <> Factura.prefactura_id AndAlso x.tipo_factura = "NOTA DE CREDITO" AndAlso x.lst_PrefacturaLinea.Exists(Function(y) y.vFacturaLineaOrigen.id > 0 AndAlso Factura.lst_FacturaLinea.Exists(Function(z) z.CredDeb.factura_linea_id = y.vFacturaLineaOrigen.id)))
            If pfLineaNC IsNot Nothing AndAlso pfLineaNC.id > 0 Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds one return line, quantity 1, for each "FORNITURA" item of the line's work order whose
    ''' last stock movement belongs to that order, leaving out stock-system items and items already
    ''' in any pending pre-invoice.
    ''' </summary>
    Public Function getLineasForniturasADevolver(ByRef fl As factura_linea) As List(Of factura_linea)

        Dim lstFactLinea As New List(Of factura_linea)
        For Each itm In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo.Trim.ToUpper = "FORNITURA")
            If itm.Producto_stk.isStockSistema = False AndAlso itm.Producto_stk.vUltimoMovimiento.Orden_linea.orden_id = fl.orden_id Then

                If Not LstPreFacturas.Exists(Function(y) y.lst_PrefacturaLinea.Exists(Function(z) z.producto_stk_id = itm.producto_stk_id)) Then
                    Dim factLin As New factura_linea With {.cantidad = 1}
                    factLin.producto_stk_id = itm.producto_stk_id
                    factLin.Producto_stk = itm.Producto_stk
                    factLin.cod_bar = itm.Producto_stk.Producto.cod_bar
                    factLin.descripcion = CType(itm.Producto_stk, producto).descripcion & " OT Nro: " & fl.Orden.nro_orden
                    ' The price is the negated item subtotal, so an item subtotal of 250 gives a
                    ' line price of -250.
                    factLin.precio = itm.vSubTotal * -1
                    ' valor no visible o más bien No aplica en la grilla para las fornituras, pero puede servir para cargar a la fact, el J#
                    factLin.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    factLin.Factura = Factura
                    lstFactLinea.Add(factLin)
                End If
            End If

        Next
        Return lstFactLinea

    End Function

    ''' <summary>
    ''' True means the deposit (seña) line cannot be returned. Lines that are not the deposit
    ''' service, or any line when no deposit service is set (id 0), are never blocked. Returning to
    ''' another entity always blocks a deposit line.
    ''' </summary>
    Public Function EsSeniaNoDisponible(fl As factura_linea, ByVal paraOtraEntidad As Boolean, Optional ByVal sucursalId As Integer = 0) As Boolean

        If ServicioSenia.id = 0 OrElse fl.servicio_id <> ServicioSenia.id Then
            Return False
        End If

        If paraOtraEntidad Then
            Return True
        End If

        Dim lstCuenta_id As New List(Of Integer)
        lstCuenta_id.Add(fl.Servicio.cuenta_id)
        ' Journal entries for the deposit service's account, filtered to this customer, reconciled
        ' state and invoice number. Their creditor total is the deposit balance compared below.
        Dim libDiario1 = libro_diario.FillListGenerico(getConn, lstCuenta_id, Nothing, Nothing, fl.Factura.entidad_id, 0, fl.Factura.conciliado, Nothing, True, True, False, False, Nothing, fl.Factura.nro_factura)


        ' Si la factura es N/C y no conciliado, pero se uso otra señia en otra factura ya conciliada.
        If Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Factura.v_isPreFactura = False AndAlso libDiario1.Exists(Function(x) x.conciliado <> Factura.conciliado) Then
            Return True
        End If

        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            ' On a credit note, a line is available if its price is 0 or negative, or if the
            ' creditor total covers its subtotal. Example: a subtotal of 500 against 600 in
            ' credits is available, and against 400 it is blocked.
            If fl.precio <= 0 OrElse libDiario1.Sum(Function(x) x.v_ImporteAcreedor) >= fl.v_Subtotal Then
                Return False
            Else
                Return True
            End If
        Else
            ' On other documents, only a negative (applied) deposit line is checked. Example:
            ' price -300 with 200 in credits blocks it, because 200 < 300.
            If fl.precio < 0 AndAlso libDiario1.Sum(Function(x) x.v_ImporteAcreedor) < fl.v_Subtotal * -1 Then
                Return True
            End If
        End If

        Return False

    End Function
    <Obsolete("No es correcto el método para todos los casos, puede dar a confusión.")>
    Public Function PreNCdeLaFactura() As prefactura

        CargarPrefacturasPendientes(False)


        Dim PreNc As prefactura = LstPreFacturas.Find(Function(x) x.id <> Factura.prefactura_id _
                                                      And x.tipo_factura = "NOTA DE CREDITO" _
                                                      AndAlso x.lst_PrefacturaLinea.Exists(Function(y) Factura.lst_FacturaLinea.Exists(Function(z) z.producto_stk_id = y.producto_stk_id AndAlso z.servicio_id = y.servicio_id)))
        If PreNc IsNot Nothing Then
            Return PreNc
        End If
        Return New prefactura

    End Function

    <Obsolete("Creo que este método está mal, o al menos no sirve ya que devuelve sólo la primera Nota (C/D) para esta factura, sea o no de devolución.")>
    Public Function NCdeLaFactura() As factura
        For Each itm In Factura.lst_FacturaLinea

            itm.lst_CredDeb = Nothing
            Dim cred_Deb = itm.lst_CredDeb.Find(Function(x) x.cred_deb_linea_id > 0)
            If cred_Deb IsNot Nothing Then
                Return cred_Deb.Cred_Deb_Linea.Factura
            End If

        Next
        Return New factura
    End Function


    ''' <summary>
    ''' Voids the current pre-invoice inside the class's connection and transaction: the log insert,
    ''' the pre-invoice update and the communication update all share getConn/gettrn.
    ''' </summary>
    Public Sub AnularPrefacturaGarsania()

        With Prefactura


            ' This check comes before any write, so a delivered order stops the void with nothing
            ' changed.
            If .lst_PrefacturaLinea.Exists(Function(x) x.orden_id > 0 AndAlso x.Orden.v_Estado = "ENTREGADA") Then
                Throw New Exception("No se puede anular la prefactura porque contiene una orden que ya fue entregada.")
            End If


            Call New log("ANULACION PREFACTURA", "prefactura", .id, "Prefactura Nro " & .nro_prefactura & " Fecha" & .fecha.ToShortDateString & " de " & .v_ClienteAyN).Insert(getConn, gettrn)

            ' Sets the baja flag and updates the record; it is not deleted.
            .baja = True
            .Update(getConn, gettrn)


            .Comunicacion_linea.Comunicacion.comunicacion_estado_id = ClsEnumerados.Instancia.lst_ComunicacionEstado.Find(Function(x) x.nombre.ToUpper() = "FINALIZADA").id


            .Comunicacion_linea.Comunicacion.Update(getConn, gettrn)
        End With
    End Sub


    ''' <summary>
    ''' Reports in motivo the first reason the pre-invoice cannot be voided. It checks for voided,
    ''' then invoiced, then already-returned lines.
    ''' </summary>
    Public Function sePuedeAnularPrefac(ByVal prefact As prefactura, ByRef motivo As String) As Boolean

        If prefact.v_estaAnulada Then
            motivo = "La Prefactura se encuentra anulada"
            Return False
        End If
        ' The integer id is used as a Boolean, so any nonzero factura_id counts as invoiced.
        If prefact.factura_id Then
            motivo = "La Prefactura se encuentra Facturada"
            Return False
        End If
        ' With ControlarEnPrefact False, each line's origin is checked only against the promotion,
        ' card-interest and deposit rules. Pending pre-invoices, including this one, are not
        ' consulted.
        If prefact.lst_PrefacturaLinea.Exists(Function(l) LineaDisponibleParaDevolucion(l.vFacturaLineaOrigen, False, False, False) = False) Then
            motivo = "Existen líneas que ya fueron devueltas"
            Return False
        End If

        Return True
    End Function
#End Region

End Class
