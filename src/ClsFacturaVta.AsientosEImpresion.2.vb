' Rebuilds and reverses the journal entries of a sales invoice, and prints the invoice. ReAsiento
' deletes the entries of the invoice's process and regenerates them once per distinct currency
' through ClsVentaContable. RevertirCuotasDebitadas records a new process, takes a counterpart
' account from the entries of the original process, and passes both to RevertirCuentaDebitada,
' which posts one credit line per installment and one balancing debit. Printing picks a layout
' from a branch parameter. The A4 page handler draws the invoice twice on one sheet. Option
' Compare Text makes the Select Case string matches case-insensitive.
Option Compare Text

Imports modEntities
Imports modRecursos.Recursos
Imports modReportes
Imports System.Text.RegularExpressions

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Deletes every journal entry of the invoice's process and then posts the entries again, so
    ''' the invoice's current payments are reflected.
    ''' </summary>
    Public Sub ReAsiento()

        Try
            ' Each cheque movement's link is zeroed and saved before its entry is deleted, so no
            ' movement keeps pointing at a removed entry.
            For Each Libro As libro_diario In Me.Factura.Proceso.lst_libro_diario
                Libro.ChequeMovimiento.libro_diario_id = 0
                Libro.ChequeMovimiento.Update(Me.getConn, Me.gettrn)
                Libro.Delete(Me.getConn, Me.gettrn)
            Next

            ' Currency 1 is always totalised. The currency of each payment is added after it.
            Dim lstmonedasATotalizar As New List(Of moneda) From {New moneda(1)}
            lstmonedasATotalizar.AddRange(Factura.lst_Pago.Select(Function(x) x.Forma_pago.Moneda))
            ' Removes duplicates by id and keeps the first object. Example: currencies [1, 1, 2,
            ' 2] from the payments become [1, 2].
            lstmonedasATotalizar = lstmonedasATotalizar.GroupBy(Function(mo) mo.id, Function(id, a) New With {.id = id, .Group = a}).Select(Function(a) a.Group.First).ToList

            For Each moneda In lstmonedasATotalizar
                ' One accounting pass per distinct currency.
                ClsVentaContable.VentaContable(Me.Factura, moneda, ClsVariablesSesion.Instancia, Nothing)
            Next
        Catch ex As Exception
            ' Only the message is carried to the caller; the inner exception is not attached.
            Throw New Exception(ex.Message)
        End Try
    End Sub

