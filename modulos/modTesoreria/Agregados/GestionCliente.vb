' Los recibos de un cliente: búsqueda, alta, anulación, eliminación, cambios de encabezado, conciliación e impresión.
Imports modEntities
Imports modFunciones
Imports modReportes

Partial Public Class ClsCobranzas

    ''' <summary>
    ''' Created lazily: reading Cliente never returns Nothing. An unset client reads as a new, empty
    ''' cliente.
    ''' </summary>
    Private _Cliente As cliente
    Public Property Cliente As cliente
        Get
            If _Cliente Is Nothing Then _Cliente = New cliente
            Return _Cliente
        End Get
        Set(value As cliente)
            _Cliente = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy rule as Cliente. FrmCobranzas sets it to Nothing after a failed save, so the next
    ''' read starts a new, empty recibo.
    ''' </summary>
    Private _Recibo As recibo
    Public Property Recibo As recibo
        Get
            If _Recibo Is Nothing Then _Recibo = New recibo
            Return _Recibo
        End Get
        Set(value As recibo)
            _Recibo = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by BuscarRecibos. Before the first search it reads as an empty list.
    ''' </summary>
    Private _lstRecibos As List(Of recibo)
    Public Property lstRecibos As List(Of recibo)
        Get
            If _lstRecibos Is Nothing Then _lstRecibos = New List(Of recibo)
            Return _lstRecibos
        End Get
        Set(value As List(Of recibo))
            _lstRecibos = value
        End Set
    End Property

    ''' <summary>Los recibos del cliente entre las fechas (días completos), de la sucursal dada (0: todas).</summary>
    Public Sub BuscarRecibos(desde As Date, hasta As Date, sucursalId As Integer)
        ' The range is half-open over whole days. Example: desde 3/5 and hasta 3/5 give fechahora
        ' >= 3/5 00:00 and < 3/6 00:00, so every time on the last day is included.
        Dim where = "cliente_id = @p0 AND fechahora >= @p1 AND fechahora < @p2"
        If sucursalId > 0 Then where &= " AND sucursal_id = @p3"
        ' sucursalId is always passed as the fourth value, but the filter uses it only when @p3
        ' was added above.
        lstRecibos = TablaDB.ClsEntidadAbstract.FillListWhere(Of recibo)(getConn, where & " ORDER BY fechahora, id", Cliente.id, desde.Date, hasta.Date.AddDays(1), sucursalId)
    End Sub

    ''' <summary>El siguiente número de recibo de la sucursal y su conciliación.</summary>
    Public Function ProximoNroRecibo(sucursalId As Integer, conciliado As Boolean) As Integer
        ' Numbering is separate for each sucursal and each conciliado value. The result is the
        ' highest existing number plus one, or 1 when there is none. Example: a last conciliated
        ' receipt of 120 gives 121.
        Dim lst = TablaDB.ClsEntidadAbstract.FillListWhere(Of recibo)(getConn, "sucursal_id = @p0 AND conciliado = @p1 ORDER BY nro_recibo DESC LIMIT 1", sucursalId, conciliado)
        Return If(lst.Count = 0, 0, lst(0).nro_recibo) + 1
    End Function

    ''' <summary>Si otro recibo de la sucursal y conciliación del recibo ya tiene el número dado.</summary>
    Private Function NroReciboRepetido(nro As Integer) As Boolean
        ' Excluding Recibo.id keeps the receipt from clashing with its own stored number. The
        ' sucursal and conciliado values come from Recibo, so callers must set them first.
        Return TablaDB.ClsEntidadAbstract.FillListWhere(Of recibo)(getConn, "nro_recibo = @p0 AND sucursal_id = @p1 AND conciliado = @p2 AND id <> @p3",
                                                                   nro, Recibo.sucursal_id, Recibo.conciliado, Recibo.id).Count > 0
    End Function

    ''' <summary>
    ''' Guarda el recibo nuevo con sus líneas y pagos, en la transacción en curso. Su asiento: cada pago al debe
    ''' de la cuenta de su forma de pago y el total al haber de la cuenta corriente del cliente.
    ''' </summary>
    Public Sub PersistirRecibo(cuentaCtaCteId As Integer)
        ' Must run inside a transaction opened with IniciarTrn; the caller commits or rolls back.
        With Recibo
            ' A number of 0 means none has been assigned yet, so the next free number for the
            ' receipt's sucursal and conciliado value is taken.
            If .nro_recibo = 0 Then .nro_recibo = ProximoNroRecibo(.sucursal_id, .conciliado)
            Dim pr As New proceso("RECIBO", CStr(.nro_recibo), .fechahora, .observaciones)
            pr.Insert(getConn, gettrn)
            ' The proceso is inserted first so its id ties together the receipt, its pagos and
            ' every asiento line. Cancellation, deletion, date change and conciliation all find
            ' the asiento through this proceso_id.
            .proceso_id = pr.id
            .Insert(getConn, gettrn)
            For Each l In .lst_ReciboLinea
                ' The receipt's id exists only after its Insert, which is why lines and pagos are
                ' saved after it.
                l.recibo_id = .id
                l.Insert(getConn, gettrn)
            Next
            Dim lstLd As New List(Of libro_diario)
            For Each p In .lst_Pago
                p.recibo_id = .id
                p.proceso_id = pr.id
                p.Insert(getConn, gettrn)
                ' Each pago becomes a debit to its forma de pago's account, in that form's
                ' currency, with entity 0.
                lstLd.Add(New libro_diario(p.Forma_pago.cuenta_id, p.importe, 0, .conciliado, .fechahora, pr.id, 0, p.Forma_pago.moneda_id, .sucursal_id, True, CStr(.nro_recibo)))
            Next
            ' One credit to the client's current account for the sum of all pagos, in pesos, with
            ' the client as entity. Example: pagos of 1000 and 500 give debits of 1000 and 500 and
            ' one credit of 1500.
            lstLd.Add(New libro_diario(cuentaCtaCteId, 0, .lst_Pago.Sum(Function(p) p.importe), .conciliado, .fechahora, pr.id, .cliente_id, ClsEnumerados.tipoMonedaEnum.Pesos, .sucursal_id, True, CStr(.nro_recibo)))
            libro_diario.AsientoContable(lstLd, getConn, gettrn)
        End With
    End Sub

    ''' <summary>Anula el recibo en la transacción en curso: un proceso de anulación con el asiento inverso. Falla si ya está anulado.</summary>
    Public Sub AnularReciboControles()
        ' Runs in the caller's transaction; throwing lets the caller roll back.
        If Recibo.id = 0 Then Throw New Exception("No hay un recibo elegido.")
        Recibo.Refresh()
        ' anulado holds the id of the cancellation proceso, so any value above 0 means the receipt
        ' is already cancelled.
        If Recibo.anulado > 0 Then Throw New Exception("El recibo nro " & Recibo.nro_recibo & " ya está anulado.")
        Dim pr As New proceso("ANULACION RECIBO", CStr(Recibo.nro_recibo), FechaHora, descripcionLog)
        pr.Insert(getConn, gettrn)
        Dim lstLd As New List(Of libro_diario)
        For Each ld In libro_diario.FillListByProceso(Recibo.proceso_id, getConn)
            ' Debe and haber are swapped: a line with debe 1000 becomes haber 1000. Account,
            ' entity, currency, conciliation and comprobante are kept, but the line is dated now
            ' and tied to the cancellation proceso.
            lstLd.Add(New libro_diario(ld.cuenta_id, ld.haber, ld.debe, ld.conciliado, FechaHora, pr.id, ld.entidad_id, ld.moneda_id, ld.sucursal_id, ld.reg_real, ld.comprobante))
        Next
        libro_diario.AsientoContable(lstLd, getConn, gettrn)
        ' Storing the cancellation proceso id lets EliminarRecibo find the reverse entry later.
        Recibo.anulado = pr.id
        Recibo.Update(getConn, gettrn)
    End Sub

    ''' <summary>Borra el recibo, sus líneas, pagos, características y asiento, en la transacción en curso.</summary>
    Public Sub EliminarRecibo()
        ' Runs in the caller's transaction.
        If Recibo.id = 0 Then Throw New Exception("No hay un recibo elegido.")
        ' Un recibo anulado también tiene el asiento inverso de su anulación (su proceso queda en anulado).
        For Each ld In libro_diario.FillListByProceso(Recibo.proceso_id, getConn).Concat(If(Recibo.anulado > 0, libro_diario.FillListByProceso(Recibo.anulado, getConn), New List(Of libro_diario)))
            ld.Delete(getConn, gettrn)
        Next
        ' After the asiento lines, the receipt's pagos, lines and caracteristicas are removed
        ' before the recibo row itself.
        For Each p In Recibo.lst_Pago
            p.Delete(getConn, gettrn)
        Next
        For Each l In Recibo.lst_ReciboLinea
            l.Delete(getConn, gettrn)
        Next
        For Each rc In Recibo.lst_ReciboCaracteristica
            rc.Delete(getConn, gettrn)
        Next
        Recibo.Delete(getConn, gettrn)
        ' The log is written after the delete, from values still held in memory: id, number and
        ' client name.
        Dim lg As New log("ELIMINACION RECIBO", "recibo", Recibo.id, "Recibo nro " & Recibo.nro_recibo & " - Cliente " & Cliente.AyNCliente)
        lg.Insert(getConn, gettrn)
    End Sub

    ''' <summary>Guarda el encabezado del recibo (cobrador, fecha, número) en la transacción en curso.</summary>
    Public Sub PersistirEncabezadoRecibo()
        ' Writes only the recibo row. Asiento lines that repeat its date, number or conciliation
        ' are updated separately by the callers that change those.
        Recibo.Update(getConn, gettrn)
    End Sub

    ''' <summary>Pide el número nuevo del recibo; lo guarda si no lo usa otro recibo.</summary>
    Public Function ModificarNroRecibo() As Boolean
        ' Returns False without writing when the receipt is unsaved, the prompt is cancelled, the
        ' number is unchanged or the number is already in use.
        If Recibo.id = 0 Then Return False
        Dim frm As New FrmIngresar("Indique el nuevo número del recibo:", "Nro Recibo", CStr(Recibo.nro_recibo), "I"c, 0, True, False)
        If frm.ShowDialog <> DialogResult.OK Then Return False
        ' The entered number is read from the prompt's Tag.
        Dim nro = CInt(frm.Tag)
        If nro = Recibo.nro_recibo Then Return False
        ' The duplicate check runs before the transaction, against the receipt's own sucursal and
        ' conciliado value.
        If NroReciboRepetido(nro) Then
            MessageBox.Show("Ya existe otro recibo con el número " & nro & ".", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' Kept so the in-memory receipt can be set back if the save fails, matching the database
        ' again after rollback.
        Dim anterior = Recibo.nro_recibo
        IniciarTrn()
        Try
            Recibo.nro_recibo = nro
            PersistirEncabezadoRecibo()
            Dim lg As New log("MODIFICACION NUMERO RECIBO", "recibo", Recibo.id, "Nro anterior: " & anterior & " - Nro nuevo: " & nro)
            lg.Insert(getConn, gettrn)
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            Recibo.nro_recibo = anterior
            MessageBox.Show("No se pudo modificar el número del recibo." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>Pide la fecha nueva del recibo y la guarda, con la de su asiento.</summary>
    Public Function ModificarFechaRecibo() As Boolean
        If Recibo.id = 0 Then Return False
        Dim frm As New FrmIngresar("Indique la nueva fecha del recibo:", "Fecha", Recibo.fechahora.ToShortDateString, "F"c)
        If frm.ShowDialog <> DialogResult.OK Then Return False
        ' Only the date changes; the original time of day is kept. Example: 10/3 15:42 moved to
        ' 12/3 gives 12/3 15:42.
        Dim fecha = CDate(frm.Tag).Date.Add(Recibo.fechahora.TimeOfDay)
        ' An unchanged date returns False without opening a transaction.
        If fecha = Recibo.fechahora Then Return False
        Dim anterior = Recibo.fechahora
        IniciarTrn()
        Try
            Recibo.fechahora = fecha
            PersistirEncabezadoRecibo()
            ' The asiento lines of the receipt's proceso get the new date in the same transaction,
            ' so the receipt and its entry stay on one date.
            For Each ld In libro_diario.FillListByProceso(Recibo.proceso_id, getConn)
                ld.fecha = fecha
                ld.Update(getConn, gettrn)
            Next
            Dim lg As New log("MODIFICACION FECHA RECIBO", "recibo", Recibo.id, "Fecha anterior: " & anterior.ToString("g") & " - Fecha nueva: " & fecha.ToString("g"))
            lg.Insert(getConn, gettrn)
            gettrn.Commit()
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            Recibo.fechahora = anterior
            MessageBox.Show("No se pudo modificar la fecha del recibo." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>Un recibo de prueba (no conciliado) y vigente puede conciliarse.</summary>
    Public Function PuedeConciliarRecibo() As Boolean
        ' The receipt is saved (id above 0), is still a test receipt and is not cancelled.
        Return Recibo.id > 0 AndAlso Not Recibo.conciliado AndAlso Recibo.anulado = 0
    End Function

    ''' <summary>Concilia el recibo de prueba con el número dado, con su asiento, en la transacción en curso.</summary>
    Public Sub ConciliarRecibo(nro As Integer)
        ' Runs in the caller's transaction.
        If Not PuedeConciliarRecibo() Then Throw New Exception("El recibo no es un recibo de prueba vigente.")
        ' conciliado is set before the duplicate check because NroReciboRepetido searches among
        ' receipts with the receipt's own conciliado value, here the conciliated ones. If an
        ' exception follows, the in-memory receipt keeps this change until the caller refreshes
        ' it.
        Recibo.conciliado = True
        If NroReciboRepetido(nro) Then Throw New Exception("Ya existe otro recibo con el número " & nro & ".")
        Recibo.nro_recibo = nro
        PersistirEncabezadoRecibo()
        ' Every asiento line of the receipt becomes conciliated and takes the new number as its
        ' comprobante.
        For Each ld In libro_diario.FillListByProceso(Recibo.proceso_id, getConn)
            ld.conciliado = True
            ld.comprobante = CStr(nro)
            ld.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Muestra el recibo (vista previa), lo imprime o lo envía por mail al cliente en PDF. Con guardarMarca, el
    ''' envío queda como característica RECIBO.COMPROBANTE_ENVIADO del recibo.
    ''' </summary>
    Public Sub ImprimirRecibo(enviarMail As Boolean, vistaPrevia As Boolean, imprimir As Boolean, original As Boolean, duplicado As Boolean, mostrarMensajes As Boolean, guardarMarca As Boolean)
        Dim rpt As New rptRecibo
        ' Duplicado takes precedence over original. With neither, the copy label is empty.
        rpt.CargarDatos(Recibo, Cliente, If(duplicado, "DUPLICADO", If(original, "ORIGINAL", "")))
        If enviarMail Then
            Dim para = Cliente.v_FirstMail
            ' Without a mail address nothing is sent; the message appears only with
            ' mostrarMensajes.
            If String.IsNullOrWhiteSpace(para) Then
                If mostrarMensajes Then MessageBox.Show("El cliente no tiene un mail cargado.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim nombre = ""
            Dim pdf = ClsReportes.DocumentoToPDFBytes(rpt, nombre, Not mostrarMensajes)
            ' With no PDF there is nothing to send, and the method returns without a message.
            If pdf Is Nothing Then Return
            Dim msjError = ""
            If modComunicacion.ClsMail.Enviar(para, rpt.DocumentName, "Adjuntamos el recibo nro " & Recibo.nro_recibo & ".", New Dictionary(Of String, Byte()) From {{nombre, pdf}}, msjError) Then
                ' The mark is stored only after a successful send, and only with guardarMarca. A
                ' failure inside MarcarEnviado is rethrown to the caller.
                If guardarMarca Then MarcarEnviado("MAIL", para)
                If mostrarMensajes Then MessageBox.Show("Se envió el recibo a " & para & ".", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf mostrarMensajes Then
                MessageBox.Show("No se pudo enviar el recibo." & vbCrLf & msjError, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        ElseIf imprimir AndAlso Not vistaPrevia Then
            ClsReportes.ImprimirDirecto(rpt, "")
        Else
            Dim frm As New FrmConsultaReports
            frm.ReportViewer1.Report = rpt
            frm.ReportViewer1.RefreshReport()
            frm.Show()
        End If
    End Sub

    Private Sub MarcarEnviado(medio As String, destino As String)
        ' The caracteristica for the medio is looked up in the shared cache and created if it is
        ' missing.
        Dim c = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "RECIBO.COMPROBANTE_ENVIADO" AndAlso x.descripcion = medio)
        ' Opens and commits its own transaction, separate from any save.
        IniciarTrn()
        Try
            If c Is Nothing Then
                c = New caracteristica With {.descripcion = medio, .tipo = "RECIBO.COMPROBANTE_ENVIADO"}
                c.Insert(getConn, gettrn)
                ' The new caracteristica goes into the cache so later sends reuse it instead of
                ' creating another.
                ClsEnumerados.Instancia.lstCaracteristica.Add(c)
            End If
            Dim rc As New recibo_caracteristica With {.recibo_id = Recibo.id, .caracteristica_id = c.id, .inicio = FechaHora, .observacion_inicio = destino}
            rc.Insert(getConn, gettrn)
            gettrn.Commit()
            ' Cleared after the commit, dropping the in-memory list that lacks the new row.
            Recibo.lst_ReciboCaracteristica = Nothing
        Catch
            gettrn.Rollback()
            ' Rethrown after the rollback, so the error reaches ImprimirRecibo's caller.
            Throw
        End Try
    End Sub

    ''' <summary>El recibo: número, fecha, cliente, comprobantes que cancela y pagos.</summary>
    Private Class rptRecibo
        Inherits ReporteBase
        Public Sub CargarDatos(r As recibo, cli As cliente, copia As String)
            ' The number is padded to eight digits, and Trim drops the trailing space when copia
            ' is empty. Example: receipt 123 as a duplicate gives RECIBO 00000123 DUPLICADO; with
            ' no copy label it gives RECIBO 00000123.
            DocumentName = $"RECIBO {r.nro_recibo:00000000} {copia}".Trim
            Parametro("Fecha", r.fechahora)
            Parametro("Cliente", cli.ApeyNom)
            For Each l In r.lst_ReciboLinea
                ' One parameter per receipt line, named after the comprobante it cancels.
                Parametro($"Cancela {l.descripcion}", l.importe)
            Next
            Parametro("Total", r.v_total)
            ' One row per pago, with its forma de pago name and amount.
            Filas({"Forma de pago", "Importe"}, r.lst_Pago.Select(Function(p) New Object() {p.Forma_pago.nombre, p.importe}))
        End Sub
    End Class
End Class

''' <summary>
''' El alta de un recibo del cliente: importe, forma de pago y observación, que cancela la cuenta corriente (o
''' el comprobante dado). Con conciliado en False es un recibo de prueba.
''' </summary>
Public Class FrmCobranzas
    Inherits Form

    Private ReadOnly Cls As New ClsCobranzas
    Private ReadOnly conciliado As Boolean
    ''' <summary>
    ''' When set, the receipt cancels this comprobante and the amount defaults to its total.
    ''' </summary>
    Private ReadOnly facturaACobrar As factura
    Private ReadOnly imprimir As Boolean
    Private ReadOnly lblSaldo As New Label With {.AutoSize = True}
    Private ReadOnly txtImporte As New TextBox
    Private ReadOnly cbxFormaPago As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtObservacion As New TextBox
    Private WithEvents btnGuardar As New Button With {.Text = "Guardar"}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    ''' <summary>El recibo lleva un solo pago, así que agruparPorCuenta no tiene pagos que juntar; se cierra con OK al guardar.</summary>
    Public Sub New(cli As cliente, conciliado As Boolean, ses As ClsVariablesSesion, factura As factura, agruparPorCuenta As Boolean, dialogo As Boolean, imprimir As Boolean)
        Cls.Cliente = cli
        Me.conciliado = conciliado
        Me.facturaACobrar = factura
        Me.imprimir = imprimir
        Text = If(conciliado, "Recibo", "Recibo Prueba") & " - " & cli.AyNCliente
        Name = "FrmCobranzas"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 200)
        Dim y = 12
        ' Each caption and its control share a row. Rows are 32 pixels apart, and the buttons go
        ' below the last one.
        For Each par In {New Tuple(Of String, Control)("Saldo", lblSaldo), New Tuple(Of String, Control)("Importe", txtImporte),
                         New Tuple(Of String, Control)("Forma de pago", cbxFormaPago), New Tuple(Of String, Control)("Observación", txtObservacion)}
            Controls.Add(New Label With {.Text = par.Item1, .Left = 12, .Top = y + 3, .Width = 100})
            par.Item2.SetBounds(120, y, 280, 22)
            Controls.Add(par.Item2)
            y += 32
        Next
        btnGuardar.SetBounds(230, y + 8, 80, 26)
        btnCancelar.SetBounds(320, y + 8, 80, 26)
        Controls.AddRange({btnGuardar, btnCancelar})
        AcceptButton = btnGuardar
        CancelButton = btnCancelar
        cbxFormaPago.DisplayMember = "nombre"
        ' Forms of payment of type CTA CTE are left out, whatever their case, because that form
        ' supplies the account the receipt credits rather than a way to pay.
        cbxFormaPago.DataSource = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.tipo.ToUpper <> "CTA CTE").ToList
        ' Date.MaxValue asks for the balance over all dates. A conciliated receipt passes True; a
        ' test receipt passes a null Boolean?.
        Dim saldo = cli.Saldo(Date.MaxValue, If(conciliado, True, CType(Nothing, Boolean?)))
        lblSaldo.Text = saldo.ToString("C2")
        ' Prefill order: the comprobante total when one is given, otherwise the balance when it is
        ' positive. A zero or negative balance leaves the amount empty.
        If facturaACobrar IsNot Nothing Then
            txtImporte.Text = facturaACobrar.v_TotalFactura.ToString("0.00")
        ElseIf saldo > 0 Then
            txtImporte.Text = saldo.ToString("0.00")
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim importe As Decimal
        ' The amount must parse as a decimal in the current culture and be above zero.
        If Not Decimal.TryParse(txtImporte.Text, importe) OrElse importe <= 0 Then
            MessageBox.Show("Indique un importe mayor que cero.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim fp = TryCast(cbxFormaPago.SelectedItem, forma_pago)
        If fp Is Nothing Then
            MessageBox.Show("Elija la forma de pago.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The CTA CTE form of payment supplies the account that PersistirRecibo credits.
        Dim ctaCte = ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.tipo.ToUpper = "CTA CTE")
        If ctaCte Is Nothing Then
            MessageBox.Show("Falta la forma de pago de tipo CTA CTE.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Cls.Recibo is created on first read, so this fills in a fresh receipt.
        With Cls.Recibo
            .cliente_id = Cls.Cliente.id
            .fechahora = ClsMain.FechaHora
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .conciliado = conciliado
            .observaciones = txtObservacion.Text.Trim
            If facturaACobrar IsNot Nothing Then
                ' A receipt line is added only when a comprobante is being paid. Otherwise the
                ' receipt only credits the current account.
                .lst_ReciboLinea.Add(New recibo_linea With {.factura_id = facturaACobrar.id, .comprobante = facturaACobrar.nro_factura, .descripcion = facturaACobrar.v_PrefijoTipoNro, .importe = importe, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos})
            End If
            ' One pago covers the whole amount, in the chosen form's currency. Forma_pago is set
            ' so PersistirRecibo can read its account and currency.
            .lst_Pago.Add(New pago With {.forma_pago_id = fp.id, .Forma_pago = fp, .importe = importe, .moneda_id = fp.moneda_id})
        End With
        Cls.IniciarTrn()
        Try
            Cls.PersistirRecibo(ctaCte.cuenta_id)
            Cls.gettrn.Commit()
        Catch ex As Exception
            Cls.gettrn.Rollback()
            ' Discarding the receipt makes a retry start from an empty recibo. Keeping it would
            ' add a second pago to the lists filled above.
            Cls.Recibo = Nothing
            MessageBox.Show("No se pudo guardar el recibo." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try
        ' Called after the commit, so a printing problem cannot undo the saved receipt. These
        ' arguments open the viewer with the ORIGINAL label.
        If imprimir Then Cls.ImprimirRecibo(False, True, True, True, False, True, False)
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class

''' <summary>Concilia un recibo de prueba: le da el próximo número de los recibos conciliados (o el que se indique).</summary>
Public Class FrmConciliarReciboPrueba
    Inherits Form

    Private ReadOnly Cls As New ClsCobranzas
    Private ReadOnly txtNro As New TextBox
    Private WithEvents btnConciliar As New Button With {.Text = "Conciliar"}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New(ses As ClsVariablesSesion, rec As recibo)
        Cls.Recibo = rec
        Text = "Conciliar recibo de prueba " & rec.nro_recibo
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 90)
        Controls.Add(New Label With {.Text = "Nro conciliado", .Left = 12, .Top = 15, .Width = 100})
        txtNro.SetBounds(120, 12, 220, 22)
        ' Proposes the next conciliated number for the receipt's sucursal; the user may change it.
        txtNro.Text = CStr(Cls.ProximoNroRecibo(rec.sucursal_id, True))
        btnConciliar.SetBounds(170, 50, 80, 26)
        btnCancelar.SetBounds(260, 50, 80, 26)
        Controls.AddRange({txtNro, btnConciliar, btnCancelar})
        AcceptButton = btnConciliar
        CancelButton = btnCancelar
    End Sub

    Private Sub btnConciliar_Click(sender As Object, e As EventArgs) Handles btnConciliar.Click
        Dim nro As Integer
        ' Any whole number above zero is accepted here; ConciliarRecibo rejects a number already
        ' in use.
        If Not Integer.TryParse(txtNro.Text, nro) OrElse nro <= 0 Then
            MessageBox.Show("Indique un número de recibo mayor que cero.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Cls.IniciarTrn()
        Try
            Cls.ConciliarRecibo(nro)
            Cls.gettrn.Commit()
        Catch ex As Exception
            Cls.gettrn.Rollback()
            ' ConciliarRecibo may have set conciliado and the number in memory before failing, so
            ' the receipt is refreshed after the rollback.
            Cls.Recibo.Refresh()
            MessageBox.Show("No se pudo conciliar el recibo." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class

''' <summary>Las cuotas en cuenta corriente del cliente que aún no vencieron o no se cancelaron: lo que debe por vencimiento.</summary>
Public Class DlgCuotasCliente
    Inherits Form

    Private ReadOnly dgvCuotas As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False,
                                                          .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    Public Sub New(cli As cliente, desde As Date?, hasta As Date?, soloVencidas As Boolean, conciliado As Boolean, agruparPorComprobante As Boolean, seleccionar As Boolean, soloLectura As Boolean)
        Text = "Cuotas pendientes - " & cli.AyNCliente
        Size = New Size(600, 400)
        Controls.Add(dgvCuotas)
        ' @p2 is always True, so only lines with reg_real set are kept. The limit to today (@p1)
        ' is added only for soloVencidas, although its value is always passed.
        Dim where = "entidad_id = @p0 AND cuota > 0 AND reg_real = @p2"
        If soloVencidas Then where &= " AND fecha <= @p1"
        Dim lst = TablaDB.ClsEntidadAbstract.FillListWhere(Of libro_diario)(Nothing, where & " ORDER BY fecha, id", cli.id, ClsMain.FechaHoy, True)
        ' desde and hasta filter in memory. Lines are grouped by comprobante and cuota; the
        ' balance is debe minus haber, the due date is the latest line date, and only positive
        ' balances are shown. Example: cuota 2 of 3 with debe 500 and haber 200 shows as 2/3 with
        ' balance 300; with haber 500 the row is dropped.
        Dim filas = lst.Where(Function(l) (Not desde.HasValue OrElse l.fecha >= desde.Value) AndAlso (Not hasta.HasValue OrElse l.fecha <= hasta.Value)).
            GroupBy(Function(l) New With {Key l.comprobante, Key l.cuota}).
            Select(Function(g) New With {.Comprobante = g.Key.comprobante, .Cuota = g.Key.cuota & "/" & g.First.cuotas, .Vencimiento = g.Max(Function(l) l.fecha),
                                         .Saldo = g.Sum(Function(l) l.debe - l.haber)}).Where(Function(x) x.Saldo > 0).ToList
        dgvCuotas.DataSource = filas
    End Sub
End Class
