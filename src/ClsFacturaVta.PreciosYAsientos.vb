' Reprices unreconciled sales invoices from the current product, work and service prices, saves
' each one in its own transaction and rebuilds its accounting entries; it also reverses debited
' bank instalments and prints invoices. ActualizarPreciosFacturaVta first changes lines and cta
' cte payments in memory, asking the user what to do when a current price is zero, and only
' afterwards writes the invoices it kept. For each saved invoice it sets Me.Factura before calling
' ReAsiento, which deletes the journal rows of the invoice's process and posts them again once per
' payment currency through VentaContable. RevertirCuotasDebitadas and RevertirCuentaDebitada also
' read Factura and post one balanced entry under a newly inserted process. Option Compare Text
' makes every string comparison here case-insensitive, including the tipo checks and the paper
' type parameters.
Option Compare Text
Option Strict Off

Imports System.Drawing.Printing
Imports modEntities
Imports modFunciones
Imports modReportes
Imports modVentas.ClsVentaContable
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting.Processing
Imports Newtonsoft.Json
Imports Telerik.WinControls.UI

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Metodos Comportamiento"

    ''' <summary>
    ''' Both lists are ByRef: lstFacturasVta is only read, and each invoice whose save fails is
    ''' appended to lstFactError. Reconciled invoices are skipped entirely and are neither saved nor
    ''' reported.
    ''' </summary>
    Public Sub ActualizarPreciosFacturaVta(ByRef lstFacturasVta As List(Of factura), ByRef lstFactError As List(Of factura))
        ' While True, a zero current price opens the dialog. Once the dialog's Tag comes back True
        ' it turns False, and later zero prices in any invoice reuse the last answer held in Res
        ' without asking again.
        Dim PrecioDistinto As Boolean = True
        Dim Res As DialogResult
        ' Holds the invoices to write in the second pass, so no database call is made until every
        ' invoice has been processed in memory.
        Dim lstFacturasGuardar As New List(Of factura)

        For Each FacturaVta As factura In lstFacturasVta
            If Not FacturaVta.conciliado Then
                Dim GuardarFactura As Boolean = True
                Dim lstFactLineaNueva As New List(Of factura_linea)
                'Busco si la factura tiene una linea de promocion por porcentaje y calculo el precio de esa linea
                Dim PrecioPromo As Decimal = 0D
                ' Guards the division below: with a zero total no promo percentage is computed,
                ' and the promo lines keep their bonificacion.
                If FacturaVta.v_TotalFactura <> 0D Then
                    'Total neto = precio * % promo / 100
                    'precio = total neto * 100 / % promo
                    'El precio de la promocion viene dado por la bonificacion. Para obtener el precio de la promocion
                    'obtengo el importe calculado total de la linea de promo (subtotal) como positivo que es el boni
                    'total, al que lo 100eo, lo indexo y lo divido por el indice
                    For Each PromoLinea As factura_linea In FacturaVta.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion AndAlso x.Promocion_linea.tipo = "PORCENTAJE" AndAlso
                                                                                     x.producto_id = 0 AndAlso x.producto_stk_id = 0 AndAlso
                                                                                     x.trabajo_precio_id = 0 AndAlso x.servicio_id = 0)
                        'Formula para obtener el precio de porcentaje
                        'Total neto = precio * % promo / 100
                        'precio = total neto * 100 / % promo
                        PrecioPromo = Math.Round(((Math.Abs(PromoLinea.v_Subtotal) * 100) / FacturaVta.v_TotalFactura), 2)
                        ' Only percentage promo lines that carry no product, work or service are
                        ' collected here, storing the percentage in precio. Example: a subtotal of
                        ' -50 on a total of 500 gives 50 * 100 / 500 = 10. The percentage is taken
                        ' from the total before repricing so it can be applied to the new total
                        ' later.
                        lstFactLineaNueva.Add(New factura_linea With {.id = PromoLinea.id, .precio = PrecioPromo})
                    Next
                End If

                ' The promo lines collected above have every id at zero, so this filter leaves
                ' them out and they are never repriced here. The Case order means a line with both
                ' a product and a work id is priced as a product.
                For Each FactLinea As factura_linea In FacturaVta.lst_FacturaLinea.FindAll(Function(x) x.producto_id <> 0 OrElse x.trabajo_precio_id <> 0 OrElse x.servicio_id <> 0)
                    Select Case True
                        Case FactLinea.producto_id <> 0
                            'Tomo el precio actual del producto
                            Dim precio As Decimal = 0D
                            'Precio actual
                            precio = FactLinea.Producto.vPrecioVta
                            ' Exit Select on a zero price jumps past the rescale and the
                            ' assignment, so the line keeps its old precio, but importe_financiado
                            ' below is still recalculated.
                            If precio = 0D Then
                                If PrecioDistinto Then
                                    Dim Win As New FrmConfirmar("Precio Actual Cero", $"El Producto {FactLinea.Producto.vCodDesc} actualmente cuenta " &
                                                               $"con Precio Cero ¿Qué desea hacer?{vbNewLine}" &
                                                               $"Opción 1: Continuar a la siguiente línea.{vbNewLine}" &
                                                               $"Opción 2: Continuar a la siguiente Factura.{vbNewLine}" &
                                                               $"Cancelar: Se cancela la operación.",
                                                                MessageBoxButtons.YesNoCancel,
                                                                MessageBoxDefaultButton.Button2, False, True)
                                    Win.SetTextoBoton1("Opción 1")
                                    Win.SetTextoBoton2("Opción 2")
                                    Win.SetTextoBoton3("Cancelar")
                                    Res = Win.ShowDialog()
                                    If Res = DialogResult.No Then
                                        ' Exit For leaves only the loop over lines; the outer loop
                                        ' goes on with the next invoice, which is not added for
                                        ' saving.
                                        PrecioDistinto = Not Win.Tag
                                        GuardarFactura = False
                                        Exit For
                                    ElseIf Res = DialogResult.Cancel Then
                                        ' The throw leaves the method before the saving loop, so
                                        ' no line, invoice or payment is written.
                                        Throw New Exception("Se canceló la operación.")
                                    ElseIf Res <> vbYes Then
                                        ' Any result other than Yes, No or Cancel also keeps the
                                        ' old price without changing PrecioDistinto.
                                        Exit Select
                                    Else
                                        PrecioDistinto = Not Win.Tag
                                        Exit Select
                                    End If
                                Else
                                    ' Res holds the last answer given. Yes moves on to the next
                                    ' line and keeps the invoice for saving; anything else ends the
                                    ' loop and marks it not to be saved.
                                    If Res = DialogResult.Yes Then
                                        Exit Select
                                    Else
                                        GuardarFactura = False
                                        Exit For
                                    End If
                                End If
                            End If
                            ' Keeps the same discount percentage on the new price. Example: old
                            ' precio 200 with bonificacion 20 gives 10%; with a new precio of 250
                            ' the bonificacion becomes 25. The old precio must be non-zero for the
                            ' division, so this has to run before precio is overwritten.
                            If FactLinea.bonificacion <> 0D AndAlso FactLinea.promocion_linea_id <> 0 Then
                                Dim PorcPromo As Decimal = 0D
                                If FactLinea.Promocion_linea.tipo = "PORCENTAJE" Then
                                    PorcPromo = Math.Round(((FactLinea.bonificacion * 100) / FactLinea.precio), 2)
                                    FactLinea.bonificacion = Math.Round(((PorcPromo * precio) / 100), 2)
                                End If
                            End If
                            ' The new price is written only after the rescale, which still needs
                            ' the old precio.
                            FactLinea.precio = precio
                        ' Same zero-price handling and percentage rescale as the product case,
                        ' using the price of the work.
                        Case FactLinea.trabajo_precio_id <> 0
                            'Tomo el precio actual del trabajo
                            Dim precio As Decimal = 0D
                            'Precio actual
                            precio = FactLinea.TrabajoPrecio.precio
                            If precio = 0D Then
                                If PrecioDistinto Then
                                    Dim Win As New FrmConfirmar("Precio Actual Cero", $"El Trabajo {FactLinea.TrabajoPrecio.vNroTrabajoObservacion} actualmente cuenta " &
                                                               $"con Precio Cero ¿Qué desea hacer?{vbNewLine}" &
                                                               $"Opción 1: Continuar a la siguiente línea.{vbNewLine}" &
                                                               $"Opción 2: Continuar a la siguiente Factura.{vbNewLine}" &
                                                               $"Cancelar: Se cancela la operación.",
                                                                MessageBoxButtons.YesNoCancel,
                                                                MessageBoxDefaultButton.Button2, False, True)
                                    Win.SetTextoBoton1("Opción 1")
                                    Win.SetTextoBoton2("Opción 2")
                                    Win.SetTextoBoton3("Cancelar")
                                    Res = Win.ShowDialog()
                                    If Res = DialogResult.No Then
                                        PrecioDistinto = Not Win.Tag
                                        GuardarFactura = False
                                        Exit For
                                    ElseIf Res = DialogResult.Cancel Then
                                        ' Leaves the method before the saving loop, so nothing
                                        ' from any invoice is written.
                                        Throw New Exception("Se canceló la operación.")
                                    ElseIf Res <> vbYes Then
                                        Exit Select
                                    Else
                                        PrecioDistinto = Not Win.Tag
                                        Exit Select
                                    End If
                                Else
                                    If Res = DialogResult.Yes Then
                                        Exit Select
                                    Else
                                        GuardarFactura = False
                                        Exit For
                                    End If
                                End If
                            End If
                            ' Rescales a percentage promo discount from the old precio to the
                            ' current work price, as in the product case.
                            If FactLinea.bonificacion <> 0D AndAlso FactLinea.promocion_linea_id <> 0 Then
                                Dim PorcPromo As Decimal = 0D
                                If FactLinea.Promocion_linea.tipo = "PORCENTAJE" Then
                                    PorcPromo = Math.Round(((FactLinea.bonificacion * 100) / FactLinea.precio), 2)
                                    FactLinea.bonificacion = Math.Round(((PorcPromo * precio) / 100), 2)
                                End If
                            End If
                            FactLinea.precio = precio
                        ' Same handling as above, using the service amount as the current price.
                        Case FactLinea.servicio_id <> 0
                            'Tomo el precio actual del Servicio
                            Dim precio As Decimal = 0D
                            'Precio actual
                            precio = FactLinea.Servicio.importe
                            If precio = 0D Then
                                If PrecioDistinto Then
                                    Dim Win As New FrmConfirmar("Precio Actual Cero", $"El Servicio {FactLinea.Servicio.descripcion} actualmente cuenta " &
                                                               $"con Precio Cero ¿Qué desea hacer?{vbNewLine}" &
                                                               $"Opción 1: Continuar a la siguiente línea.{vbNewLine}" &
                                                               $"Opción 2: Continuar a la siguiente Factura.{vbNewLine}" &
                                                               $"Cancelar: Se cancela la operación.",
                                                                MessageBoxButtons.YesNoCancel,
                                                                MessageBoxDefaultButton.Button2, False, True)
                                    Win.SetTextoBoton1("Opción 1")
                                    Win.SetTextoBoton2("Opción 2")
                                    Win.SetTextoBoton3("Cancelar")
                                    Res = Win.ShowDialog()
                                    If Res = DialogResult.No Then
                                        PrecioDistinto = Not Win.Tag
                                        GuardarFactura = False
                                        Exit For
                                    ElseIf Res = DialogResult.Cancel Then
                                        Throw New Exception("Se canceló la operación.")
                                    ElseIf Res <> vbYes Then
                                        Exit Select
                                    Else
                                        PrecioDistinto = Not Win.Tag
                                        Exit Select
                                    End If
                                Else
                                    If Res = DialogResult.Yes Then
                                        Exit Select
                                    Else
                                        GuardarFactura = False
                                        Exit For
                                    End If
                                End If
                            End If
                            ' Rescales a percentage promo discount from the old precio to the
                            ' current service amount, as in the product case.
                            If FactLinea.bonificacion <> 0D AndAlso FactLinea.promocion_linea_id <> 0 Then
                                Dim PorcPromo As Decimal = 0D
                                If FactLinea.Promocion_linea.tipo = "PORCENTAJE" Then
                                    PorcPromo = Math.Round(((FactLinea.bonificacion * 100) / FactLinea.precio), 2)
                                    FactLinea.bonificacion = Math.Round(((PorcPromo * precio) / 100), 2)
                                End If
                            End If
                            FactLinea.precio = precio
                    End Select
                    ' Runs for every filtered line, repriced or not. Example: cantidad 3, precio
                    ' 250 and bonificacion 25 give 3 * 225 = 675.
                    FactLinea.setAdicional("importe_financiado", FactLinea.cantidad * (FactLinea.precio - FactLinea.bonificacion))
                Next
                If GuardarFactura Then
                    ' v_TotalFactura is read again here, after the line prices were replaced. The
                    ' same non-zero guard as above protects promo lines that were never collected.
                    If FacturaVta.v_TotalFactura <> 0D Then
                        For Each FactLinea As factura_linea In lstFactLineaNueva
                            'Finalmente almaceno la bonificacion que seria: precio * total / 100
                            FacturaVta.lst_FacturaLinea.Find(Function(x) x.id = FactLinea.id).bonificacion = Math.Round(((FactLinea.precio * FacturaVta.v_TotalFactura) / 100), 2)
                        Next
                    End If
                    'Actualizamos las formas de pago si es cta cte
                    For Each PagoCtaCte As pago In FacturaVta.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                        ' Every cta cte payment is set to the whole invoice total; payments of
                        ' other forms keep their amounts.
                        PagoCtaCte.importe = FacturaVta.v_TotalFactura
                    Next
                    lstFacturasGuardar.Add(FacturaVta)
                End If

            End If

        Next

        ' This pass writes only the unreconciled invoices whose GuardarFactura stayed True, with
        ' their cta cte payments. Each
        ' invoice gets its own transaction; a failure rolls back only that invoice, adds it to
        ' lstFactError and the loop goes on.
        For Each FacturaVta As factura In lstFacturasGuardar
            ' The line, payment, invoice and log writes below all use this session transaction, so
            ' Commit or Rollback covers all of them together.
            ClsVariablesSesion.Instancia.IniciarTrn()
            Try
                ' Every line of the invoice is updated, including those that kept their old price
                ' after a zero-price answer.
                For Each FactLinea As factura_linea In FacturaVta.lst_FacturaLinea
                    FactLinea.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Next
                For Each PagoCtaCte As pago In FacturaVta.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                    PagoCtaCte.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Next
                FacturaVta.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                ' Must be set before ReAsiento, which works on Me.Factura rather than taking the
                ' invoice as an argument.
                Me.Factura = FacturaVta
                Me.ReAsiento()
                'Almaceno el log
                Dim LogFactura As New log("ACTUALIZACIÓN PRECIOS EN FACTURA", "factura", FacturaVta.v_PrefijoTipoNro & ". Se actualizaron los precios de los productos/trabajos/servicios de la factura.")
                LogFactura.setAdicional("id", CStr(FacturaVta.id))
                LogFactura.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                ' Committing only after the log insert keeps the price changes, the rebuilt
                ' entries and the log together.
                ClsVariablesSesion.Instancia.getTrn.Commit()

            Catch ex As Exception
                ' The transaction is checked before rollback, so an error in the catch does not
                ' hide the original failure. The exception is swallowed, and the invoice is only
                ' reported through lstFactError.
                If ClsVariablesSesion.Instancia.getTrn IsNot Nothing Then
                    ClsVariablesSesion.Instancia.getTrn.Rollback()
                End If
                lstFactError.Add(FacturaVta)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the accounting of Me.Factura. Any failure is rethrown as a new Exception carrying
    ''' only the message, which the caller's catch turns into a rollback.
    ''' </summary>
    Public Sub ReAsiento()
        Dim lstMonedas As List(Of moneda)
        Try

            For Each ldiario As libro_diario In Factura.Proceso.lst_libro_diario
                ' The cheque movement's link is cleared and saved before its journal row is
                ' deleted, so it no longer points at a removed row.
                ldiario.ChequeMovimiento.libro_diario_id = 0
                ldiario.ChequeMovimiento.Update(getConn, gettrn)

                ldiario.Delete(getConn, gettrn)
            Next

            lstMonedas = New List(Of moneda)
            ' Currency 1 is always included, even when no payment uses it.
            lstMonedas.Add(New moneda(1))
            lstMonedas.AddRange(From x In Factura.lst_Pago Select x.Forma_pago.Moneda)
            ' Removes repeated currencies by id and keeps the first of each. Example: payments in
            ' currencies 2, 2 and 3 give the list 1, 2, 3, so VentaContable runs three times.
            lstMonedas = (From mo In lstMonedas Group By mo.id Into Group Select Group.First()).ToList

            For Each MonedaPago As moneda In lstMonedas
                VentaContable(Factura, MonedaPago, ClsVariablesSesion.Instancia, Nothing)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The process row is inserted before the journal lookup, so the exception thrown for an empty
    ''' result comes after that insert. An empty list to revert would fail on Last.
    ''' </summary>
    Public Sub RevertirCuotasDebitadas(ByVal lstLibroDiarioARevertir As List(Of libro_diario))
        Dim CtaCteBanco As Integer
        Dim ProcesoLiq As New proceso("LIQUIDACION BANCARIA", "", Date.MinValue, "")
        ProcesoLiq.fechahora = ClsVariablesSesion.Instancia.FechaHoy
        ' The count is the number of distinct cuota values. Example: rows for cuotas 1, 1 and 2
        ' give 2.
        ProcesoLiq.observacion = $"Revertir {lstLibroDiarioARevertir.GroupBy(Function(x) x.cuota).Count} Liquidación Bancaria Fact. Nro {Factura.vNroComprobante}. Procesado: " & FechaHora.ToString
        ProcesoLiq.InsertConFecha(getConn, gettrn)
        Dim lstLibroDiario As New List(Of libro_diario)
        ' Only the process of the last row to revert is read, and it is read on the session
        ' connection without the transaction.
        lstLibroDiario = libro_diario.FillListByProceso(lstLibroDiarioARevertir.Last.proceso_id, ClsVariablesSesion.Instancia.getConn)

        If lstLibroDiario IsNot Nothing AndAlso lstLibroDiario.Any Then
            ' Requires a row with entidad_id 10000 in that process; Find would return Nothing
            ' otherwise and reading cuenta_id would throw.
            CtaCteBanco = lstLibroDiario.Find(Function(x) x.entidad_id = 10000).cuenta_id
            RevertirCuentaDebitada(lstLibroDiarioARevertir, ProcesoLiq, Factura.Entidad, CtaCteBanco)
        Else
            Throw New Exception("No se encontraron archivos a procesar.")
        End If
    End Sub

    ''' <summary>
    ''' Builds one entry that credits each cuota and debits the bank account with their sum, so debe
    ''' equals the total of haber.
    ''' </summary>
    Private Sub RevertirCuentaDebitada(ByVal lstDiario As List(Of libro_diario), ByVal Proc As proceso, ByVal EntidadFact As entidad, ByVal cuenta_id As Integer)
        Dim lstLibroDiario As New List(Of libro_diario)
        Dim libroDiario As New libro_diario()

        ' One haber row per cuota, summing v_Importe within the group. Example: cuota 1 with 100
        ' and 50 and cuota 2 with 150 give two haber rows of 150 each. Account, due date and
        ' comprobante come from the first row of each group.
        For Each group In lstDiario.GroupBy(Function(x) x.cuota).ToList
            libroDiario = New libro_diario
            libroDiario.proceso_id = Proc.id
            libroDiario.cuenta_id = group.First.cuenta_id
            libroDiario.debe = 0D
            libroDiario.haber = group.Sum(Function(x) x.v_Importe)
            libroDiario.entidad_id = EntidadFact.id
            libroDiario.vencimiento = group.First.vencimiento
            ' Every row uses the first currency in the enumerated list, whatever the currency of
            ' the reverted rows.
            libroDiario.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            libroDiario.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            libroDiario.conciliado = True
            libroDiario.comprobante = group.First.comprobante
            libroDiario.cuota = group.First.cuota
            libroDiario.cuotas = group.First.cuotas
            lstLibroDiario.Add(libroDiario)
        Next

        ' The single debe row goes to the bank account on the branch's entity. In the example
        ' above it carries 300, due now.
        libroDiario = New libro_diario
        libroDiario.proceso_id = Proc.id
        libroDiario.cuenta_id = cuenta_id
        libroDiario.debe = lstDiario.Sum(Function(x) x.v_Importe)
        libroDiario.haber = 0D
        libroDiario.entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
        libroDiario.vencimiento = ClsVariablesSesion.Instancia.FechaHora
        libroDiario.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
        libroDiario.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        libroDiario.conciliado = True
        lstLibroDiario.Add(libroDiario)

        ' Posts all rows as one entry in the session transaction.
        Call libro_diario.AsientoContable(lstLibroDiario, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
    End Sub

    ''' <summary>
    ''' Draws every page of the blank-paper document through ArmarImpresionA4.
    ''' </summary>
    Private Sub DocImprimirEnBlanco_PrintPage(sender As Object, e As PrintPageEventArgs) Handles DocImprimirEnBlanco.PrintPage
        Call ArmarImpresionA4(sender, e)
    End Sub
    Public Sub ImprimirFacturaNoConciliada()
        ' The paper type comes from a per-branch parameter, with "EN BLANCO" passed as its
        ' default. Any value other than the three below prints nothing.
        Dim TipoPapel As String = parametro.GetValor("TIPO PAPEL NO CONCILIADO", "EN BLANCO",
                                                           "Especifica el tipo de papel que se usa en las impresiones no conciliadas.",
                                                           ClsVariablesSesion.Instancia.Sucursal.id)
        If TipoPapel = "TICKET" Then
            ArmarImpresionTicket(ImpresoraDefault.PrinterName)
        ElseIf TipoPapel = "PRE IMPRESO" Then
            ArmarImpresion()
        ElseIf TipoPapel = "EN BLANCO" Then
            ArmarImpresion(False)
        End If
    End Sub

    ''' <summary>
    ''' True sends the invoice to the preprinted-form printer; False loads it into the report and
    ''' shows a modal viewer.
    ''' </summary>
    Private Sub ArmarImpresion(Optional ByVal preImpreso As Boolean = True)

        If preImpreso Then
            Dim CrearPreImpreso As New ClsCrearPreImpreso(ClsVariablesSesion.Instancia)
            CrearPreImpreso.ImprimirFactura(Factura)
        Else
            Dim FrmReporte As New FrmConsultaReports
            Dim rptReporte As New rptFacturaNoConciliada

            rptReporte.CargarDatos(ClsVariablesSesion.Instancia, Factura)
            ' The report is loaded with the session and the invoice before it is assigned and
            ' refreshed, so the viewer shows the current data.
            FrmReporte.ReportViewer1.Report = rptReporte
            FrmReporte.ReportViewer1.RefreshReport()

            FrmReporte.ShowDialog()
        End If

    End Sub
    Public Sub ImprimirFacturaConciliada()

        ' Defaults to "PRE IMPRESO". "MANUAL" and any unknown value print nothing, and there is no
        ' ticket option for reconciled invoices.
        Dim TipoPapel As String = parametro.GetValor("TIPO PAPEL CONCILIADO",
                                                           "PRE IMPRESO",
                                                           "Especifica el tipo de papel que se usa en las impresiones conciliadas.",
                                                           ClsVariablesSesion.Instancia.Sucursal.id)
        If TipoPapel = "PRE IMPRESO" Then
            ArmarImpresion()
        ElseIf TipoPapel = "EN BLANCO" Then
            ArmarImpresion(False)
        ElseIf TipoPapel = "MANUAL" Then
        End If

    End Sub

#End Region


End Class
