' Rebuilds the payment list of a credit note and swaps the stock units sold on invoice lines.
' ActualizarPagosCredito works on the instance's Factura and the invoice it modifies,
' FacturaDeNota. It snapshots and clears the payments, may rebuild one current-account payment as
' a prorated share of ledger credits, and may restore earlier client payments. It then adds a
' balancing payment for whatever remains. The shared PersistirCambioProductoStkFactura writes
' through the session connection and transaction. Option Compare Text makes every string "=" here
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modPermisos
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta : Inherits ClsMain

    ''' <summary>
    ''' Actualiza los pagos a crédito vencidos. Dejar provisoriamente solo lo pagado.
    ''' </summary>
    ''' <param name="dejarCtaCte"></param>
    Sub ActualizarPagosCredito(dejarCtaCte As Boolean, Optional LimpiarPagos As Boolean = True)
        Dim lstPagos As List(Of pago) = New List(Of pago)
        With Factura
        ' ToList makes a separate copy, so the old payments survive the Clear on the next line and
        ' can be selectively re-added.
        lstPagos = (From p As pago In .lst_Pago).ToList()
        .lst_Pago.Clear()

        ' Only credit notes get their payments rebuilt below.
        If .tipo_factura.ToUpper.Trim = "NOTA DE CREDITO" Then
            Dim RemanenteNC, SumOtros As Decimal
            'Condición 1: Dejo el pago con la forma de cuenta corriente existente orinalmente en la factura.
            If dejarCtaCte Then
                ' A current-account payment is carried over only when exactly one non-deleted one
                ' exists; zero or several leave none.
                Dim lstPagosCtaCte As List(Of pago) = lstPagos.FindAll(Function(x) x.EstadoFila <> "D" And x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
                If lstPagosCtaCte.Count = 1 Then
                    Dim CtaCteNC As pago = lstPagosCtaCte.First
                    ' If the modified invoice has no current-account payment, CtaCteNC keeps its
                    ' previous importe and is re-added below if that is nonzero.
                    If FacturaDeNota.lst_Pago.Exists(Function(x) x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE") Then
                        Dim sFC As String = .vNroComprobanteContable
                        Dim lstLD As List(Of libro_diario) = libro_diario.FillListByCuotasCliente(getConn, .entidad_id, Nothing, True, sFC, Nothing, .conciliado, Nothing, Nothing, 0, False, True)
                        'Formula que no esta aplicada.
                        If "1" <> parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.CONTABLE_VENTA, "CONTABLE,VENTA") Then
                            Dim lstpi As List(Of Integer) = (From x As planes_financiacion In ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.cuenta_interes_id > 0) Select x.cuenta_interes_id).ToList
                            lstLD = lstLD.FindAll(Function(x) Not lstpi.Contains(x.cuenta_id))
                        End If
                        Dim SumLD As Decimal = lstLD.Sum(Function(x) x.v_ImporteAcreedor)
                        ' Remaining financed amount of the original invoice, negated. Example: 300
                        ' financed over 3 units with 2 remaining gives 200, stored as -200.
                        Dim sumFL As Decimal = (From x As factura_linea In FacturaDeNota.lst_FacturaLinea.FindAll(Function(x) x.vAdicImporteFinanciado > 0) Select x.vAdicImporteFinanciado / x.cantidad * x.v_CantidadRemanente).Sum * (-1)
                        RemanenteNC = sumFL

                        'Se restan las facturas que modifique.
                        Dim sumFI As Decimal = FacturaDeNota.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.vAdicImporteFinanciado) * (-1)
                        'Por cada factura que estoy modificando se busca las lineas de detalle (grupo de lineas de credito)
                        'y sobre esa nc se contabilizan los montos de facturas imputadas.
                        RemanenteNC += sumFI
                        SumOtros = 0
                        Dim Facturas As New List(Of factura)
                        ' Collects the distinct invoices already imputed through cred_deb lines,
                        ' so their taxes are subtracted only once each.
                        For Each FL As factura_linea In FacturaDeNota.lst_FacturaLinea.Where(Function(x) x.lst_CredDeb.Any).ToList
                            For Each Cred As cred_deb In FL.lst_CredDeb
                                If Facturas.Exists(Function(x) x.id = Cred.Cred_Deb_Linea?.Factura?.id) = False Then
                                    Facturas.Add(Cred.Cred_Deb_Linea.Factura)
                                End If
                            Next
                        Next
                        'Si tiene lineas de cred deb (se modificó la NC anteriormente).
                        SumOtros = Facturas.Sum(Function(x) x.lst_FacturaImpuesto.Sum(Function(i) i.vAdicImporteFinanciado))
                        'Quitarle a lo que queda de crédito el de facturas imputadas de modificación.
                        RemanenteNC -= SumOtros

                        ' The importe is rebuilt from zero as SumLD multiplied by each line's and
                        ' tax's share of RemanenteNC.
                        CtaCteNC.importe = 0
                        For Each fl As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
                            ' Skipping when RemanenteNC is zero avoids a division by zero; the
                            ' importe then stays 0 and the payment is not added.
                            If RemanenteNC <> 0 Then
                                Dim pc As Decimal = 0
                                ' Matches the first original line with the same product. Example:
                                ' original 300 for 3 units, this note returns 1, RemanenteNC -200
                                ' gives pc 0.5, so SumLD 400 adds 200.
                                Dim FlDev As factura_linea = FacturaDeNota.lst_FacturaLinea.Find(Function(x) x.producto_id = fl.producto_id)
                                If FlDev IsNot Nothing Then
                                    pc = FlDev.vAdicImporteFinanciado / FlDev.cantidad * fl.cantidad / RemanenteNC * (-1)
                                Else
                                    pc = fl.vAdicImporteFinanciado / RemanenteNC
                                End If
                                CtaCteNC.importe += SumLD * pc
                            End If
                        Next
                        'Buscar la asignacion.
                        For Each fi As factura_impuesto In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                            If RemanenteNC <> 0 Then
                                Dim pc As Decimal = 0
                                pc = fi.vAdicImporteFinanciado / RemanenteNC
                                CtaCteNC.importe += SumLD * pc
                            End If
                        Next
                    End If
                    If CtaCteNC.importe <> 0 Then
                        Factura.lst_Pago.Add(CtaCteNC)
                    End If
                End If
            End If

            ' At this point the list holds at most the carried-over current-account payment.
            Dim total_pagado As Decimal = Factura.lst_Pago.Sum(Function(x) x.v_total)

            If Not LimpiarPagos Then
                ' With LimpiarPagos False, previous non-deleted payments come back when they are
                ' neither advances nor current account and their form is applicable to clients.
                Dim pagosEliminados As List(Of pago) = lstPagos.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.Trim.ToUpper <> "ANTICIPO" AndAlso x.Forma_pago.tipo.Trim.ToUpper <> "CTA CTE" And x.Forma_pago.aplicable.Trim.ToUpper.Contains("CLIENTE"))
                total_pagado += pagosEliminados.Sum(Function(x) x.v_total)
                Factura.lst_Pago.AddRange(pagosEliminados)
            End If

            ' Positive when the payments fall short of the note total.
            Dim rstPago As Decimal = Factura.v_TotalFactura - total_pagado
            Dim pgCtaCte As pago = Factura.lst_Pago.Find(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
            If pgCtaCte IsNot Nothing Then
                ' Tolerance of one cent per non-deleted line and tax, plus one. Example: 3 lines
                ' and 1 tax give 0.05, so a 0.03 residue is moved into the current-account
                ' payment.
                Dim cantFP As Integer = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Count + Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D").Count + 1
                Dim margenDecimales As Decimal = cantFP * 0.01D
                If Math.Abs(rstPago) <= margenDecimales Then
                    pgCtaCte.importe += rstPago
                    rstPago = 0
                End If
            End If

            Dim isNC As Boolean = False
            ' The flag is True only for the configured final-consumer client with a nonzero id,
            ' and it selects a form whose isDevolucion matches.
            If Factura.entidad_id <> 0 AndAlso Factura.entidad_id = cfg_Configuracion.Param_ID_CLIENTE_CONSUMIDOR_FINAL Then
                isNC = True
            End If
            Dim forma_pago As New forma_pago
            ' A configured default form takes precedence; if Find returns Nothing, no balancing
            ' payment is created.
            If cfg_Configuracion.Param_FORMA_PAGO_DEFECTO_NOTA_CREDITO <> 0 Then
                forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = cfg_Configuracion.Param_FORMA_PAGO_DEFECTO_NOTA_CREDITO)
            Else
                forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.isDevolucion = isNC)
            End If
            ' Residues under half a cent round to zero and produce no payment.
            If Math.Round(rstPago, 2, MidpointRounding.AwayFromZero) <> 0 And forma_pago IsNot Nothing Then

                Dim par As New pago
                par.forma_pago_id = forma_pago.id
                par.importe = rstPago
                ' A current-account balancing payment gets a single installment due today.
                If par.Forma_pago.tipo = "CTA CTE" Then
                    par.PagoCtaCte.cuotas = 1
                    par.PagoCtaCte.vencimiento = ClsVariablesSesion.Instancia.FechaHoy
                End If
                par.Factura = Factura
                Factura.lst_Pago.Add(par)
            End If
        End If
    End With

    End Sub
    
    ''' <summary>
    ''' Persistimos el cambio de producto para los que tengan uno anterior.
    ''' </summary>
    ''' <param name="lstFL"></param>
    ''' <param name="lstPSnuevos"></param>
    Public Shared Sub PersistirCambioProductoStkFactura(lstFL As List(Of factura_linea), lstPSnuevos As List(Of producto_stk))
        ' Only lines with a stock unit consume a replacement, taken in list order, so the order of
        ' lstPSnuevos decides which line receives which unit.
        For Each fl As factura_linea In lstFL
            If fl.producto_stk_id > 0 Then
                ' Raised when replacements run out, possibly after earlier lines were already
                ' written.
                If lstPSnuevos.Count = 0 Then
                    Throw New Exception("Los productos para reemplazo no fueron suficientes.")
                End If
                Dim ProdNuevo As producto_stk = lstPSnuevos.First
                Dim mensaje As String = fl.Factura.v_PrefijoTipoNro & ". Se cambió la unidad de stock ID=" & fl.producto_stk_id & " por el ID=" & ProdNuevo.id & ". Producto: " & ProdNuevo.Producto.vCodDesc & "."
                Call New log("CAMBIO DE ID PRODUCTO EN FACTURA", "factura_linea", mensaje).setAdicional("id", fl.id)

                ' Movements of the old unit are deleted from both the invoice and its last
                ' pre-invoice before the unit is swapped.
                For Each mv In fl.Factura.lst_movimiento.FindAll(Function(x) x.producto_stk_id = fl.producto_stk_id)
                    With ClsVariablesSesion.Instancia
                        mv.Delete(.getConn, .getTrn)
                    End With
                Next
                For Each mv In fl.Factura.vUltimaPrefactura.lstMovimiento.FindAll(Function(x) x.producto_stk_id = fl.producto_stk_id)
                    With ClsVariablesSesion.Instancia
                        mv.Delete(.getConn, .getTrn)
                    End With
                Next
                'Saco la exclusividad que pueda tener y le pongo el nuevo.
                fl.Producto_stk.vendido = False
                With ClsVariablesSesion.Instancia
                    fl.Producto_stk.Update(.getConn, .getTrn)
                End With
                fl.Producto_stk = ProdNuevo
                fl.producto_stk_id = ProdNuevo.id
                With ClsVariablesSesion.Instancia
                    fl.Update(.getConn, .getTrn)
                End With
                'El nuevo lo pongo como vendido.
                ProdNuevo.vendido = True
                With ClsVariablesSesion.Instancia
                    ProdNuevo.Update(.getConn, .getTrn)
                End With
                'Asocio el movimiento al que es vendido.
                Dim mov As New movimiento
                mov.fechahora = FechaHora
                ' Each swap records a sale egress movement for the new unit, in its own deposit,
                ' under the session user.
                mov.movimiento_estado_id = movimiento_estado.getIdEstado("VENTA", "EGRESO")
                mov.producto_stk_id = ProdNuevo.id
                mov.deposito_id = ProdNuevo.v_deposito_id
                mov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                mov.factura_id = fl.factura_id
                With ClsVariablesSesion.Instancia
                    mov.Insert(.getConn, .getTrn)
                End With

                'Quito el que ya use.
                lstPSnuevos.Remove(ProdNuevo)
            End If
        Next
        ' Any leftover means more replacements were supplied than lines needing one, and this
        ' throws after all writes have been made.
        If lstPSnuevos.Count > 0 Then
            Throw New Exception("Se indicaron más productos de reemplazo que los que se debían reemplazar.")
        End If
    End Sub

End Class