#Region "Revertir"

    ''' <summary>
    ''' Reverses debited installments. The process is inserted first because every new line needs
    ''' its id.
    ''' </summary>
    Public Sub RevertirCuotasDebitadas(lstLibroDiarioARevertir As List(Of libro_diario))
        Dim proc As proceso = New modEntities.proceso("LIQUIDACION BANCARIA", "", Date.MinValue, "") With {.fechahora = ClsVariablesSesion.Instancia.FechaHoy}
        ' Counts distinct installments. Example: entries for cuotas 1, 1 and 2 give "Revertir 2
        ' …".
        proc.observacion = $"Revertir {lstLibroDiarioARevertir.GroupBy(Function(x) x.cuota).Count} Liquidación Bancaria Fact. Nro {Me.Factura.vNroComprobante}. " &
            "Procesado: " & FechaHora.ToString
        proc.InsertConFecha(Me.getConn, Me.gettrn)

        Dim lst = New List(Of libro_diario) From {}
        ' Loads all entries of the process of the last entry passed in. An empty list makes Last
        ' throw.
        lst = libro_diario.FillListByProceso(lstLibroDiarioARevertir.Last.proceso_id, ClsVariablesSesion.Instancia.getConn)

        If lst IsNot Nothing AndAlso lst.Any Then
            ' The counterpart account comes from the line whose entidad_id is 10000. If no such
            ' line exists, Find returns Nothing and reading cuenta_id throws.
            Dim cuenta_id = lst.Find(Function(x) x.entidad_id = 10000).cuenta_id

            RevertirCuentaDebitada(lstLibroDiarioARevertir, proc, Me.Factura.Entidad, cuenta_id)
        Else
            ' A missing or empty result aborts, and no reversal lines are built.
            Throw New Exception("No se encontraron archivos a procesar.")
        End If
    End Sub

    ''' <summary>
    ''' Builds a balanced entry. There is one credit per installment and one debit for the sum of
    ''' all of them.
    ''' </summary>
    Private Sub RevertirCuentaDebitada(lstDiario As List(Of libro_diario), Proc As proceso,
                             Entidad As entidad, cuenta_id As Integer)
        Dim lst As List(Of libro_diario) = New List(Of libro_diario)

        Dim diario As New libro_diario

        ' Each group yields a credit line with the summed v_Importe. Account, due date, voucher
        ' and installment data are copied from the group's first entry.
        For Each cuota In lstDiario.GroupBy(Function(x) x.cuota).ToList
            diario = New libro_diario
            With diario
                .proceso_id = Proc.id
                .cuenta_id = cuota.First.cuenta_id
                .debe = 0
                .haber = cuota.Sum(Function(x) x.v_Importe)
                .entidad_id = Entidad.id
                .vencimiento = cuota.First.vencimiento
                ' Every line uses the first currency in the enumerated list.
                .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .conciliado = True
                .comprobante = cuota.First.comprobante
                .cuota = cuota.First.cuota
                .cuotas = cuota.First.cuotas
            End With
            lst.Add(diario)
        Next

        ' Balancing debit line. Example: cuota 1 with 100 and 50 and cuota 2 with 80 give credits
        ' of 150 and 80 and a debit of 230.
        diario = New libro_diario
        With diario
            .proceso_id = Proc.id
            .cuenta_id = cuenta_id
            .debe = lstDiario.Sum(Function(x) x.v_Importe)
            .haber = 0
            ' The debit is charged to the branch's own entity and falls due at the current session
            ' time.
            .entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
            .vencimiento = ClsVariablesSesion.Instancia.FechaHora
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lst.Add(diario)

        ' Posts all lines together using the session connection and transaction.
        libro_diario.AsientoContable(lst, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

    End Sub

#End Region

#Region "IMPRIMIR"


    ''' <summary>
    ''' Draws one sheet. HasMorePages is never set, so printing stops after this page.
    ''' </summary>
    Private Sub DocImprimirEnBlanco_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles DocImprimirEnBlanco.PrintPage
        ArmarImpresionA4(sender, e)
    End Sub

    ''' <summary>
    ''' The paper type is read per branch and defaults to "EN BLANCO". A value that matches no Case
    ''' prints nothing.
    ''' </summary>
    Public Sub ImprimirFacturaNoConciliada()
        Dim TipoImpresion As String = parametro.GetValor("TIPO PAPEL NO CONCILIADO", "EN BLANCO",
              "Especifica el tipo de papel que se usa en las impresiones no conciliadas.", ClsVariablesSesion.Instancia.Sucursal.id)
        Select Case TipoImpresion
            Case "TICKET"
                ' The ticket layout goes to the default printer.
                ArmarImpresionTicket(ImpresoraDefault.PrinterName)
            Case "PRE IMPRESO"
                ArmarImpresion(True)
            Case "EN BLANCO"
                ArmarImpresion(False)
        End Select
    End Sub

    ''' <summary>
    ''' Pre-printed paper is handled by ClsCrearPreImpreso. Otherwise the report is shown in a modal
    ''' viewer.
    ''' </summary>
    Private Sub ArmarImpresion(ByVal preImpreso As Boolean)
        If preImpreso Then
            Dim ClsReporte As New ClsCrearPreImpreso(ClsVariablesSesion.Instancia)
            ClsReporte.ImprimirFactura(Me.Factura)
        Else
            'esta no hay que borrar en caso de que la imprima manual
            Dim Frmconsulta As New FrmConsultaReports

            Dim rpt As New rptFacturaNoConciliada
            rpt.CargarDatos(ClsVariablesSesion.Instancia, Me.Factura)
            Frmconsulta.ReportViewer1.Report = rpt
            Frmconsulta.ReportViewer1.RefreshReport()
            ' Blocks until the viewer is closed.
            Frmconsulta.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Defaults to "PRE IMPRESO". "MANUAL" and unknown values do nothing.
    ''' </summary>
    Public Sub ImprimirFacturaConciliada()
        Dim TipoImpresion As String = parametro.GetValor("TIPO PAPEL CONCILIADO", "PRE IMPRESO",
           "Especifica el tipo de papel que se usa en las impresiones conciliadas.", ClsVariablesSesion.Instancia.Sucursal.id)
        Select Case TipoImpresion
            Case "PRE IMPRESO"
                ArmarImpresion(True)
            Case "EN BLANCO"
                ArmarImpresion(False)
            Case "MANUAL"
        End Select
    End Sub

    ''' <summary>
    ''' Positions are in millimetres. Every x subtracts Ocultar, and every y subtracts vY.
    ''' </summary>
    Private Sub ArmarImpresionA4(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim obs = ""
        ' Moves the whole layout 27 mm to the left.
        Dim Ocultar As Single = 27

        Dim vY As Single = 0
        Dim ft As New Font("Courier New", 11)
        Dim ft8 As New Font("Courier New", 8)
        Dim ft9 As New Font("Courier New", 9)
        Dim ft12 As New Font("Courier New", 12)
        Dim ft12b As New Font("Courier New", 12, FontStyle.Bold)
        e.Graphics.PageUnit = GraphicsUnit.Millimeter
        ' The document number is prefixed only when it is positive.
        If Factura.Entidad.nro_documento > 0 Then obs = Factura.Entidad.nro_documento & " - "
        Try
        Dim a As Short = 1
        ' Two passes draw two copies on the same page.
        While a <= 2
            With e.Graphics
                .DrawString(CDate(Factura.fecha.Date), ft, Brushes.Black, 180 - Ocultar, 11 - vY)
                .DrawString(Factura.nro_factura, ft12, Brushes.Black, 65 - Ocultar, 13 - vY)

                .DrawString(obs & Factura.Entidad.AyN, ft, Brushes.Black, 65 - Ocultar, 34 - vY)
                .DrawString(Factura.Entidad.domicilio & " " & Factura.Entidad.v_telefonos, ft, Brushes.Black, 65 - Ocultar, 41 - vY)

                If Factura.tipo = "NC" Then
                    .DrawString("NOTA DE CREDITO", ft, Brushes.Black, 44 - Ocultar, 49 - vY)
                Else
                    .DrawString("DESCRIPCION DE COMPRA", ft, Brushes.Black, 44 - Ocultar, 49 - vY)
                End If
                ' i is the row offset in mm. It grows by 4 before each item, so the first item
                ' sits at 58 + 8 = 66 mm.
                Dim i As UInt16 = 4
                Dim Total As Decimal = 0

                .DrawString("Artículo", ft, Brushes.Black, 42 - Ocultar, 58 - vY)
                .DrawString("Cant.", ft, Brushes.Black, 72 - Ocultar, 58 - vY)
                .DrawString("Descripción", ft, Brushes.Black, 90 - Ocultar, 58 - vY)
                .DrawString("Precio", ft, Brushes.Black, 170 - Ocultar, 58 - vY)
                .DrawString("Importe", ft, Brushes.Black, 198 - Ocultar, 58 - vY)
                For Each Articulo In Factura.lst_FacturaLinea
                    i += 4
                    .DrawString(Articulo.cod_bar, ft9, Brushes.Black, 42 - Ocultar, 58 - vY + i)
                    .DrawString(Articulo.cantidad, ft9, Brushes.Black, 75 - Ocultar, 58 - vY + i)
                    Dim txt As String = Articulo.descripcion
                    ' Text longer than 39 characters is cut to 38. A 39-character description is
                    ' printed whole.
                    If txt.Length > 39 Then txt = txt.Substring(0, 38)
                    .DrawString(txt, ft9, Brushes.Black, 90 - Ocultar, 58 - vY + i)
                    ' The {0:c} format uses the current culture's currency symbol.
                    .DrawString(String.Format("{0:c}", Articulo.precio), ft9, Brushes.Black, 170 - Ocultar, 58 - vY + i)
                    .DrawString(String.Format("{0:c}", Articulo.v_Subtotal), ft9, Brushes.Black, 198 - Ocultar, 58 - vY + i)
                    ' The printed total is the sum of line subtotals.
                    Total += Articulo.v_Subtotal
                Next

                ' The total is drawn at a fixed height, whatever the number of items.
                .DrawString(String.Format("{0:c}", Total), ft12b, Brushes.Black, 200 - Ocultar, 121 - vY)
                .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, ft9, Brushes.Black, 38 - Ocultar, 117 - vY + i)
                Dim Tarjetas = ""
                ' Card and cheque payments are listed in forma_pago_id order. Each one advances i,
                ' even when it has neither a card nor a cheque.
                For Each LPagoTarjeta In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo <> "EFECTIVO" And p.Forma_pago.tipo <> "CTA CTE") _
                                                        .OrderBy(Function(p) p.forma_pago_id).ToList
                    i += 4
                    If LPagoTarjeta.PagoTarjeta.id > 0 Then
                        ' The "Tjetas:" label appears only before the first card line, because
                        ' Tarjetas is still empty then.
                        If Tarjetas = "" Then .DrawString("Tjetas: ", ft8, Brushes.Black, 37 - Ocultar, 121 - vY + i)
                        Tarjetas = "$" & LPagoTarjeta.PagoTarjeta.importe.ToString & " " & LPagoTarjeta.PagoTarjeta.Tarjeta_Cobro.Tarjeta.nombre & " Lt:" & LPagoTarjeta.PagoTarjeta.Lote_.nro_lote & " Cp:" & LPagoTarjeta.PagoTarjeta.cupon
                        .DrawString(Tarjetas, ft8, Brushes.Black, 49 - Ocultar, 121 - vY + i)
                    ElseIf LPagoTarjeta.ChequeMovimiento.id > 0 Then
                        Dim CHQs = LPagoTarjeta.ChequeMovimiento.Cheque.vDetalle
                        .DrawString(CHQs, ft8, Brushes.Black, 37 - Ocultar, 121 - vY + i)
                    End If
                Next
                If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                    ' i restarts at 8, so "Entrega" sits at 129 mm. Cuotas follow every 4 mm in
                    ' the right-hand column, clear of the card lines on the left.
                    i = 8
                    ' "Entrega" is the sum in pesos of every payment that is not on account.
                    .DrawString("Entrega: " & String.Format("{0:c}", Factura.lst_Pago.FindAll(Function(p) p.Forma_pago.tipo <> "CTA CTE").Sum(Function(p) p.ImportePesos)), ft8, Brushes.Black, 195 - Ocultar, 121 - vY + i)
                    For Each LPagoCtacte In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo = "CTA CTE").ToList
                        i += 4
                        .DrawString("Cuotas (" & LPagoCtacte.PagoCtaCte.cuotas & "): " & String.Format("{0:c}", LPagoCtacte.v_importe_cuota), ft8, Brushes.Black, 195 - Ocultar, 121 - vY + i)
                    Next
                End If
            End With
            ' The next copy is drawn 155 mm lower, because y is computed as N - vY.
            vY -= 155
            a += 1
        End While
        Finally
            ' The fonts are disposed even if drawing throws.
            ft.Dispose()
            ft8.Dispose()
            ft9.Dispose()
            ft12.Dispose()
            ft12b.Dispose()
        End Try
    End Sub
#End Region

End Class
