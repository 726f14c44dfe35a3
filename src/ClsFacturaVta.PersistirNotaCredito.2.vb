Option Compare Text

Imports System.Drawing.Text
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' Saves the credit note held in Factura (or built from Prefactura) as a new invoice row. It
    ''' writes lines, taxes, stock movements, payments, the fiscal batch and accounting on the
    ''' session connection and transaction. Any exception thrown here aborts the whole save.
    ''' </summary>
    Public Sub PersistirNotaCredito(Optional ByRef strErrores As String = "", Optional ByVal strErrElvafen As String = "", _
                                    Optional anularLineasRemitoDirecto As Boolean = False)

        ' The ByRef error text is passed on to the online-store stock update, so it is normalised
        ' to an empty string here and is never Nothing.
        If strErrores Is Nothing Then strErrores = ""

        ' The process row is inserted first because the note copies its id into proceso_id.
        Dim proc As New modEntities.proceso(Factura.tipo_factura, Factura.nro_factura, Factura.fecha, "")
        proc.observacion = Factura.observacion
        proc.Insert(getConn, gettrn)

        Dim dopt As New modEntities.factura
        ' The note is built on a clone, so Factura keeps its original values until it is replaced
        ' at the end.
        dopt = Factura.Clone
        dopt.proceso_id = proc.id
        ' The number is rebuilt only when it is already taken. Both fiscal branches add 1 to the
        ' last number reported; the non-fiscal branch uses ReturnLastNro as it comes.
        If dopt.get_nroRepetido(0) Then
            With dopt.Pto_vta
                If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                    If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                        Dim iFiscalTkE As New modFiscal.ClsFiscalEPSONTICKET(dopt.Pto_vta)
                        ' The result is the point-of-sale number, a dash, and the counter passed
                        ' through CerosAIzq with width 8.
                        dopt.nro_factura = dopt.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(iFiscalTkE.BuscarUltimoNroGenerado(dopt.tipo, dopt.tipo_factura) + 1, 8, "0", True)
                    Else
                        dopt.nro_factura = dopt.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(iFiscal.getUltimoNroFactura(dopt) + 1, 8, "0", True)
                    End If
                Else
                    dopt.nro_factura = dopt.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(dopt.ReturnLastNro(dopt.sucursal_id, dopt.tipo, dopt.conciliado, dopt.pto_vta_id), 8, "0", True)
                End If
            End With
        End If

        ' This is inserted before any line, route-sheet row or credit link, because they all need
        ' dopt.id.
        dopt.Insert(getConn, gettrn)

        ' Returned delivery orders arrive as pipe-separated ids, so "12|15" gives {12, 15}. An
        ' empty segment or a non-numeric one makes CInt throw.
        Dim ordenes As String = Factura.getAdicional("orden_devuelta_id")
        Dim lstOrdenes As New List(Of Integer)
        If Not String.IsNullOrWhiteSpace(ordenes) Then
            Dim lstO() As String = ordenes.Split("|")
            lstOrdenes = (From x As String In lstO Select CInt(x.Trim)).ToList
        End If

        '==  Se realiza la asociacion de la Nota de Credito a la Hoja de Ruta =====
        If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
            If Factura.vTieneHRC Then
                If Factura.lstHojaRutaComprobante.Count > 0 Then
                    ' The first route-sheet row that has no credit note yet is claimed. It is
                    ' found again by the new id so it can be saved.
                    If Factura.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                        Factura.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = dopt.id
                        Factura.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = dopt.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Else
                        ' Every row already has a credit note, so a new row is added on the first
                        ' row's sheet with the same state. Its order is the highest vOrdenAdic
                        ' plus one, so 4 gives 5.
                        Dim hrc As New modEntities.hoja_ruta_comprobante
                        With hrc
                            .hoja_ruta_id = Factura.lstHojaRutaComprobante.First.hoja_ruta_id
                            .remito_id = 0
                            .factura_id = Me.Factura.id
                            .nota_credito_id = dopt.id
                            .EstadoFila = "N"
                            .estado = Factura.lstHojaRutaComprobante.First.estado
                            .setAdicional("nro_orden", CInt(Factura.lstHojaRutaComprobante.Max(Function(x) x.vOrdenAdic)) + 1)
                            .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                    End If
                End If
            End If
        ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 AndAlso Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then
            ' Only the first non-deleted prefactura line with an origin line decides the
            ' associated invoice.
            Dim facturaAsoc As modEntities.factura = Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen.Factura
            If facturaAsoc.vTieneHRC Then
                If facturaAsoc.lstHojaRutaComprobante.Count > 0 Then
                    If facturaAsoc.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                        facturaAsoc.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = dopt.id
                        facturaAsoc.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = dopt.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Else
                        Dim hrc As New modEntities.hoja_ruta_comprobante
                        With hrc
                            .hoja_ruta_id = facturaAsoc.lstHojaRutaComprobante.First.hoja_ruta_id
                            .remito_id = 0
                            .factura_id = facturaAsoc.id
                            .nota_credito_id = dopt.id
                            .EstadoFila = "N"
                            .estado = facturaAsoc.lstHojaRutaComprobante.First.estado
                            .setAdicional("nro_orden", CInt(facturaAsoc.lstHojaRutaComprobante.Max(Function(x) x.vOrdenAdic)) + 1)
                            .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                    End If
                End If
            End If
        End If
        '=========================================================================

        Dim prdCtrlStk As New List(Of modEntities.producto_cantidad)
        Dim lstPrdStk As New List(Of modEntities.producto_stk)
        Dim lstPrdCtrLto As New List(Of modEntities.producto_cantidad)

        ' The clone carried the source lines. They are replaced below by freshly inserted copies
        ' linked to dopt.id.
        dopt.lst_FacturaLinea.Clear()

        ' Promotions are spread over the lines before they are copied, so the copies carry the
        ' distributed amounts.
        DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)

        For Each flPadre As modEntities.factura_linea In Factura.lst_FacturaLinea
            If Factura.tipo_factura = "NOTA DE CREDITO" AndAlso flPadre.vFueDevuelta Then
                Throw New Exception("Ya se ha devuelto un producto de esta Nota de Crédito")
            End If
            Dim cd As modEntities.cred_deb = flPadre.CredDeb
            Dim fl As New modEntities.factura_linea
            fl = flPadre.Clone
            fl.factura_id = dopt.id
            fl.moneda_id = flPadre.moneda_id
            fl.Insert(getConn, gettrn)

            ' The credit/debit link is stored only when it points to a saved source invoice line.
            cd.factura_linea_id = cd.Factura_linea.id
            cd.cred_deb_linea_id = fl.id
            If cd.factura_linea_id > 0 Then
                cd.Insert(getConn, gettrn)
            End If

            'Reincorporar el producto al stock si es necesario    Validacion nueva
            If dopt.vRealAdic AndAlso fl.producto_stk_id > 0 AndAlso fl.vRemitoLineaIdAdic = 0 Then        ' Modificado 280624
                Dim mov As New modEntities.movimiento
                mov.fechahora = FechaHora
                mov.movimiento_estado_id = movimiento_estado.getIdEstado("NC-INGRESO", "INGRESO")
                mov.producto_stk_id = fl.Producto_stk.id

                ' Este código es para informar en cual Deposito fue reingresado un Producto a Stock devuelto en la Nota de Crédito.
                Dim cdi As Integer    ' Parque para el Id de Deposito incorporado al reingresar el Producto

                '  Primer Caso : UTILIZAR EL ULTIMO DEPOSITO DONDE SALE EL PRODUCTO A STOCK.
                '                * Si es Prod. de Stock y la Orden de Entrega no está a la cual no está relacionado el Producto a Reintegrar.
                If fl.orden_id > 0 AndAlso lstOrdenes.Contains(fl.orden_id) Then
                    ' Only egress movements up to FechaHora count, and the newest one wins.
                    Dim lstDep = (From mo In fl.Producto_stk.lst_Movimiento Where mo.fechahora <= FechaHora AndAlso mo.movimiento_estado.flag = "EGRESO" _
                                  Order By mo.fechahora Descending Select mo.Deposito)

                    If Not lstDep Is Nothing AndAlso lstDep.Count > 0 Then
                        cdi = lstDep.First.id
                    End If
                Else

                    ' Segundo Caso : SI EL USUARIO CARGA UN VALOR POR TECLADO.
                    '                * Este caso se puede seleccionar solo desde el Simulador.
                    '                * Si es Prod. de Stock y no Tiene cargada una Orden de Entrega y NC.
                    Dim DepId As String = Factura.getAdicional("deposito_devolucion_id")
                    If Not String.IsNullOrWhiteSpace(DepId) AndAlso IsNumeric(DepId) AndAlso (fl.orden_id = 0 OrElse Not lstOrdenes.Contains(fl.orden_id)) Then          ' Asignación de DepId Nueva  280624
                        cdi = Val(DepId)   ' Valor cargado por Teclado.
                        fl.deposito_id = cdi    ' Por si es un Comprobante EGRESO
                        fl.Update(getConn, gettrn)
                    Else

                        ' Tercer Caso : SI ES UN PRODUCTO DE STOCK Y NO SE HA ENCONTRADO EN LOS PRIMEROS 2 CASOS EL DEPOSITO.
                        '               * Utilizar el Deposito por defecto definido por la configuración (en los Paramétros)

                        Dim param As String = parametro.GetValor("DEPOSITO RECEPCION PRODUCTOS", "", "Depósito para ingreso de productos.", ClsVariablesSesion.Instancia.Sucursal.id, Acceso.Sucursal)
                        If Not String.IsNullOrWhiteSpace(param) AndAlso IsNumeric(param) Then
                            cdi = Val(param)
                        End If

                    End If
                End If

                ' If no case produced a known deposit, cdi stays 0 and the save fails.
                If IsNumeric(cdi) AndAlso cdi <> 0 AndAlso ClsEnumerados.Instancia.lst_Deposito.Exists(Function(de) de.id = cdi) Then
                    mov.deposito_id = cdi
                Else
                    Throw New Exception("No se encontró el depósito para reingresar el producto.")
                End If

                mov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                mov.factura_id = fl.Factura.id
                Dim egreso As Boolean = False
                ' An item still counted as stock first gets an EGRESO from its last deposit. Both
                ' movements share FechaHora, and IncrementarSegundos is applied to the ingress
                ' only when that egress was written.
                If fl.Producto_stk.get_isStock(0) Then
                    Dim mov2 As New modEntities.movimiento
                    mov2.fechahora = FechaHora
                    mov2.movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO")
                    mov2.producto_stk_id = fl.Producto_stk.id
                    mov2.deposito_id = fl.Producto_stk.vUltimoMovimiento.deposito_id
                    mov2.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    mov2.factura_id = fl.Factura.id
                    mov2.Insert(getConn, gettrn)
                    egreso = True
                End If
                mov.Insert(getConn, gettrn)
                If egreso Then mov.IncrementarSegundos(getConn, gettrn)

                Dim ps As modEntities.producto_stk = fl.Producto_stk
                ps.vendido = False
                ps.Update(getConn, gettrn)

                ' The sign is flipped after the Update, so the stored item keeps its own price and
                ' cost.
                ps.precio *= -1   ' para generar un ajuste positivo en la contabilización
                ps.costo *= -1

                lstPrdStk.Add(flPadre.Producto_stk)
            ElseIf fl.servicio_id > 0 Then  'Obtener el pago que generó la señal
                ' For a deposit line, the ledger entry is the one whose payment method debits the
                ' line's current account.
                If fl.servicio_id = ServicioSenia.id Then
                    'Obtener el libro_diario relacionado a esta factura_linea
                    Dim ld = From [lib] In cd.Factura_linea.Factura.Proceso.lst_libro_diario _
                        Where ([lib].pago IsNot Nothing AndAlso [lib].pago.Forma_pago.debe_id = cd.Factura_linea.cta_cte_id)
                    If ld.Count > 0 Then
                        fl.v_LibroDiario = ld.First
                    End If

                End If
            ElseIf dopt.vRealAdic AndAlso fl.producto_id > 0 AndAlso Not fl.Producto.es_producto_stk AndAlso fl.deposito_id > 0 AndAlso fl.vRemitoLineaIdAdic = 0 Then
                ' Si es un producto Protipico y Genérico , y devuelve los Productos con Control de Lote--> Registar un ingreso al
                ' Stock para estos Cantidad Lote

                Dim fnvLoteId As Integer
                '  PRIMERO SE FIJA SI SE HA CARGADO UN DEPOSITO DESDE TECLADO PARA LA NC EN EL SIMULADOR.
                '  SEGUNDO ES LA RELACION DE DEPOSITO DE LA NC A LA OE CON EL  DEPOSITO DE LA NC ORIGINAL.
                '  TERCERO SI NO ESTA RELACIONADO CON ALGUNA OE SE CARGA EL DEPOSITO POR DEFECTO DE LA NC.
                Dim dev As String = Factura.getAdicional("deposito_devolucion_id")

                ' The priority here differs from serialised items: a typed deposit first, then the
                ' line's own deposit for a returned order, then the configured reception deposit.
                ' When none applies, the deposit stays 0.
                If Not String.IsNullOrWhiteSpace(dev) AndAlso IsNumeric(dev) AndAlso (fl.orden_id = 0 OrElse Not lstOrdenes.Contains(fl.orden_id)) Then          ' Asignación de DepId Nueva  280624
                    fnvLoteId = Val(dev)   ' Valor cargado por Teclado.
                    fl.deposito_id = fnvLoteId    ' Por si es un Comprobante EGRESO
                    fl.Update(getConn, gettrn)
                ElseIf fl.orden_id > 0 AndAlso lstOrdenes.Count > 0 AndAlso lstOrdenes.Contains(fl.orden_id) Then

                    fnvLoteId = fl.deposito_id

                Else
                    Dim depdev As String = modEntities.cfg_Configuracion.Param_DEPOSITO_RECEPCION_PRODUCTOS
                    If Not String.IsNullOrWhiteSpace(depdev) AndAlso IsNumeric(depdev) Then
                        fnvLoteId = Val(depdev)
                    End If
                End If

                ' Llenado del producto
                Dim pcInsLoteBGen As New modEntities.producto_cantidad
                pcInsLoteBGen = fl.ProductoCantidad
                pcInsLoteBGen.deposito_id = fnvLoteId

                'PARA REINCORPORAR PRODUCTOS

                If pcInsLoteBGen.Producto.control_lote Then
                    ' When the line has no expiry text, the stock re-enters as lot "SIN LOTE" with
                    ' no expiry.
                    If Not String.IsNullOrWhiteSpace(fl.vAdicVencimientoLote) Then
                        pcInsLoteBGen.npNroLote = fl.vAdicNroLote
                        pcInsLoteBGen.npVencimientoLote = fl.vVencimientoLote
                    Else
                        pcInsLoteBGen.npNroLote = "SIN LOTE"
                        pcInsLoteBGen.npVencimientoLote = Nothing
                    End If

                    pcInsLoteBGen.npProductoLoteId = fl.ProductoCantidad.npProductoLoteId

                End If

                ' Se incorpora el factura_linea.id para identificar cual prod_cant es sobre el cual se realiza el movimiento
                ' para los productos con control_lote = 1, que tambien tienen control_stock = 1  280624
                pcInsLoteBGen.v_factura_linea_id = flPadre.id


                prdCtrlStk.Add(pcInsLoteBGen)

                If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
                    ' si es una Factura Real
                    If flPadre.lst_OrdenEntregaLinea.Count > 0 AndAlso flPadre.lst_OrdenEntregaLinea.FindAll(Function(ol) ol.orden_entrega.creada_desde_nc_id = dopt.id).Count > 0 _
                    AndAlso fl.deposito_id > 0 Then
                        lstPrdCtrLto.Add(pcInsLoteBGen)
                    End If

                ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 AndAlso Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then

                    Dim flnv As modEntities.factura_linea = Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen

                    If flnv.lst_OrdenEntregaLinea.Count > 0 AndAlso flnv.lst_OrdenEntregaLinea.FindAll(Function(ol) ol.orden_entrega.creada_desde_nc_id = dopt.id).Count > 0 _
                    AndAlso fl.deposito_id > 0 Then
                        lstPrdCtrLto.Add(pcInsLoteBGen)
                    End If

                End If

            End If

            'Eliminar los remitos directos asociados (Al gestionar una orden de entrega se crea un remito directo en caso de que no tenga. En ese caso se dá de baja en la opción del mismo módulo)
            If fl.vRemitoLineaIdAdic > 0 AndAlso Not fl.vRemitoDirectoLineaAdic.vEstaAnulada AndAlso anularLineasRemitoDirecto Then
                Dim lstRLDAnular As New List(Of modEntities.remito_linea)
                lstRLDAnular.Add(fl.vRemitoDirectoLineaAdic)
                Dim iRemitoStkCliente As New modStock.ClsRemitoStkCliente
                iRemitoStkCliente.Remito = fl.vRemitoDirectoLineaAdic.Remito
                iRemitoStkCliente.AnularLineasRemitoCliente(lstRLDAnular, False, False)

            End If


            dopt.lst_FacturaLinea.Add(fl)

        Next

        ' Taxes are copied from the source invoice, or from the prefactura's origin invoice, then
        ' recalculated for both flag values.
        If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
            For Each fp As modEntities.factura_impuesto In Factura.lst_FacturaImpuesto
                dopt.lst_FacturaImpuesto.Add(fp)
            Next
        ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 AndAlso Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then

            Dim flnv As modEntities.factura = Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen.Factura

            For Each fp As modEntities.factura_impuesto In flnv.lst_FacturaImpuesto
                dopt.lst_FacturaImpuesto.Add(fp)
            Next

        End If

        RecalcularImpuestos(dopt, False)
        RecalcularImpuestos(dopt, True)

        '==================================================================================================
        '               Se actualiza Stock
        '==================================================================================================
        ' se persisten los movimientos de stock del cliente
        If prdCtrlStk.Any Then

            ' All queued quantities enter stock first. The order-linked subset is then moved out
            ' through NC-EGRESO with the reserved deposit id.
            modStock.ClsProductoCantidad.ActualizarStock("INGRESO", "NC-INGRESO", False, prdCtrlStk, dopt, Nothing, Nothing, True)

            If lstPrdCtrLto.Any Then

                Dim IdDepRes As String


                ' Los Productos controlados por Lote pero ligado a una Orden de Entrega deben quedar en el 
                ' Depósito de reservados
                ' Luego de volver a agregados los Productos Controlados por Cantidad - Lote ACTUALIZAR SU INGRESO.
                ' Luego de realizar la NC sobre la OE este mismo producto debe 
                ' EGRESAR de esta misma forma y revertir los cambios para seguir realizando entregas a futuro.

                IdDepRes = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", _
                                    "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                ' Me fijo si el deposito TransitoIngreso existe entre los depositos que usa la sucursal. si no existe puede devolver el producto null
                If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(de) de.id = IdDepRes) Then
                    ' The reserved deposit must belong to the current branch's deposits, otherwise
                    ' the save stops.
                    Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                End If

                Dim lstPrdOrdRes As New List(Of modEntities.producto_cantidad)

                For Each p As modEntities.producto_cantidad In lstPrdCtrLto

                    Dim pcInsLote As New modEntities.producto_cantidad

                    pcInsLote.producto_id = p.producto_id
                    pcInsLote.cantidad = p.cantidad

                    pcInsLote.deposito_id = IdDepRes

                    ' Se incorpora el factura_linea.id para identificar cual prod_cant es sobre el cual se realiza el movimiento
                    ' para los productos con control_lote = 1, que tambien tienen control_stock = 1  280624
                    pcInsLote.v_factura_linea_id = p.v_factura_linea_id

                    If p.Producto.control_lote Then
                        pcInsLote.npNroLote = p.npNroLote
                        pcInsLote.npVencimientoLote = p.npVencimientoLote
                    End If


                    lstPrdOrdRes.Add(pcInsLote)

                Next

                ' Generar egreso

                modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "NC-EGRESO", False, lstPrdOrdRes, dopt, Nothing, Nothing, True)

            End If

        End If

        ' Returned serialised items are pushed to the online-store stock. Errors are collected in
        ' strErrores, not thrown.
        If lstPrdStk.Any Then
            modStock.ClsProductoStk.ActualizarStockSimpleCommerce(lstPrdStk, strErrores)
        End If

        If modEntities.cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            actualizarElvafenSimpleCommerce(FacturaDeNota, dopt, strErrElvafen, False)
            ' The note is flagged as synced only when the online-store update left no error text.
            If String.IsNullOrWhiteSpace(strErrElvafen) Then
                dopt.vElvafenActualizadosAdic = 1
                dopt.Update(getConn, gettrn)
            End If
        End If

        ' This snapshot is taken before the ids change and is given to the accounting as the
        ' previous invoice.
        Dim facAnt As modEntities.factura = Factura.Clone

        ' PersistirPagos works on Factura, so it must carry the note's id and process first. Its
        ' payments are then copied to the note.
        Factura.id = dopt.id
        Factura.proceso_id = dopt.proceso_id


        dopt.lst_Pago.Clear()
        PersistirPagos()
        dopt.lst_Pago.AddRange(Factura.lst_Pago)


        ' And binds tighter than OrElse. A batch line is written for conciliated notes of type
        ' "T", or for fiscal points that do not use the web service.
        If Factura.conciliado And (Factura.tipo = "T" OrElse Factura.Pto_vta.vEsFiscal And Not Factura.Pto_vta.v_FEWebService) Then
            Me.FiscalLoteLinea.fiscal_lote_id = Me.FiscalLote.id
            Me.FiscalLoteLinea.factura_id = Factura.id
            Me.FiscalLoteLinea.Insert(Me.getConn, Me.gettrn)
        End If

        ' From here on Factura is the credit note itself.
        Factura = dopt


        ' Accounting runs once per distinct payment currency, using the first instance of each id.
        ' With no payments, nothing is posted.
        For Each Mon As modEntities.moneda In (From mo In (From p In Factura.lst_Pago Select p.Forma_pago.Moneda).ToList Group By id = mo.id Into Group).Select(Function(a) a.Group.First).ToList

            ClsVentaContable.VentaContable(Factura, Mon, ClsVariablesSesion.Instancia, facAnt)

        Next

    End Sub

End Class
