' Spreads the current-account (CTA CTE) financing interest of an invoice over its lines, runs the
' payments dialog, adds change rows, and prompts for and prints kitchen orders (comandas), all
' working on the shared Factura of this partial class. The three interest routines follow one
' pattern: take the live CTA CTE payments, get the financed percentage as payment over invoice
' total, scale each eligible line's subtotal by its share of the promotion/advance lines, derive
' the financed amount and interest, and give the last line the remainder. ActualizarAdicionales,
' when given a line, instead rescales that line's stored values from an earlier quantity to the
' current one. Option Compare Text makes the = string comparisons below case-insensitive.
Option Compare Text

Imports modEntities
Imports modTesoreria
Imports modFunciones
Imports modComunicacion
Imports modTarjeta
Imports MySql.Data.MySqlClient
Imports modPermisos
Imports modImagenes
Imports modReportes
Imports modServicios
Imports modEstilos
Imports Newtonsoft.Json
Imports modWebServices
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Imports modStock

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

    ''' <summary>
    ''' Runs only when exactly one live CTA CTE payment exists; with none or several, line values
    ''' are left as they were. It declares no return type and returns nothing.
    ''' </summary>
    Private Function ActualizarAdicionalesCtaCte()

        Dim Pagos = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
        Dim PagoCtaCte As New pago

        If Pagos.Count = 1 Then

            PagoCtaCte = Pagos.First

            Dim ImportePago = PagoCtaCte.ImportePesos
            Dim TotalFactura = Factura.v_TotalFactura
            Dim PorcRefinanciado = 0D
            ' Financed percentage of the invoice, e.g. a 600 payment on a 1000 invoice gives 60.
            If TotalFactura <> 0 Then PorcRefinanciado = ImportePago / TotalFactura * 100
            Dim TotalIntereses = PagoCtaCte.PagoCtaCte.vInteresPeso

            ' Calculo los intereses de las promociones/anticipo, para calcular un nuevo total de factura
            Dim TotalIntPromoAnt = Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)

            ' The promotion/advance sum is negated only for credit notes here, while the other two
            ' routines always negate it.
            If Factura.tipo_factura = "NOTA DE CREDITO" Then
                TotalIntPromoAnt = TotalIntPromoAnt * -1
            End If

            Dim CalcularTotalFactura = TotalFactura + TotalIntPromoAnt

            ' Keeps the proportional share below from dividing by zero.
            If CalcularTotalFactura = 0 Then CalcularTotalFactura = 1

            Dim ContSinServ = 0

            Dim TotalIntAplicado = 0D

            'Calculo las líneas que tiene productos (no servicios)
            Dim Fls = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                           (x.producto_id > 0 Or x.producto_stk_id > 0 Or x.orden_id > 0 Or
                                                           x.trabajo_precio_id > 0 Or x.servicio_id > 0) And
                                                           Not x.vEsAnticipoUtilizado And Not x.vEsLineaPromocion)

