' Handles the latest invoice of the current cash session and saves a sale invoice with everything
' attached to it. getUltimaFactura finds the newest invoice for the session's cash operation, and
' the annul, reconcile and return actions all start from it. PersistirFacturaVenta writes, in
' order, the process, the invoice, its lines, stock, payments and accounting entries, and sends
' fiscal or electronic output last. It shares the Factura, FacturaDeNC, ClsV and iFiscal members
' and the getConn/gettrn connection and transaction. Option Compare Text makes every string
' comparison here, such as "VENTA" or "EPSON", case-insensitive.
Option Compare Text
Imports modEntities
Imports modFiscal
Imports modProduccion
Imports modStock
Imports modFunciones
Imports modTesoreria
Imports modTarjeta
Imports modCuentas
Imports modServicios
Imports modReportes
Imports modPermisos
Imports modWebServices
Imports MySql.Data.MySqlClient
Imports modEcom
Imports modEstilos
Imports modComunicacion
Imports modLogistica
Imports modVentas.modVenta
Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain


#Region "Cierre automático"

    ''' <summary>
    ''' Stops when no invoice is found (id 0) or the invoice is already annulled. Otherwise it asks
    ''' for confirmation, with No as the default button, and hands the annulment to
    ''' ClsFacturaVta.AnularFacturaControles.
    ''' </summary>
    Friend Sub AnularUltimaFactura()
        Dim fac = getUltimaFactura
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Return
        ElseIf fac.anulado > 0 Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} ya ha sido anulado.")
            Return
        End If
        Dim frmCnf = New FrmConfirmar("¿Está seguro de que desea anular el comprobante? Requiere autorización.", $"Nro: {fac.v_PrefijoTipoNro} {fac.vEntidadApeYNom} Importe: {String.Format("{0:c}", fac.v_TotalFactura)}", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
        If frmCnf.ShowDialog = DialogResult.Yes Then
            Dim ClsV As New ClsFacturaVta
            ClsV.AnularFacturaControles(fac)
        End If
    End Sub

    ''' <summary>
    ''' Lists CLIENTE invoices for the session's cash operation and returns the one with the latest
    ''' vFechahoraProceso. When the list is empty it returns a new factura with id 0, and the
    ''' callers test for that. If several share the latest timestamp, the stable OrderBy makes Last
    ''' return the one that came last in the list.
    ''' </summary>
    Friend Function getUltimaFactura() As factura
        Dim fac = New factura
        Dim facsCcte As List(Of factura) = factura.FillListByParameters(getConn, "", Date.MinValue, Date.MinValue, 0, False, "CLIENTE", 0, "AMBOS", True, 0, 0, Nothing, 0, 0, False, 0, ClsVariablesSesion.Instancia.CajaOperacion.id, Nothing, 0, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        If facsCcte.Count > 0 Then
            fac = facsCcte.OrderBy(Function(x) x.vFechahoraProceso).Last
        End If
        Return fac
    End Function
    ''' <summary>
    ''' ShowDialog cannot show an MDI child modally, so MdiParent is cleared first. The dialog
    ''' result has no effect here.
    ''' </summary>
    Friend Sub ConciliarUltimaFactura()
        Dim fac = getUltimaFactura()
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Return
        ElseIf fac.conciliado Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} ya ha sido conciliado.")
            Return
        End If
        Dim frm = loadMForm(New FrmConciliarPrueba(fac, True))
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then

        End If
    End Sub
    ''' <summary>
    ''' Only a VENTA invoice can be returned. After confirmation, FrmVentaAgilProdCant opens modally
    ''' with that invoice so the user can build the credit note from it.
    ''' </summary>
    Friend Sub DevolverUltimaFactura()
        Dim fac = getUltimaFactura()
        If fac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Return
        ElseIf fac.tipo_factura <> "VENTA" Then
            MessageBox.Show($"No se puede realizar la Nota de Crédito porque el último comprobante {fac.v_PrefijoTipoNro} no es una Factura de Venta.")
            Return
        End If
        Dim frmCnf = New FrmConfirmar("¿Está seguro de que desea generar una Nota de Crédito por Devolución de la última Venta?", $"Nro: {fac.v_PrefijoTipoNro} {fac.vEntidadApeYNom} Importe: {String.Format("{0:c}", fac.v_TotalFactura)}", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
        ClsEstilo.AplicarEstilo(frmCnf, ClsVariablesSesion.Instancia)
        If frmCnf.ShowDialog = DialogResult.Yes Then
            Dim FC = loadMForm(New FrmVentaAgilProdCant(fac))
            FC.MdiParent = Nothing
            If FC.ShowDialog = DialogResult.OK Then

            End If

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Both sides are rounded to 2 decimals, away from zero. A credit note needs payments equal to
    ''' its total. Other types pass when payments cover the total minus interest, and overpaying is
    ''' accepted. Example: total 110 with interest 10 passes with payments of 100 or more, and fails
    ''' with 99.99.
    ''' </summary>
    Friend Function PagosValidos() As Boolean
        If Factura.tipo_factura = "NOTA DE CREDITO" Then
            Return Math.Round(Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero) = Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)
        Else
            Return Not (Math.Round(Factura.v_TotalFactura - Factura.vTotalInteresesFactura, 2, MidpointRounding.AwayFromZero) > Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero))
        End If
    End Function
    ''' <summary>
    ''' Saves the invoice as not reconciled, with type "B", on the test point of sale. It throws
    ''' before any write if no point of sale is found.
    ''' </summary>
    Friend Sub PersistirFacturaVentaPrueba()
        Dim p = ObtenerPtoVtaPrueba()
        If p Is Nothing Then Throw New Exception("No se encontró un punto de venta para esta operación.")
        Me.PersistirFacturaVenta(False, "B", p, False)
    End Sub

    ''' <summary>
    ''' With cash control, it takes the first point of sale linked to the session's cash box whose
    ''' box is not dropped and which is not reconciled. If none matches, the result is Nothing.
    ''' Without cash control, it takes the active, non-reconciled branch point of sale with the
    ''' lowest orden. In that branch an empty filtered list makes First throw instead of returning
    ''' Nothing.
    ''' </summary>
    Public Function ObtenerPtoVtaPrueba() As pto_vta
        Dim p As pto_vta
        If caja.UsaControlDeCaja Then
            Dim cc As caja_pto_vta = ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta.Find(Function(x) Not x.Caja.vDadaDeBaja AndAlso Not x.Pto_vta.conciliado)
            If cc IsNot Nothing Then p = cc.Pto_vta
        Else
            p = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(x) Not x.conciliado And Not x.v_Baja).OrderBy(Function(x) x.orden).First
        End If
        Return p
    End Function

    ''' <summary>
    ''' Public entry point. It always saves a new, reconciled invoice.
    ''' </summary>
    Friend Sub PersistirFacturaVenta(tipo As String, ptoVta As pto_vta, Optional ByRef msgResponse As String = "")
        PersistirFacturaVenta(True, tipo, ptoVta, False, msgResponse)
    End Sub
    ''' <summary>
    ''' Asks the printer for its last generated number and compares it with Nro. iFiscal is created
    ''' lazily for EPSON or HASAR. Any other brand returns True without checking. A mismatch throws
    ''' with both numbers, for example "last printed 120, should be 121".
    ''' </summary>
    Function VerificarSiImprimioFiscal(Nro As Integer, ptoVta As modEntities.pto_vta) As Boolean
        Dim eFiscal As Integer
        With ptoVta
            If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                Dim oFiscal As New ClsFiscalEPSONTICKET(ptoVta)
                eFiscal = oFiscal.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura)
            ElseIf (.PtoVtaFiscal.marca = "EPSON" Or .PtoVtaFiscal.marca = "HASAR") Then
                If iFiscal Is Nothing Then
                    iFiscal = New ClsFiscal()
                End If
                eFiscal = iFiscal.getUltimoNroFactura(Factura)
            Else
                Return True
            End If
        End With
        If eFiscal = Nro Then Return True
        Throw New Exception($"Es posible que la impresora no haya impreso el ultimo comprobante.{vbNewLine}Ultimo comprobante impreso {eFiscal} y deberia ser el {Nro}")
    End Function
    ''' <summary>
    ''' Every write goes through getConn/gettrn, so the caller owns the transaction. The steps run
    ''' in order because later rows need earlier ids: process, then invoice, then lines, then
    ''' line-dependent records.
    ''' </summary>
    Private Sub PersistirFacturaVenta(conciliado As Boolean, tipo As String, ptoVta As pto_vta, modificaFacturaExistente As Boolean, Optional ByRef msgResponse As String = "")
        Dim f = Factura
        ' The printer connection is checked only for new, reconciled invoices on a fiscal point of
        ' sale. It runs before any write, so a dead printer aborts the save early.
        If Not modificaFacturaExistente Then
            If conciliado AndAlso ptoVta.vEsFiscal Then
                If ptoVta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                    Dim oFiscal As New ClsFiscalEPSONTICKET(ptoVta)
                    If Not oFiscal.ControlarSiTieneFiscal Then Throw New Exception("No se pudo conectar con la impresora fiscal. " & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                Else
                    If Not iFiscal.ControlarSiTieneFiscal(ptoVta.PtoVtaFiscal) Then Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                End If
            End If
        End If
        f.conciliado = conciliado
        f.tipo = tipo
        f.Pto_vta = ptoVta
        f.pto_vta_id = ptoVta.id
        ' Only new invoices get a fresh number. The duplicate check below applies to both new and
        ' modified invoices.
        If Not modificaFacturaExistente Then f.nro_factura = GetPrefijoNroFactura(tipo, ptoVta)
        If f.get_nroRepetido(0) Then Throw New Exception("El número de factura " & f.nro_factura & " ya se encuentra guardado en la base de datos. Debe indicar otro número.")
        If Not modificaFacturaExistente Then
            If f.tipo_factura = "VENTA" Then
                ' A sale's process is named "FACTURA VENTA". Other types use their own
                ' tipo_factura.
                f.Proceso = New proceso("FACTURA VENTA", f.nro_factura, f.fecha, f.observacion)
            Else
                f.Proceso = New proceso(f.tipo_factura, f.nro_factura, f.fecha, f.observacion)
            End If

        Else
            f.Proceso.comprobante = f.nro_factura
            f.Proceso.fecha_operacion = f.fecha
            f.Proceso.observacion = f.observacion
        End If
        ' The process must be saved first, because the invoice stores its id.
        f.proceso_id = f.Proceso.InsertUpdate(getConn, gettrn)

        ' The proforma ticket is the first letter of vTipoComandaAdic, a space, and the number
        ' from ReturnLastTicketProformaPrefijo for that branch and letter, passed through
        ' CerosAIzq with length 8 and "0".
        If Not modificaFacturaExistente AndAlso Not String.IsNullOrWhiteSpace(f.vTipoComandaAdic) Then
            Dim letra = f.vTipoComandaAdic.Substring(0, 1)
            f.ticket_proforma = $"{letra} {FuncUtiles.CerosAIzq(CStr(factura.ReturnLastTicketProformaPrefijo(ClsVariablesSesion.Instancia.Sucursal.id, letra, True)), 8, "0", True)}"
        End If
        f.entrega_local = True
        If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            ' Takes the first payment's web id, so this path requires at least one payment.
            f.setAdicional("id_pago_web", f.lst_Pago.First.Forma_pago.vIdWebAdic)
        End If
        f.InsertUpdate(getConn, gettrn)
        ' A linked pre-invoice is updated only after the insert, because it needs the new invoice
        ' id.
        If f.Prefactura.id > 0 Then
            f.Prefactura.factura_id = f.id
            f.Prefactura.Update(getConn, gettrn)
        End If

        ClsV.Factura = Factura


        ' Promotions are spread over the lines before the lines are saved.
        ClsV.DistribuirPromocionEnLineas(f.lst_FacturaLinea)


        ' Credit notes are tagged DEVOLUCION and get deposits assigned before the line loop reads
        ' v_deposito_id.
        If f.tipo_factura = "NOTA DE CREDITO" Then
            f.setAdicional(factura.vNombreAdicTipoNota, "DEVOLUCION")
            AsignarDepositoALineasNC()
        End If

        ' When the original invoice is on a route sheet, the credit note fills the first entry
        ' that has no note. If every entry already has one, a new entry is added on the same sheet
        ' with the same state and an order one past the highest.
        If FacturaDeNC IsNot Nothing Then
            If FacturaDeNC.vTieneHRC Then
                If FacturaDeNC.lstHojaRutaComprobante.Count > 0 Then
                    If FacturaDeNC.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                        FacturaDeNC.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = Factura.id
                        FacturaDeNC.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = Factura.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Else
                        Dim HRC As New hoja_ruta_comprobante
                        With HRC
                            .hoja_ruta_id = FacturaDeNC.lstHojaRutaComprobante.First.hoja_ruta_id
                            .remito_id = 0
                            .factura_id = FacturaDeNC.id
                            .nota_credito_id = Factura.id
                            .EstadoFila = "N"c
                            .estado = FacturaDeNC.lstHojaRutaComprobante.First.estado
                            .setAdicional("nro_orden", CInt(FacturaDeNC.lstHojaRutaComprobante.Max(Function(x) x.vOrdenAdic)) + 1)
                            .Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                    End If
                End If
            End If
        End If

        ' Lines marked "D" are skipped. Unreconciled invoices zero iva and suntuario. Cost is
        ' taken from the stock product first, then the product, then the work price (its cost or
        ' its sale price, by configuration), and is 0 otherwise.
        For Each l In f.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
            l.factura_id = f.id
            l.Factura = Factura
            If Not conciliado Then
                l.iva = 0
                l.suntuario = 0
            End If
            If l.producto_stk_id > 0 Then
                l.costo = l.Producto_stk.vCostoBruto
            ElseIf l.producto_id > 0 Then
                l.costo = l.Producto.vCostoBruto
            ElseIf l.trabajo_precio_id > 0 Then
                If cfg_Configuracion.Param_USA_COSTOS_TRABAJOS Then
                    l.costo = l.TrabajoPrecio.costo
                Else
                    l.costo = l.TrabajoPrecio.precio_vta

                End If

            Else
                l.costo = 0
            End If
            If Not modificaFacturaExistente Then
                l.Insert(getConn, gettrn)
            Else
                l.InsertUpdate(getConn, gettrn)
            End If

            ' A credit-note line with a product and a deposit links its CredDeb record to the line
            ' id, which exists only after the insert above.
            If l.producto_id > 0 And l.v_deposito_id > 0 Then
                If f.tipo_factura = "NOTA DE CREDITO" Then
                    If f.tipo_factura = "NOTA DE CREDITO" Then
                        l.CredDeb.cred_deb_linea_id = l.id
                        l.CredDeb.InsertUpdate(getConn, gettrn)
                    End If
                End If

            End If

        Next

        ' Stock moves only for new invoices. A type other than the three listed passes an empty
        ' string.
        If Not modificaFacturaExistente Then
            Dim ClsPC As New ClsProductoCantidad()
            ClsPC.Factura = Factura
            Dim tip As String = ""
            Select Case Factura.tipo_factura
                Case "VENTA"
                    tip = "VENTA"
                Case "NOTA DE CREDITO"
                    tip = "NC"
                Case "NOTA DE DEBITO"
                    tip = "ND"
            End Select
            ClsPC.ActualizarStockYMovimientos(tip, 0)
        End If

        If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            Dim msgDC As String = ""
            Dim ClsFVTA = New ClsFacturaVta
            ClsFVTA.actualizarElvafenSimpleCommerce(FacturaDeNC, Factura, msgDC, False)
            ' The web-updated flag is saved only when the update returned no message.
            If String.IsNullOrWhiteSpace(msgDC) Then
                Factura.vElvafenActualizadosAdic = 1
                Factura.Update(getConn, gettrn)
            End If
        End If
        Dim msg As String = ""
        ' When modifying, the old payments are deleted. msg collects what was removed and added,
        ' and is written to the log below.
        If modificaFacturaExistente Then
            Dim pagos_viejos = pago.FillListByFactura(f.id, getConn)
            Dim ClsFVTA = New ClsFacturaVta
            ClsFVTA.EliminarPagos(pagos_viejos, msg)
            msg = msg & " Pagos Agregados: "
        End If
        ' Change is computed only for non-credit-note invoices.
        If f.tipo_factura <> "NOTA DE CREDITO" Then
            CargarVuelto()
        End If

        ClsV.PersistirLotesTarjetas()
        ClsV.PersistirPagos()

        If modificaFacturaExistente Then
            For Each pmod In Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D")
                msg = msg & pmod.vFormaPago & " " & pmod.Forma_pago.Moneda.simbolo & Math.Round(pmod.importe, 2) & " | "
            Next
            Dim log1 As New log("MODIFICACION FACTURA " & f.tipo_factura, "factura", msg)
            log1.setAdicional("id", CStr(Factura.id))
            log1.Insert(getConn, gettrn)
        End If
        If Not modificaFacturaExistente Then
            ClsV.AsociarLoteFiscal()
        End If
        f.lst_FacturaLinea = Nothing
        f.lst_Pago = Nothing
        ' When modifying, the old journal entries are deleted before VentaContable rebuilds them.
        If modificaFacturaExistente Then
            For Each v In f.Proceso.lst_libro_diario
                v.Delete(getConn, gettrn)
            Next
        End If
        ' VentaContable runs once per distinct currency id: id 1 always, plus the currency of each
        ' non-deleted payment. Example: payments in currencies 1, 2 and 2 give two calls, for 1
        ' and 2.
        Dim lstMonT As New List(Of moneda)
        lstMonT.Add(New moneda(1))
        lstMonT.AddRange(Factura.lst_Pago.Where(Function(p) p.EstadoFila <> "D").Select(Function(p) p.Forma_pago.Moneda).ToList)
        For Each m In lstMonT.GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).Select(Function(a) a.Group.First).ToList
            ClsVentaContable.VentaContable(Factura, m, ClsVariablesSesion.Instancia, Nothing)
        Next

        ' Only new, reconciled invoices go to the fiscal printer or electronic service. This is
        ' the last step, and its outcome comes back through msgResponse.
        If Not modificaFacturaExistente Then
            If conciliado Then
                ClsV.EnviarFacturaFiscalOElectronica(True, msgResponse)
            End If

        End If
        f = Nothing

    End Sub


End Class
