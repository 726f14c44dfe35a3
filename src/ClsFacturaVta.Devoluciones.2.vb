' Decides whether invoice lines can be returned or credited, and supports credit notes and
' prefacturas for the class's current Factura. LineaDisponibleParaDevolucion combines the deposit
' check in EsSeniaNoDisponible with a scan of pending prefacturas in LstPreFacturas, which
' CargarPrefacturasPendientes fills and the other methods read. sePuedeAnularPrefac reuses that
' check before a prefactura is cancelled. Option Compare Text makes every string "=" here
' case-insensitive, including the "NOTA DE CREDITO" and "ENTREGADA" tests.
Option Compare Text

#Region "Imports"

Imports modEntities
Imports MySql.Data.MySqlClient
Imports modEstilos
Imports modComunicacion
Imports modPermisos
Imports modWebServices
Imports Telerik.Reporting
Imports modReportes
Imports Telerik.ReportViewer.WinForms
Imports modServicios
Imports Telerik.WinControls.UI
Imports modLogistica
Imports modImagenes
Imports modEcom
Imports modProduccion
Imports modRecursos

#End Region

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Public Sub DevolucionNcActualizaPrecio(Nc As factura)
        ' Runs only when the note has at least one stock-product line.
        If Nc.lst_FacturaLinea.Find(Function(x) x.producto_stk_id > 0) IsNot Nothing Then
            Dim limiteDias As String = parametro.GetValor("LIMITE DIAS ACTUALIZA PRECIO NC", "30", "Despues de xx dias con autorizacion se puede actualizar el precio de los productos a devolver")
            ' The age is counted in days from the note date to FechaHoy. For example, a note 45
            ' days old against the default limit "30" is repriced, but a non-numeric parameter
            ' value leaves every price untouched.
            If IsNumeric(limiteDias) AndAlso DateDiff(DateInterval.Day, Nc.fecha, FechaHoy, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > CDbl(limiteDias) Then
                If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ACTUALIZA PRECIO PROD NC", True, "", "Creado dinamicamente, agregar descripcion") Then
                    For Each fl As factura_linea In Nc.lst_FacturaLinea
                        If fl.producto_stk_id > 0 Then
                            ' A product with a calculation entry for the current company and
                            ' proveedor_id 0 takes its own sale price; any other product is looked
                            ' up in stock for its public price.
                            If fl.Producto_stk.Producto.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id) Then
                                fl.precio = fl.Producto_stk.Producto.vPrecioVta
                                ' The discount is zeroed so it is not applied again on top of the
                                ' new price.
                                fl.bonificacion = 0
                            Else
                                Dim lstIds As New List(Of Integer)
                                lstIds.Add(fl.Producto_stk.producto_id)
                                Dim lstStk As List(Of producto_stk) = producto_stk.FillListByParameters(False, lstIds, "", 0, 0, 0, True, 0, "", False, False, Nothing, "", fl.Producto_stk.producto_id, 0, Nothing, False, Nothing, False, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)
                                ' If the stock lookup finds nothing, the line keeps its original
                                ' price and discount.
                                If lstStk.Count > 0 Then
                                    fl.precio = lstStk.First.vTotalPrecioPublico
                                    fl.bonificacion = 0
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Public Function LineaDisponibleParaDevolucion(fl As factura_linea, CargarPrefacturasPendientes As Boolean, paraOtraEntidad As Boolean, Optional ControlarEnPrefact As Boolean = True) As Boolean
        ' Promotion lines are always returnable and card-interest service lines never are, before
        ' any other check runs.
        If fl.vEsLineaPromocion Then
            Return True
        ElseIf fl.servicio_id > 0 AndAlso fl.Servicio.tipo.Trim.ToUpper = "INTERES TARJETA" Then
            Return False
        Else
            ' The later checks read LstPreFacturas, so the caller can ask for it to be reloaded
            ' first.
            If CargarPrefacturasPendientes Then Me.CargarPrefacturasPendientes(False)
            If ControlarEnPrefact Then
                If fl.vFueDevuelta Then Return False
            End If
            If EsSeniaUtilizada(fl) Then
                Return False
            ElseIf EsSeniaNoDisponible(fl, paraOtraEntidad, 0) Then
                Return False
            Else
                If ControlarEnPrefact Then
                    ' Pending prefacturas other than the current invoice's own are searched for
                    ' lines that originate from this invoice line.
                    Dim prefact As prefactura = LstPreFacturas.Find(Function(x) x.id <> Factura.prefactura_id AndAlso x.lst_PrefacturaLinea.Exists(Function(y) y.vFacturaLineaOrigen IsNot Nothing AndAlso y.vFacturaLineaOrigen.id = fl.id))
                    If prefact IsNot Nothing AndAlso prefact.id > 0 Then
                        Dim lstLineas As List(Of prefactura_linea) = prefact.lst_PrefacturaLinea.FindAll(Function(x) x.vFacturaLineaOrigen IsNot Nothing AndAlso x.vFacturaLineaOrigen.id = fl.id)
                        Dim cantidadPrefact As Decimal = lstLineas.Sum(Function(x) x.cantidad)
                        ' Only the first such prefactura is measured. For a line quantity of 3, a
                        ' pending total of 2 or 3 returns True and a total of 4 returns False, and
                        ' the credit-note check below is then skipped.
                        If Not cantidadPrefact > fl.cantidad Then Return True
                        Return False
                    End If
                    ' Any other pending credit-note prefactura that refers to any line of the
                    ' current Factura, not only fl, blocks the return.
                    Dim preNC As prefactura = LstPreFacturas.Find(Function(x) x.id <> Factura.prefactura_id AndAlso x.tipo_factura = "NOTA DE CREDITO" AndAlso x.lst_PrefacturaLinea.Exists(Function(y) Factura.lst_FacturaLinea.Exists(Function(z) y.vFacturaLineaOrigen IsNot Nothing AndAlso z.id = y.vFacturaLineaOrigen.id)))
                    If preNC IsNot Nothing AndAlso preNC.id > 0 Then Return False
                End If
                Return True
            End If
        End If
    End Function

    Public Function getLineasForniturasADevolver(ByRef fl As factura_linea) As List(Of factura_linea)
        Dim lstLineas As New List(Of factura_linea)
        ' Collects the order's "FORNITURA" items to be returned along with the invoiced order
        ' line.
        For Each ordProdStk As orden_producto_stk In fl.Orden.lst_OrdenProducto_stk.FindAll(Function(x) x.tipo.Trim.ToUpper = "FORNITURA")
            ' Only non-system stock items count, and only those whose last movement belongs to
            ' this same order.
            If Not ordProdStk.Producto_stk.isStockSistema AndAlso ordProdStk.Producto_stk.vUltimoMovimiento.Orden_linea.orden_id = fl.orden_id Then
                ' Items already referenced by any pending prefactura are skipped, so the same item
                ' is not returned twice.
                If Not LstPreFacturas.Exists(Function(x) x.lst_PrefacturaLinea.Exists(Function(y) y.producto_stk_id = ordProdStk.producto_stk_id)) Then
                    Dim linea As New factura_linea
                    linea.cantidad = 1
                    linea.producto_stk_id = ordProdStk.producto_stk_id
                    linea.Producto_stk = ordProdStk.Producto_stk
                    linea.cod_bar = ordProdStk.Producto_stk.Producto.cod_bar
                    linea.descripcion = CType(ordProdStk.Producto_stk, producto).descripcion & " OT Nro: " & fl.Orden.nro_orden
                    ' The price is the item's subtotal with its sign flipped, at quantity 1.
                    linea.precio = ordProdStk.vSubTotal * -1
                    linea.moneda_id = 1
                    linea.Factura = Factura
                    lstLineas.Add(linea)
                End If
            End If
        Next
        Return lstLineas
    End Function

    Public Function EsSeniaNoDisponible(fl As factura_linea, paraOtraEntidad As Boolean, Optional sucursalId As Integer = 0) As Boolean
        ' Applies only to deposit-service lines. Every other line is reported as available.
        If ServicioSenia.id <> 0 AndAlso fl.servicio_id = ServicioSenia.id Then
            If paraOtraEntidad Then Return True
            Dim lstCuentas As New List(Of Integer)
            lstCuentas.Add(fl.Servicio.cuenta_id)
            Dim lstLibro As List(Of libro_diario)
            ' Fetches ledger entries on the deposit service's account, filtered by the line's own
            ' invoice entity and number. The type checks below use the class's current Factura
            ' instead.
            lstLibro = libro_diario.FillListGenerico(getConn, lstCuentas, Date.MinValue, Date.MinValue, fl.Factura.entidad_id, 0, fl.Factura.conciliado, Nothing, True, True, False, False, Nothing, fl.Factura.nro_factura, False, False, False, Nothing)
            ' On a credit note that is not a prefactura, any entry whose reconciliation flag
            ' differs from the note's makes the deposit unavailable.
            If Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not Factura.v_isPreFactura AndAlso lstLibro.Exists(Function(x) Not x.conciliado = Factura.conciliado) Then Return True
            If Factura.tipo_factura = "NOTA DE CREDITO" Then
                If fl.precio > 0 AndAlso lstLibro.Sum(Function(x) x.v_ImporteAcreedor) < fl.v_Subtotal Then Return True
            Else
                ' Outside credit notes, deposit lines carry a negative price. For example, a
                ' subtotal of -500 against ledger credits totalling 300 gives 300 < 500, so the
                ' deposit is unavailable.
                If fl.precio < 0 AndAlso lstLibro.Sum(Function(x) x.v_ImporteAcreedor) < fl.v_Subtotal * -1 Then Return True
            End If
        End If
        Return False
    End Function

    <Obsolete("No es correcto el método para todos los casos, puede dar a confusión.")>
    Public Function PreNCdeLaFactura() As prefactura
        CargarPrefacturasPendientes(False)
        ' Excludes the current invoice's own prefactura.
        Dim preNC As prefactura = LstPreFacturas.Find(Function(x) Not x.id = Factura.prefactura_id And x.tipo_factura = "NOTA DE CREDITO" AndAlso x.lst_PrefacturaLinea.Exists(Function(y) Factura.lst_FacturaLinea.Exists(Function(z) y.vFacturaLineaOrigen IsNot Nothing AndAlso z.id = y.vFacturaLineaOrigen.id)))
        ' When no match is found, an empty prefactura is returned instead of Nothing, so callers
        ' test its contents rather than testing for Nothing.
        If preNC IsNot Nothing Then
            Return preNC
        Else
            Return New prefactura
        End If
    End Function

    <Obsolete("Creo que este método está mal, o al menos no sirve ya que devuelve sólo la primera Nota (C/D) para esta factura, sea o no de devolución.")>
    Public Function NCdeLaFactura() As factura
        For Each fl As factura_linea In Factura.lst_FacturaLinea
            fl.lst_CredDeb = Nothing
            ' The first credit or debit entry linked to a note line decides which invoice is
            ' returned. When there is none, an empty factura comes back.
            Dim credDeb As cred_deb = fl.lst_CredDeb.Find(Function(x) x.cred_deb_linea_id > 0)
            If credDeb IsNot Nothing Then
                Return credDeb.Cred_Deb_Linea.Factura
            End If
        Next
        Return New factura
    End Function

    Public Sub AnularPrefacturaGarsania()
        Dim prefact As prefactura = Prefactura
        ' A prefactura holding an order already marked "ENTREGADA" cannot be cancelled, and the
        ' exception stops the method before anything is written.
        If prefact.lst_PrefacturaLinea.Exists(Function(x) x.orden_id > 0 AndAlso x.Orden.v_Estado = "ENTREGADA") Then
            Throw New Exception("No se puede anular la prefactura porque contiene una orden que ya fue entregada.")
        End If
        Dim logAnulacion As New log("ANULACION PREFACTURA", "prefactura", prefact.id, "Prefactura Nro " & prefact.nro_prefactura & " Fecha" & prefact.fecha.ToShortDateString & " de " & prefact.v_ClienteAyN)
        ' The log entry, the baja flag and the communication state are all written on the same
        ' connection and transaction, so they commit or roll back together under the caller's
        ' control.
        logAnulacion.Insert(getConn, gettrn)
        prefact.baja = True
        prefact.Update(getConn, gettrn)
        ' The linked communication is closed by giving it the "FINALIZADA" state id.
        prefact.Comunicacion_linea.Comunicacion.comunicacion_estado_id = ClsEnumerados.Instancia.lst_ComunicacionEstado.Find(Function(x) x.nombre.ToUpper = "FINALIZADA").id
        prefact.Comunicacion_linea.Comunicacion.Update(getConn, gettrn)
        prefact = Nothing
    End Sub

    Public Function sePuedeAnularPrefac(prefact As prefactura, ByRef motivo As String) As Boolean
        ' The checks run in order: already cancelled, already invoiced, then origin lines. The
        ' first one that fails sets motivo and returns False.
        If prefact.v_estaAnulada Then
            motivo = "La Prefactura se encuentra anulada"
            Return False
        Else
            If prefact.factura_id <> 0 Then
                motivo = "La Prefactura se encuentra Facturada"
                Return False
            Else
                ' Prefacturas are not reloaded here and ControlarEnPrefact is False. Only the
                ' promotion, card-interest and deposit rules can therefore block each origin line.
                If prefact.lst_PrefacturaLinea.Exists(Function(l) l.vFacturaLineaOrigen IsNot Nothing AndAlso Not LineaDisponibleParaDevolucion(l.vFacturaLineaOrigen, False, False, False)) Then
                    motivo = "Existen líneas que ya fueron devueltas"
                    Return False
                Else
                    Return True
                End If
            End If
        End If
    End Function

End Class