#Disable Warning BC42016 ' La conversión de "Decimal" a "Integer" puede provocar pérdida de datos.
            ' Eligible lines are live lines that carry at least one product, stock, order, job or
            ' service id, with promotion and advance lines left out.
            For Each Fl In Fls

                ContSinServ += 1
                Dim Cantidad = Fl.cantidad
                Fl.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0)
                ' Ajusto el subtotal por la proporción de las promociones/anticipo
                Dim SubTot = Fl.v_Subtotal
                ' Moves the promotion/advance amount onto each line by its share of the adjusted
                ' total. For example, with a sum of 100 and an adjusted total of 1100, a 550 line
                ' gives 550 - 100 * 0.5 = 500.
                Dim SubtotAdap = SubTot - (TotalIntPromoAnt * (SubTot / CalcularTotalFactura))

                ' Continuing the example at 60 percent gives a financed amount of 300. A recargo
                ' of 10 then gives an interest of 30.
                Dim ImporteFinanciado = PorcRefinanciado * SubtotAdap / 100
                Dim Interes = ImporteFinanciado * PagoCtaCte.recargo / 100

                ' The last eligible line takes whatever is left of the payment's interest, so the
                ' line interests add up exactly to vInteresPeso and rounding differences land
                ' there.
                If ContSinServ = Fls.Count Then
                    Interes = TotalIntereses - TotalIntAplicado
                End If

                Fl.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(PagoCtaCte.recargo, 4, MidpointRounding.AwayFromZero))
                Fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(ImporteFinanciado, 4, MidpointRounding.AwayFromZero))
                Fl.interes = Interes

                'Si es una NC me fijo si hay que devolver intereses 
                If Factura.tipo_factura = "NOTA DE CREDITO" Then

                    ' The parameter defaults to "1", which means credit notes hand back the
                    ' interest.
                    If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Todos, "CONTABLE, VENTA") Then
                        ' Rescales the interest as per-unit interest times the line quantity.
                        Dim InteresFinancioUnitarioOri = Fl.interes / Cantidad
                        Dim InteresFinancioCant = InteresFinancioUnitarioOri * Fl.cantidad
                        Fl.interes = InteresFinancioCant
                    Else
                        ' When credit notes keep the interest, both the amount and the stored rate
                        ' are cleared.
                        Fl.interes = 0
                        Fl.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
                    End If

                End If

                ' Adds the value finally stored, after any credit-note change, so the last line's
                ' remainder matches what was actually written.
                TotalIntAplicado += Fl.interes

            Next

#Enable Warning BC42016 ' La conversión de "Decimal" a "Integer" puede provocar pérdida de datos.

        End If

    End Function
    'Function que se llama para actualizar los campos adicionales, intereses y gastos admin de la factura para el crédito
    Public Sub ActualizarAdicionalesInteresesCtaCte()

        ' Clears all live lines first, so lines that are no longer eligible, or an invoice with no
        ' CTA CTE payment, end with zero interest.
        For Each l In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
            l.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
            l.setAdicional(factura_linea.vNombreAdicImporteFinanciado, 0)
            l.interes = 0
        Next

        ' Unlike the single-payment routines, this one adds up every live CTA CTE payment.
        Dim Pagos = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
        Dim ImportePago = 0D
        Dim TotalFactura = Factura.v_TotalFactura
        Dim PorcRefinanciado = 0D
        Dim TotalIntereses = 0D
        Dim TotalIntPromoAnt = Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)

        TotalIntPromoAnt *= -1

        Dim CalcularTotalFactura = TotalFactura + TotalIntPromoAnt

        If CalcularTotalFactura = 0 Then CalcularTotalFactura = 1

        For Each PagoCtaCte In Pagos
            ImportePago += PagoCtaCte.ImportePesos
            ' Recomputed on each pass from the running sum, so the value after the loop covers all
            ' payments.
            If TotalFactura <> 0 Then PorcRefinanciado = ImportePago / TotalFactura * 100
            TotalIntereses += PagoCtaCte.PagoCtaCte.vInteresPeso
        Next

        ' With no payments both sums are zero, and this guard turns the derived rate into 0
        ' instead of a division by zero.
        If ImportePago = 0 Then ImportePago = 1
        ' The rate is derived as total interest over total financed, e.g. 60 of interest on 600
        ' gives 10, rather than read from a payment's recargo.
        Dim PorcientoIntRefinanciado = (TotalIntereses * 100) / ImportePago

        Dim ContSinServ = 0

        Dim IntereseAplicado = 0D
