Option Compare Text

Imports modEntities
Imports modEntidad.modEntidad
Imports modFunciones.FuncDeclara
Imports modReportes
Imports modReportes.ModReportes
Imports modStock
Imports modStock.ClsStock
Imports modVentas.ClsFacturaVta
Imports MySql.Data.MySqlClient
Imports Telerik.ReportViewer.WinForms
Imports Telerik.Reporting
Imports Telerik.WinControls.UI

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Public Sub CargarFacturasParaCostos(desde As Date, hasta As Date, sinCosto As Boolean)
        Dim bp = modFunciones.FuncUtiles.CargarBarraDeProgreso("Buscando facturas...")
        Dim tk As New Task(Sub()
                               ' Fills lstFacSinAjuste, which ActualizarCostosFacturas walks, so
                               ' this must run first.
                               factura.FillListForAjusteCostos(desde, hasta, Me.getConn, lstFacSinAjuste, sinCosto)
                           End Sub)
        tk.Start()
        Do Until tk.Status = TaskStatus.RanToCompletion
            ' Keeps the form responsive while the task runs.
            Application.DoEvents()
            If tk.IsFaulted Then Throw tk.Exception
        Loop
        modFunciones.FuncUtiles.CerrarBarraDeProgreso(bp)
    End Sub

    Public Sub ActualizarCostosFacturas(ByVal sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))
        Dim bp = modFunciones.FuncUtiles.CargarBarraDeProgreso("Actualizando costos de facturas...")
        Dim cantLin As Integer = 0
        Dim lstError As New List(Of factura)
        Dim lstLinError As New List(Of factura_linea)
        Dim tk As New Task(Sub()
                               For Each f In lstFacSinAjuste
                                   For Each fl In f.factura_linea
                                       'Si la factura_linea es de servicio, continuo
                                       If fl.producto.tipo_producto_id = TProducto.SERVICIO Then Continue For
                                       If fl.producto.info_adicional Is Nothing Then Continue For
                                       If Not sinCosto AndAlso Not fl.producto.info_adicional.sin_costo Then Continue For
                                       If sinCosto AndAlso fl.producto.info_adicional.sin_costo Then Continue For
                                       ' Counts every line that passed the filters, including
                                       ' those that end in error.
                                       cantLin += 1
                                       'Actualiza costos
                                       Dim lstPC = getCostosHistoricos(fl.producto, f, getListaPrecioIdByTipoFact(f.tipo_factura_id))

                                       ' Set before the cost lookup result is known, so lines that
                                       ' end in the error lists are also flagged as modified.
                                       fl.modificado = True
                                       fl.fechahora_ult_modif = DateTime.Now
                                       fl.usuario_ult_modif = modPermisos.SesionActual.usuario_id

                                       ' Keeps one calculation per currency, the first found in
                                       ' lstPC order.
                                       Dim onlyCosts = lstPC.FindAll(Function(pc)
                                                                         Dim tpc As Integer = getTPCNetoIVA(fl)
                                                                         Return pc.tipo_producto_calculo_id = tpc
                                                                     End Function).GroupBy(Function(pc) pc.moneda_id).Select(Function(g) g.First()).ToList()


                                       ' With no match for the line's net or IVA type, the
                                       ' TotalCOSTOS calculations are used.
                                       If onlyCosts.Count = 0 Then
                                           Dim TipoFA As Integer = TProducto_Calculo.TotalCOSTOS
                                           onlyCosts = lstPC.FindAll(Function(x) x.tipo_producto_calculo_id = TipoFA).GroupBy(Function(pc) pc.moneda_id).Select(Function(g) g.First()).ToList()
                                       End If

                                       'Si es de compra y no existen los Costos
                                       If fl.factura.tipo_factura.compra_venta = "COMPRA" AndAlso Not onlyCosts.Exists(Function(cp) cp.Tipo_Producto_Calculo.tipo = TProductoCalculo.COSTO_BRUTO) Then
                                           lstLinError.Add(fl)
                                           ' The invoice is added once per failing line, so
                                           ' lstError can hold the same invoice several times.
                                           lstError.Add(f)
                                       Else
                                           ' lstPC is the same list object as
                                           ' fl.producto.lstProductoCalculo, because
                                           ' getCostosHistoricos returns the product's own list.
                                           For Each pc In lstPC
                                               fl.producto.lstProductoCalculo.Add(pc)
                                           Next
                                           Dim tieneErr = ensureProductoCalculoFromPrice(fl)

                                           If tieneErr Then
                                               lstError.Add(f)
                                           Else
                                               'Utiliza los costos cargados
                                               fl.costo_unitario_sin_iva_ui = get_CostoPrecio_Bruto_NetoIvaByFactLinea(False, fl)
                                               fl.costo_unitario_con_iva_ui = get_CostoPrecio_Bruto_NetoIvaByFactLinea(True, fl)
                                               ' Example: cantidad 3, Cantidad_unid_med 12 and unit
                                               ' cost 2.5 give a total of 90.
                                               fl.costo_total_sin_iva_ui = fl.cantidad * fl.Cantidad_unid_med * fl.costo_unitario_sin_iva_ui
                                               fl.costo_total_con_iva_ui = fl.cantidad * fl.Cantidad_unid_med * fl.costo_unitario_con_iva_ui

                                           End If
                                       End If
                                   Next
                               Next
                           End Sub)
        tk.Start()
        Do Until tk.Status = TaskStatus.RanToCompletion
            Application.DoEvents()
            ' This check is what ends the loop on failure, since a faulted task never reaches
            ' RanToCompletion; the AggregateException is rethrown on the UI thread.
            If tk.IsFaulted Then Throw tk.Exception
        Loop
        ' The ByRef outputs are written only after the task has finished.
        cantLinAct = cantLin
        lstFacError = lstError
        lstFLError = lstLinError
        modFunciones.FuncUtiles.CerrarBarraDeProgreso(bp)
    End Sub

    Private Function getCostosHistoricos(prod As producto, f As factura, listaPrecioId As Integer) As List(Of producto_calculo)
        Dim lstPCH = producto_calculo_historico.FillListByProductoFecha(Me.getConn, prod.id, f.Proceso.fechahora, f.Sucursal.empresa_id, False, listaPrecioId)
        If lstPCH.Exists(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO") Then
            ' Any calculations already loaded on the product are replaced by the historical ones.
            prod.lstProductoCalculo.Clear()
            ' Sorted descending, so Group.First keeps the newest row per calculation type and
            ' currency.
            For Each pcHist In (From x In lstPCH Order By x.fechahora Descending Group By x.tipo_producto_calculo_id, x.moneda_id Into Group Select Group.First()).ToList()
                Dim pc As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcHist)
                prod.lstProductoCalculo.Add(pc)
            Next
        Else
            lstPCH = producto_calculo_historico.FillListByProducto(prod.id, Me.getConn)
            prod.lstProductoCalculo.Clear()
            ' Sorted ascending, so Group.First is the earliest row on or before the invoice date
            ' for each type, currency and price list.
            Dim lstpc = (From x In lstPCH Where x.fechahora <= f.Proceso.fechahora Order By x.fechahora Group By x.tipo_producto_calculo_id, x.moneda_id, x.lista_precio_id Into Group Select Group.First()).ToList()
            ' If the requested price list has no COSTO BRUTO, the price list of the first COSTO
            ' BRUTO row found is used instead.
            If Not lstpc.Exists(Function(x) x.lista_precio_id = listaPrecioId AndAlso x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO") Then
                Dim pc As producto_calculo_historico = lstpc.Find(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO")
                If pc IsNot Nothing Then
                    listaPrecioId = pc.lista_precio_id
                End If
            End If
            'Cargo todos los calculos de la lista de precio
            For Each pcHist In lstpc.FindAll(Function(x) x.lista_precio_id = listaPrecioId)
                Dim pc As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcHist)
                prod.lstProductoCalculo.Add(pc)
            Next
            If Not prod.lstProductoCalculo.Exists(Function(x) x.Tipo_producto_calculo.tipo = "COSTO BRUTO") Then
                prod.lstProductoCalculo.Clear()
                ' Sorted descending, so the latest row on or after the invoice date is kept per
                ' group.
                Dim lstpcPost = (From x In lstPCH Where x.fechahora >= f.Proceso.fechahora Order By x.fechahora Descending Group By x.tipo_producto_calculo_id, x.moneda_id, x.lista_precio_id Into Group Select Group.First()).ToList()

                If lstpcPost.Exists(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO") Then
                    For Each pcHist In lstpcPost.FindAll(Function(x) x.lista_precio_id = listaPrecioId)
                        Dim pc As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcHist)
                        prod.lstProductoCalculo.Add(pc)
                    Next
                Else
                    If Not prod.lstProductoCalculo.Exists(Function(x) x.Tipo_producto_calculo.tipo = "COSTO BRUTO") Then
                        prod.lstProductoCalculo.Clear()
                        ' This pass groups by type and currency only, ignoring the price list, and
                        ' takes the earliest row on or after the date.
                        For Each pcHist In (From x In lstPCH Where x.fechahora >= f.Proceso.fechahora Order By x.fechahora Group By x.tipo_producto_calculo_id, x.moneda_id Into Group Select Group.First()).ToList()
                            Dim pc As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcHist)
                            prod.lstProductoCalculo.Add(pc)
                        Next
                    End If

                End If

            End If
        End If
        Return prod.lstProductoCalculo
    End Function

    Public Sub CargarContratosParaCostos(desde As Date, hasta As Date, lstServ As List(Of servicio))

    End Sub

    Public Sub ActualizarCostosServiciosContratos(ByVal sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))

    End Sub

    Private Function getCostosServicioContratoHistoricos(prod As producto, f As factura, listaPrecioId As Integer) As List(Of producto_calculo)

    End Function

    ''' <summary>Actualiza el Pago correspondiente a la Factura cargada en Venta</summary>
    Public Sub ActualizarPagoPorDefecto()
        ' With zero or several payments nothing is changed.
        If Factura.lst_Pago.Count = 1 Then
            Factura.lst_Pago.First.importe = Factura.v_TotalFactura
        End If
    End Sub

End Class