#Disable Warning BC42016 ' La conversión de "Decimal" a "Integer" puede provocar pérdida de datos.
        Dim Fls = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                           (x.producto_id > 0 Or x.producto_stk_id > 0 Or x.orden_id > 0 Or
                                                           x.trabajo_precio_id > 0 Or x.servicio_id > 0) And
                                                           Not x.vEsAnticipoUtilizado And Not x.vEsLineaPromocion)
        For Each Fl In Fls
            ContSinServ += 1

            Dim SubTot = Fl.v_Subtotal
            Dim SubTotClase = 0
            ' SubTotClase is an Integer, and Convert.ToInt32 rounds to the nearest whole number
            ' with ties to even, so 500.5 becomes 500 and 501.5 becomes 502.
            SubTotClase = Convert.ToInt32(SubTot - (TotalIntPromoAnt * (SubTot / CalcularTotalFactura)))

            Dim ImporteFinanciado = PorcRefinanciado * SubTotClase / 100
            Dim Interes = ImporteFinanciado * PorcientoIntRefinanciado / 100
            ' The last line absorbs the remainder, including the loss from the whole-number
            ' subtotals.
            If ContSinServ = Fls.Count Then
                Interes = TotalIntereses - IntereseAplicado
            End If
            Fl.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(PorcientoIntRefinanciado, 4, MidpointRounding.AwayFromZero))
            Fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(ImporteFinanciado, 4, MidpointRounding.AwayFromZero))
            Fl.interes = Interes
            IntereseAplicado += Fl.interes
        Next
#Enable Warning BC42016 ' La conversión de "Decimal" a "Integer" puede provocar pérdida de datos.

    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK, and in that case it replaces the invoice's
    ''' payment list.
    ''' </summary>
    Friend Function AbrirCargarPagos(Optional seEstaModifPagos As Boolean = False) As Boolean

        Dim frmMd = loadMForm(New FrmPagos(New List(Of Integer), Factura, seEstaModifPagos))
        frmMd.MdiParent = Nothing

        If frmMd.GetType Is GetType(FrmPagos) Then

            Dim FrmP = CType(frmMd, FrmPagos)

            ' For a pre-invoice the conciliation flag comes from the payment forms. Any "SI" wins
            ' over any "NO", and with neither it is set to Nothing.
            If Factura.v_isPreFactura Then
                If Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    FrmP.Conciliado = True
                ElseIf Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    FrmP.Conciliado = False
                Else
                    FrmP.Conciliado = Nothing
                End If
            Else
                FrmP.Conciliado = Factura.conciliado
            End If

            ' A sale is passed to the form as voucher type "FACTURA", the same mapping
            ' CargarVuelto uses.
            If Factura.tipo_factura = "VENTA" Then
                FrmP.ComprobanteFormaPago = "FACTURA"
            Else
                FrmP.ComprobanteFormaPago = Factura.tipo_factura
            End If

            ' Only the local reference is cleared, and frmMd is still the form shown next.
            FrmP = Nothing

        End If

        If frmMd.ShowDialog = DialogResult.OK Then
            ' The form is expected to leave a List(Of pago) in Tag, and CType throws if it holds
            ' another type.
            Factura.lst_Pago = CType(frmMd.Tag, List(Of pago))
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' When a line is given, every value is divided by cantAnt, so cantAnt must be non-zero. For
    ''' example, with cantAnt 4 and a current quantity of 1, a bonus of 40 becomes 10.
    ''' </summary>
    Public Function ActualizarAdicionales(Optional fl As factura_linea = Nothing, Optional cantAnt As Decimal = 0D)

        If fl IsNot Nothing Then

            'Cargo el bonificacion que luego se utilizara al calcular el v_PrecioUniFinanciado
            Dim BonifUniCant = fl.bonificacion / cantAnt * fl.cantidad

            fl.bonificacion = BonifUniCant

            fl.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0)

            Dim ImporteFinanciadoUnitario = fl.vAdicImporteFinanciado / cantAnt
            Dim ImporteFinanCant = ImporteFinanciadoUnitario * fl.cantidad
            fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, ImporteFinanCant)

            'Si es una NC me fijo si hay que devolver intereses 
            If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Todos, "CONTABLE, VENTA") Then
                Dim InteresesUnitarios = fl.interes / cantAnt
                Dim InteresesCant = InteresesUnitarios * fl.cantidad
                fl.interes = InteresesCant
            Else
                fl.interes = 0
                fl.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
            End If

        Else

            ' Without a line, it recomputes only when the single CTA CTE payment does not cover
            ' the whole invoice total.
            Dim Pagos = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
            Dim PagoCtaCte As New pago
            If Pagos.Count = 1 Then

                PagoCtaCte = Pagos.First

                Dim ImportePago = PagoCtaCte.ImportePesos
                If ImportePago <> Factura.v_TotalFactura Then
                    Dim TotalFactura = Factura.v_TotalFactura
                    Dim PorcRefinanciado = 0D
                    If TotalFactura <> 0 Then PorcRefinanciado = ImportePago / TotalFactura * 100
                    Dim TotalIntereses = PagoCtaCte.PagoCtaCte.vInteresPeso

                    ' Calculo los intereses de las promociones/anticipo, para calcular un nuevo total de factura
                    Dim TotalIntPromoAnt = Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)

                    TotalIntPromoAnt *= -1

                    Dim CalcularTotalFactura = TotalFactura + TotalIntPromoAnt

                    Dim ContSinServ = 0

                    Dim TotalIntAplicado = 0D

                    'Calculo las líneas que tiene productos (no servicios)
                    Dim fls = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                           (x.producto_id > 0 Or x.producto_stk_id > 0 Or x.orden_id > 0 Or
                                                           x.trabajo_precio_id > 0 Or x.servicio_id > 0) And
                                                           Not x.vEsAnticipoUtilizado And Not x.vEsLineaPromocion)

                    ' fl reuses the parameter variable, which is Nothing in this branch.
                    For Each fl In fls
                        'Para el cálculo de intereses cta cte de las NC que vienen influenciadas por
                        '1) Los intereses originales
                        '2) Los intereses del pago de cta cte original

                        'Veo cuál es la cantidad remanente
                        ContSinServ += 1
                        ' The base quantity is cantAnt. When cantAnt is 0, it is the remaining
                        ' quantity of the matching line in FacturaDeNC, found through fl.Equals.
                        Dim cantLinea = cantAnt
                        If cantLinea = 0 Then
                            cantLinea = FacturaDeNC.lst_FacturaLinea.Find(Function(x) fl.Equals(x)).v_CantidadRemanente
                        End If

                        fl.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0)

                        Dim SubTot = fl.v_Subtotal
                        Dim SubTotClase = SubTot - (TotalIntPromoAnt * (SubTot / CalcularTotalFactura))

                        Dim ImporteFinanciado = PorcRefinanciado * SubTotClase / 100
                        Dim Interes = ImporteFinanciado * PagoCtaCte.recargo / 100

                        ' The last eligible line takes the remainder of the payment's interest.
                        If ContSinServ = fls.Count Then
                            Interes = TotalIntereses - TotalIntAplicado
                        End If

                        fl.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(PagoCtaCte.recargo, 4, MidpointRounding.AwayFromZero))
                        fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(ImporteFinanciado, 4, MidpointRounding.AwayFromZero))

                        'Si es una NC me fijo si hay que devolver intereses 
                        If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Todos, "CONTABLE, VENTA") Then
                            ' Rescales the line's stored interest from cantLinea to the current
                            ' quantity, e.g. 30 over 3 remaining units with 1 credited gives 10.
                            Dim InteresFinancioUnitarioOri = fl.interes / cantLinea
                            Dim InteresFinancioCant = InteresFinancioUnitarioOri * fl.cantidad
                            fl.interes = InteresFinancioCant
                        Else
                            fl.interes = 0
                            fl.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
                        End If
                        TotalIntAplicado += fl.interes

                    Next

                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Applies only to sales and debit notes. It returns True only when a new change row is added.
    ''' The Contains check uses default string equality, so unlike the = comparisons it is
    ''' case-sensitive.
    ''' </summary>
    Friend Function CargarVuelto() As Boolean

        If {"VENTA", "NOTA DE DEBITO"}.Contains(Factura.tipo_factura) Then
            'Si el total de pagos es mayor al total de facturas quiere decir que hay un vuelto
            Dim DifFacPag = Factura.vTotalPagos - Factura.v_TotalFactura
            If DifFacPag > 0 Then
                'Elimino el vuelto anterior
                Factura.lst_Pago.RemoveAll(Function(x) x.vuelto)
                ' Recomputed after old change rows are removed, because their negative amounts had
                ' lowered the payment total. For example, a total of 1000 with 1200 paid and an
                ' old change row of -150 first shows 50, then 200.
                DifFacPag = Factura.vTotalPagos - Factura.v_TotalFactura
                If DifFacPag > 0 Then

                    Dim Vuelto As New pago
                    ' Change is stored as a negative payment, so the payments net to the invoice
                    ' total.
                    Vuelto.importe = DifFacPag * -1
                    Vuelto.vuelto = True
                    Dim forma_pago_tipo As String
                    forma_pago_tipo = Factura.tipo_factura.ToUpper
                    If Factura.tipo_factura = "VENTA" Then forma_pago_tipo = "FACTURA"
                    ' Looks for a cash-moving payment form of the matching voucher type whose card
                    ' type is "CONSUMIDOR".
                    Vuelto.Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = forma_pago_tipo AndAlso
                                                                                     x.mov_caja_efectivo = True AndAlso
                                                                                     x.Tarjeta.tipo = "CONSUMIDOR")
                    ' Throws before anything is added when no payment form was found, so no change
                    ' row without a payment form is added.
                    If Vuelto.Forma_pago.id = 0 Then Throw New Exception($"No se encontró una forma de pago EFECTIVO ($) para {Factura.tipo_factura} CLIENTE.")
                    Vuelto.forma_pago_id = Vuelto.Forma_pago.id
                    Vuelto.Factura = Factura
                    Factura.lst_Pago.Add(Vuelto)

                    Return True

                End If
            End If
        End If

        Return False

    End Function

    Friend Sub AsignarDepositoALineasNC()

        ' Checks the class's own tipoFactura, not Factura.tipo_factura, and gives every line,
        ' including deleted ones, the current deposit.
        If Me.tipoFactura = "NOTA DE CREDITO" Then
            For Each fl In Factura.lst_FacturaLinea
                fl.v_deposito_id = Me.Deposito.id
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each {tag} in textoOrigen becomes a prompt. Underscores are shown as spaces, and text after
    ''' "\" is passed as the field name. Each answer replaces the whole "{tag}", so "Mesa
    ''' {Nro_mesa\mesa}" answered with 5 becomes "Mesa 5". Cancelling returns False and keeps the
    ''' replacements already made.
    ''' </summary>
    Public Function TipoComandaValida(ByRef textoOrigen As String) As Boolean

        Dim ListadoParsed As New List(Of String)

        If textoOrigen.Contains("{") Then

            ' The piece before the first brace, and any piece without a closing brace, has no "}"
            ' and is skipped.
            Dim tokens = textoOrigen.Split("{"c)

            For Each tok In tokens

                If tok.Contains("}") Then

                    Dim tag = tok.Substring(0, tok.IndexOf("}"))
                    Dim texto = tag.Replace("_", " ")
                    Dim campo = ""

                    If texto.Contains("\") Then 'El \ chica define el nombre del campo tipo_comanda_pers
                        campo = texto.Substring(texto.IndexOf("\") + 1)
                        texto = texto.Substring(0, texto.IndexOf("\"))
                    End If

                    ListadoParsed.Add(texto)

                    Using frmMex As New FrmIngresar($"Indique el siguiente dato:", texto, campo, "S"c, 0D, True, True)
                        AplicarEstilo(frmMex, ClsVariablesSesion.Instancia)

                        If frmMex.ShowDialog = DialogResult.OK Then
                            textoOrigen = textoOrigen.Replace("{" + tag + "}", frmMex.Tag)
                        Else
                            Return False
                        End If
                    End Using

                End If

            Next

        End If

        Return True

    End Function

    Friend Sub ImprimirComanda(Fac As factura)

        If String.IsNullOrWhiteSpace(Fac.ticket_proforma) Then
            MessageBox.Show($"El comprobante {Fac.v_PrefijoTipoNro} no tiene una comanda para imprimir.")
            Exit Sub
        End If

        ' The parameter defaults to "1", which opens a preview. Otherwise the comanda is sent
        ' straight to the saved printer.
        Dim mostrarPreview As Boolean = "1" = parametro.GetValor("PREVISUALIZAR IMPRESION COMANDA", "1", "1=Abre el preview de cómo se imprimirá la comanda; el usuario debe presionar el botón Imprimir. 0=No se previsualiza, se envía directo a imprimir.", ClsEnumerados.Acceso.Todos, "VENTA,REPORTES")
        Dim rep As New rptComanda
        rep.CargarDatos(Fac)

        If mostrarPreview Then
            Dim frm As New modReportes.FrmConsultaReports
            frm.ReportViewer1.Report = rep
            frm.ReportViewer1.RefreshReport()
            frm.Show()
        Else
            ' When no comanda printer is saved yet, the user is asked for one before printing.
            If String.IsNullOrWhiteSpace(My.Settings.ImpresoraComanda) Then ConfigurarImpresoraDefectoComandas()
            Dim Copias As Integer = 1
            ' The copy count comes from the comanda type characteristic's recordatorio when one is
            ' set, and is otherwise 1.
            If Fac.vCaracteristicaTipoComanda.id > 0 Then
                Copias = Fac.vCaracteristicaTipoComanda.recordatorio
            End If
            ' A printing failure shows a message and is not passed on to the caller.
            Try
                ClsReportes.ImprimirDirecto(rep, My.Settings.ImpresoraComanda, Copias)
            Catch ex As Exception
                MessageBox.Show("No se pudo realizar la impresión de la comanda.", "Atención", MessageBoxButtons.OK)
            End Try
        End If

    End Sub

    Public Sub ConfigurarImpresoraDefectoComandas()

        ' Starts from the current setting and saves the choice, so later direct prints reuse it.
        My.Settings.ImpresoraComanda = ConfigurarImpresora(My.Settings.ImpresoraComanda)
        My.Settings.Save()

    End Sub

    Friend Sub VerFacturasTurno(formSender As Form)

        ' Opens the invoice list for the session's cash operation, in the sender's MDI parent and
        ' window state.
        Dim frmMDI = loadMForm(New FrmAdmFacturasVta(ClsVariablesSesion.Instancia.CajaOperacion))
        frmMDI.MdiParent = formSender.MdiParent
        frmMDI.WindowState = formSender.WindowState
        frmMDI.Show()

    End Sub
    Friend Sub ImprimirUltimaComanda()
        ' An id of 0 means no last invoice was found.
        Dim giFac = getUltimaFactura()
        If giFac.id = 0 Then
            MessageBox.Show("No se encontró el comprobante.")
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(giFac.ticket_proforma) Then
            MessageBox.Show($"El comprobante {giFac.v_PrefijoTipoNro} no tiene una comanda para imprimir.")
            Exit Sub
        End If
        ' The default button is No, so reprinting needs an explicit Yes.
        Dim frc As New FrmConfirmar($"¿Desea reimprimir la comanda del úlitmo comprobante?", $"Comanda de {giFac.vTipoComandaAdic} Nro {giFac.ticket_proforma}{vbCrLf}{giFac.v_PrefijoTipoNro} {giFac.vEntidadApeYNom} Importe: {String.Format("{0:c}", giFac.v_TotalFactura)}", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
        If frc.ShowDialog() = DialogResult.Yes Then
            ImprimirComanda(giFac)
        End If
    End Sub

End Class
