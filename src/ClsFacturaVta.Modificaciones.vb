' Lets a user change a sales invoice that is already saved: its number and point of sale, its due
' date, its observation, the date of a batch of selected invoices, and its fiscal or electronic
' status. Most editing methods follow one path: they ask for a value through an FrmIngresar
' dialog, change the shared Factura in memory, open a transaction with IniciarTrn, persist, and
' then commit through gettrn or roll back. Several of them also put back the previous field values
' on failure. The fiscal lot helpers share the class fields Fiscal and FiscalLote and write with
' getConn and gettrn, so they need a transaction to be open already. Option Compare Text makes the
' = string comparisons here case-insensitive, such as the point-of-sale and printer brand checks.
Option Compare Text
Imports System.Math
Imports modComunicacion
Imports modEntities.ClsEnumerados
Imports modFiscal
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modImagenes
Imports modLogistica
Imports modPermisos.ClsPermisos
Imports modProduccion
Imports modReportes
Imports modTesoreria
Imports modWebServices
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Funciones Privadas"

    ''' <summary>
    ''' Returns True only when the new number, the point of sale it implies, any fiscal lot change
    ''' and the accounting entry are all saved in one transaction. Any rejection, cancel or error
    ''' returns False.
    ''' </summary>
    Public Function ModificarNroFactura() As Boolean

        Dim n_factura_original As String
        ' The dialog returns the typed value in its Tag, and the current number is offered as the
        ' default.
        Dim Fs As Form = loadForm(New FrmIngresar("Indique el Nro de Factura:", "Nro de Factura", Factura.nro_factura, "S"c, 0D, True, True), True)
        modEstilos.ClsEstilo.AplicarEstilo(Fs, modEntities.ClsVariablesSesion.Instancia)

        If Fs.ShowDialog() = DialogResult.OK Then
            Dim nro_factura As String = Fs.Tag
            If FacturaNroValido(nro_factura) Then
                ' The duplicate check runs on a clone, so the real Factura keeps its old number if
                ' the new one is already taken.
                Dim dr As modEntities.factura = Factura.Clone()
                dr.nro_factura = nro_factura
                Dim repetido As Boolean = dr.nroRepetido(0)
                If repetido Then
                    MessageBox.Show("No puede utilizar el numero " & dr.nro_factura & " porque ya existe una factura con ese numero", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                n_factura_original = Me.Factura.nro_factura
                ' The point of sale is the first four characters of the number, for example
                ' "0001-00054687" gives "0001". It is looked up for both the old and the new
                ' number in the current branch's list.
                Dim DrPrefAnt = Microsoft.VisualBasic.Left(Factura.nro_factura, 4)
                Dim DrPrefNvo = Microsoft.VisualBasic.Left(nro_factura, 4)
                Dim pto_vta_anterior = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.vNro = DrPrefAnt)
                Dim pto_vta_nuevo = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.vNro = DrPrefNvo)
                ' Both lookups must succeed, because the fiscal status of the old and new point of
                ' sale decides what happens to the invoice's lot line.
                If pto_vta_nuevo IsNot Nothing And pto_vta_anterior IsNot Nothing Then
                    ' Moving from a non-fiscal to a fiscal point of sale needs a lot chosen by the
                    ' user and marks the line "N". Moving from fiscal to non-fiscal marks it "D".
                    ' Moving from fiscal to fiscal picks a lot again and marks it "U".
                    ' ModificaFiscalLote then receives the marked line inside the transaction.
                    If pto_vta_nuevo.vEsImpresoraFiscal And Not pto_vta_anterior.vEsImpresoraFiscal Then
                        If Not solicitarLoteFiscal(Factura, pto_vta_nuevo) Then Return False
                        Factura.FiscalLoteLinea.EstadoFila = "N"
                    ElseIf Not pto_vta_nuevo.vEsImpresoraFiscal And pto_vta_anterior.vEsImpresoraFiscal Then
                        Factura.FiscalLoteLinea.EstadoFila = "D"
                    ElseIf pto_vta_nuevo.vEsImpresoraFiscal And pto_vta_anterior.vEsImpresoraFiscal Then
                        If Not solicitarLoteFiscal(Factura, pto_vta_nuevo) Then Return False
                        Factura.FiscalLoteLinea.EstadoFila = "U"
                    ElseIf Not pto_vta_nuevo.vEsImpresoraFiscal And Not pto_vta_anterior.vEsImpresoraFiscal Then
                    End If
                    ' The old point of sale and date are kept so that a failed save can restore
                    ' the in-memory invoice.
                    Dim pto_vta_id_ant = Factura.pto_vta_id
                    Dim fecha_ant = Factura.fecha
                    Factura.nro_factura = nro_factura
                    Factura.pto_vta_id = pto_vta_nuevo.id
                    If MessageBox.Show("Quizás sea necesario cambiar la fecha de la Factura. ¿Desea modificarla?", "Modificar Fecha", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                        Dim fs2 As Form = loadForm(New FrmIngresar("Indique la nueva fecha de la Factura:", "Fecha Factura", Factura.fecha, "F"c, 0D, True, True), True)
                        modEstilos.ClsEstilo.AplicarEstilo(fs2, modEntities.ClsVariablesSesion.Instancia)
                        If fs2.ShowDialog() = DialogResult.OK Then
                            ' The date dialog returns its value in Tag, and the invoice date
                            ' changes only if the user confirms.
                            Dim nuevaFecha As Date = fs2.Tag
                            Factura.fecha = nuevaFecha
                        End If
                    End If
                    Dim Guard_Ok As Boolean = False
                    IniciarTrn()
                    Try

                        ' The header, the accounting entry found by the original number, and the
                        ' fiscal lot line are all written in one transaction. If any step fails,
                        ' none of them is kept.
                        PersistirEncabFactura()
                        ModificaComprobanteAsientoFc(n_factura_original)
                        ModificaFiscalLote(Factura.FiscalLoteLinea)
                        gettrn.Commit()
                        Guard_Ok = True
                    Catch ex As Exception
                        gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' After the rollback, the number, point of sale and date are put back so
                        ' that the in-memory invoice matches the database again.
                        Factura.nro_factura = n_factura_original
                        Factura.pto_vta_id = pto_vta_id_ant
                        Factura.fecha = fecha_ant
                        Return False
                    End Try
                    If Guard_Ok Then
                        MessageBox.Show("Los datos se han guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' The line list is cleared only after a successful save.
                        Factura.lst_FacturaLinea = Nothing
                        Return True
                    End If

                Else
                    MessageBox.Show("No se encontro el punto de venta " & DrPrefNvo & " o el " & DrPrefAnt & " en la sucursal actual", "Atencion")
                End If

            Else
                MessageBox.Show("Ingrese un numero de factura valido. " & vbNewLine & "Ej: 0001-00054687", "Atencion")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes only the due date. For web-service electronic invoices whose request carries a
    ''' payment due date, the stored JSON request is also rebuilt with that date.
    ''' </summary>
    Public Function ModificarVencimientoFactura() As Boolean
        Dim fs As Form = New FrmIngresar("Indique el vencimiento:", "Vencimiento", Factura.vencimiento, "F"c, 0D, True, True)
        modEstilos.ClsEstilo.AplicarEstilo(fs, modEntities.ClsVariablesSesion.Instancia)
        Dim vto_ant = Factura.vencimiento
        If fs.ShowDialog() = DialogResult.OK Then
            Dim Guard_Ok As Boolean = False
            Factura.vencimiento = fs.Tag
            If Factura.Pto_vta.v_FEWebService Then
                Dim fefac = New factura_electronica(Factura)
                If fefac.fe_TieneFchVtoPago Then
                    fefac.SetFechaVtoPago(Factura.vencimiento)
                    ' fe_request is overwritten with the serialized FECAERequest, so the saved
                    ' request matches the new due date.
                    Factura.fe_request = JsonConvert.SerializeObject(fefac.FECAERequest)
                End If
            End If
            IniciarTrn()
            Try
                PersistirEncabFactura()
                gettrn.Commit()
                Guard_Ok = True
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' On failure only the due date is restored.
                Factura.vencimiento = vto_ant
                Return False
            End Try
            If Guard_Ok Then
                MessageBox.Show("Los datos se han guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Saves a new observation and whether it prints on the invoice, and puts the old text back if
    ''' the save fails.
    ''' </summary>
    Public Function ModificarObservacionFactura() As Boolean

        Dim fs As Form = New FrmIngresar("Ingrese una observación:", "Observación", Factura.observacion, "V"c, 0D, True, True)
        modEstilos.ClsEstilo.AplicarEstilo(fs, modEntities.ClsVariablesSesion.Instancia)
        Dim ObservacionVieja As String = Factura.observacion
        If fs.ShowDialog() = DialogResult.OK Then
            Dim Guard_Ok As Boolean = False

            Factura.observacion = fs.Tag

            ' Button2 makes "No" the default answer, so pressing Enter stores 0 and the
            ' observation is not printed.
            If MessageBox.Show("¿Desea que la observación se imprima en la factura?", "Mostrar Observasiones", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Factura.vAdicImprimirObservaciones = 1
            Else
                Factura.vAdicImprimirObservaciones = 0
            End If

            IniciarTrn()
            Try
                PersistirEncabFactura()
                gettrn.Commit()
                Guard_Ok = True
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Factura.observacion = ObservacionVieja
                Return False
            End Try
            If Guard_Ok Then
                MessageBox.Show("Los datos se han guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Sets the chosen date as both the date and the due date of every selected invoice. Each
    ''' invoice is saved in its own transaction, so one failure is counted and reported without
    ''' stopping the rest.
    ''' </summary>
    Sub ModificarFechaFactura(filasSeleccionadas As DataGridViewSelectedRowCollection, FechaSeleccionada As DateTime)
        Dim Fs = New Form
        Dim pb = New ProgressBar
        Dim lbp = New Label
        Fs = FormularioProgreso(pb, lbp)
        pb.Value = 0
        pb.Maximum = filasSeleccionadas.Count
        Dim ok_counter = 0
        Dim err_counter = 0
        Fs.Show()
        For Each drv As DataGridViewRow In filasSeleccionadas
            pb.Value += 1
            ' The progress text is rounded, for example row 1 of 3 gives 1*100/3 = 33.33, which
            ' shows as "33%".
            lbp.Text = (Math.Round((pb.Value * 100) / pb.Maximum)).ToString & "%"
            Fs.Refresh()
            Factura = Nothing
            ' Each row reloads the invoice from the database by the id of its bound item, so the
            ' grid's copy is not the one edited.
            Factura.FillByfactura(DirectCast(drv.DataBoundItem, modEntities.factura).id, modEntities.ClsVariablesSesion.Instancia.getConn)
            With Factura
                .fecha = FechaSeleccionada
                .vencimiento = .fecha
                ' The operation timestamp keeps the new calendar date and takes its hour, minute
                ' and second from the current FechaHora.
                .Proceso.fecha_operacion = New Date(.fecha.Year, .fecha.Month, .fecha.Day, modEntities.ClsMain.FechaHora.Hour, modEntities.ClsMain.FechaHora.Minute, modEntities.ClsMain.FechaHora.Second)
            End With
            IniciarTrn()
            Try
                ' The process record and the invoice header are updated in the same transaction.
                Factura.Proceso.Update(getConn, gettrn)
                PersistirEncabFactura()
                gettrn.Commit()
                ok_counter += 1
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error: " & Me.Factura.v_PrefijoTipoNro & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                err_counter += 1
            End Try
        Next
        Fs.Close()
        ' With 5 saved and 2 failed, the message reads "...fechas: se modificaron 5 facturas | no
        ' se pudieron modificar 2 facturas.". The separator is added only when both counts are
        ' above zero.
        Dim msg_info = "Finalizó la actualización de fechas:"
        If ok_counter > 0 Then
            msg_info &= $" se modificaron {ok_counter} facturas"
        End If
        If ok_counter > 0 And err_counter > 0 Then
            msg_info &= " | "
        End If
        If err_counter > 0 Then
            msg_info &= $" no se pudieron modificar {err_counter} facturas"
        End If
        msg_info &= "."
        MessageBox.Show(msg_info, "Proceso Finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Acts only for a fiscal point of sale. It checks that the printer answers, links the invoice
    ''' to the current open lot, and sends it. It returns True only after a commit.
    ''' </summary>
    Function enviarAFiscal() As Boolean
        With Factura
            If .Pto_vta.vEsFiscal Then
                IniciarTrn()
                Dim au = New modFiscal.ClsFiscal()
                ' Because of Option Compare Text, this brand match ignores case. EPSON_TICKET
                ' printers are checked through their own class, and every other brand is checked
                ' through iFiscal.
                If .Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                    Dim fi As New modFiscal.ClsFiscalEPSONTICKET(.Pto_vta)
                    If fi.ControlarSiTieneFiscal = False Then
                        Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                    End If
                Else
                    If iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal) = False Then
                        Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                    End If
                End If

                AsociarLoteFiscal()

                Try
                    EnviarFacturaFiscalOElectronica(True, "")
                    gettrn.Commit()
                    Return True
                Catch ex As Exception
                    gettrn.Rollback()
                    ' A send failure is shown and rolled back, and the function falls through to
                    ' return False.
                    MessageBox.Show(ex.Message)
                    Exit Try
                End Try
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' Asocia la factura a un lote fiscal abierto de la impresora fiscal de su punto de venta, creando el lote si no existe.
    ''' Solo actúa si la factura está conciliada, el punto de venta es fiscal y no factura electrónicamente por web service.
    ''' </summary>
    Public Sub AsociarLoteFiscal()
        ' Solo si está conciliada y el punto de venta seleccionado está definido como fiscal
        If Factura.conciliado Then
            If Factura.Pto_vta.vEsFiscal = True Then
                If Factura.Pto_vta.v_FEWebService = False Then
                    ' The lot line is read again and, when the invoice already has a saved one,
                    ' deleted and cleared, so the invoice always gets a fresh link to the current open lot.
                    Factura.FiscalLoteLinea = Nothing
                    If Factura.FiscalLoteLinea.id <> 0 Then
                        ' Siempre se trata como eliminar para poder asociar más tarde el lote nuevo.
                        ' Sea cual sea el motivo de entrada a la rutina.
                        Factura.FiscalLoteLinea.Delete(getConn, gettrn)
                        Factura.FiscalLoteLinea = Nothing
                    End If

                    ' Fiscal and FiscalLote are class fields, so PersistirLoteFiscal, which takes
                    ' no arguments, works with the values set here.
                    Fiscal = Factura.Pto_vta.PtoVtaFiscal
                    If Fiscal.id = 0 Then
                        Throw New Exception(String.Format("No se pudo identificar la Imporesora Fiscal para el punto de venta: {0}", Factura.Pto_vta.vNro))
                    End If

                    Dim ultimoLote As Integer
                    If Fiscal.marca = "EPSON_TICKET" Then
                        Dim FiscalEPSON As New modFiscal.ClsFiscalEPSONTICKET(Factura.Pto_vta)
                        ' The expected lot is the next number after the last one, for example a
                        ' last Z closure of 41 gives lot 42. EPSON_TICKET printers take that last
                        ' number from their own counter for the invoice type.
                        ultimoLote = FiscalEPSON.BuscarUltimoNroGenerado(Factura.tipo, "LOTE") + 1
                    Else
                        ultimoLote = iFiscal.getUltimoCierreZ + 1
                    End If
                    ' Only already open lots of this printer are searched for that number.
                    FiscalLote = Fiscal.LotesAbiertos.Find(Function(x) x.nro_lote = ultimoLote)

                    ' Sea cual sea el motivo, si el lote fiscal no existe, o es nuevo:
                    If FiscalLote Is Nothing OrElse FiscalLote.id = 0 Then
                        FiscalLote = New modEntities.fiscal_lote With {.nro_lote = ultimoLote,
                           .usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id, .fecha_apertura = modEntities.ClsMain.FechaHora, .fiscal_id = Fiscal.id}
                        PersistirLoteFiscal()
                    End If
                    ' Asociar la factura al lote.
                    Factura.FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                    Factura.FiscalLoteLinea.factura_id = Factura.id
                    Factura.FiscalLoteLinea.Insert(getConn, gettrn)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a manual invoice into an electronic one. The user picks a web-service point of sale of
    ''' the current branch, the date becomes today, the invoice is sent electronically, and its
    ''' number is carried into the accounting entry, the related delivery order and a log entry, all
    ''' in one transaction.
    ''' </summary>
    Function convertirAFE() As Boolean
        Dim listaPtoElect = modEntities.ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.FindAll(Function(x) x.v_FEWebService)
        Dim msgcambioFch As String = ""
        ' The prompt warns about the date change only when the invoice is dated before today.
        If Factura.fecha < modEntities.ClsMain.FechaHoy Then
            msgcambioFch = " y se cambiará su fecha a HOY"
        End If
        Dim Fs = loadForm(New FrmIngresar(String.Format("La factura Manual se convertirá a Factura Electrónica{0}. Indique el Punto de Venta Electrónico a utilizar:", msgcambioFch), "Punto de Venta", listaPtoElect, "id", "vNro", ""), True)
        modEstilos.ClsEstilo.AplicarEstilo(Fs, modEntities.ClsVariablesSesion.Instancia)
        If Fs.ShowDialog() = DialogResult.OK Then
            With Factura
                .Pto_vta = CType(Fs.Tag, modEntities.pto_vta)
                .pto_vta_id = .Pto_vta.id
                ' The invoice type is recalculated from the company's and the client's IVA
                ' conditions for the chosen point of sale. If no type matches, the current type is
                ' kept.
                Dim nuevoTipo = modEntities.factura.getTipoDeFactura(modEntities.ClsVariablesSesion.Instancia.Empresa.condicion_iva, Factura.Cliente.iva, False, .Pto_vta.vEsImpresoraFiscal, True, .Pto_vta.conciliado, False).FirstOrDefault
                If nuevoTipo IsNot Nothing Then .tipo = nuevoTipo
                If .Pto_vta.v_FEWebService Then
                    IniciarTrn()
                    Try
                        ' The manual number is captured before sending, so the accounting entry
                        ' can be found by it and the log can record old and new numbers.
                        Dim n_factura_original As String = .nro_factura

                        .fecha = modEntities.ClsMain.FechaHoy
                        .vencimiento = .fecha
                        EnviarFacturaFiscalOElectronica(False, "")
                        .Update(getConn, gettrn)
                        ModificaComprobanteAsientoFc(n_factura_original)
                        ' Only the first line's first delivery order is updated. An invoice with
                        ' no lines makes First throw, which lands in the Catch and rolls
                        ' everything back.
                        If .lst_FacturaLinea.First.lst_OrdenEntregaLinea.Count > 0 Then
                            Dim OE As New modEntities.orden_entrega
                            OE.FillByorden_entrega(Factura.lst_FacturaLinea.First.lst_OrdenEntregaLinea.First.orden_entrega_id, getConn)
                            OE.nro_factura = .nro_factura
                            OE.Update(getConn, gettrn)
                        End If

                        Dim M = "Convierto Factura Manual a FE: " & n_factura_original & " -> " & .nro_factura
                        Dim l = New modEntities.log("CONVERTIR FACTURA MANUAL A ELECTRONICA", "factura", M)
                        l.setAdicional("id", .id)
                        l.Insert(getConn, gettrn)
                        gettrn.Commit()
                        Return True
                    Catch ex As Exception
                        gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbNewLine & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            End With
        End If
        Return False
    End Function

    ''' <summary>
    ''' Lets the user pick a lot of the point of sale from a date window ending today. It only fills
    ''' the invoice's lot line in memory and returns False if the user cancels.
    ''' </summary>
    Private Function solicitarLoteFiscal(ByRef Fc As modEntities.factura, ByRef PtoVta As modEntities.pto_vta) As Boolean
        Dim Fs As Form
        Dim nomMesesLoteFiscal As String = "MESES ATRAS LOTE FISCAL"
        Dim valorMesesLoteFiscal As String = modEntities.parametro.GetValor(nomMesesLoteFiscal, "1", "Cantidad de meses hacia atrás con que se puede tomar un lote fiscal para asignarlo a una factura de venta al modificar su Número.", modEntities.ClsEnumerados.Acceso.Publico, "VENTA")

        ' The parameter is stored as text. A non-numeric value becomes 1 and a positive value is
        ' negated, for example "3" becomes -3. A value of 0 leaves a window of today only.
        If Not IsNumeric(valorMesesLoteFiscal) Then valorMesesLoteFiscal = 1
        If valorMesesLoteFiscal > 0 Then valorMesesLoteFiscal = valorMesesLoteFiscal * -1

        ' Aqui indico el punto de venta asociado a la factura, para sugerir el lote del impresor al introducir en ingresar factura.
        Dim lotes = modEntities.fiscal_lote.FillListByParameters(PtoVta.id, modEntities.ClsMain.FechaHoy.AddMonths(valorMesesLoteFiscal), modEntities.ClsMain.FechaHoy, 0, 0, False, Nothing)
        ' Lots are listed with the highest lot number first.
        Fs = loadForm(New FrmIngresar($"Indique el lote fiscal para la factura. Si no encuentra el que necesita, puede ampliar la búsqueda modificando el parámetro '{nomMesesLoteFiscal}'.", "Lote", lotes.OrderByDescending(Function(l) l.nro_lote).ToList, "id", "nro_lote", ""), True)
        modEstilos.ClsEstilo.AplicarEstilo(Fs, modEntities.ClsVariablesSesion.Instancia)
        If Fs.ShowDialog() = DialogResult.OK Then
            Fc.FiscalLoteLinea.fiscal_lote_id = CType(Fs.Tag, modEntities.fiscal_lote).id
            Fc.FiscalLoteLinea.factura_id = Fc.id
            Return True
        Else
            MessageBox.Show("Para cambiar a un punto de venta fiscal debe seleccionar un lote", "Atención")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Maps known electronic-invoicing error texts to advice for the user. Matching is by substring
    ''' on the lowercased text, and an unrecognised error gives an empty string, so callers can tell
    ''' whether advice exists.
    ''' </summary>
    Public Function getMensajeErrorFacturaElectronica(errorFE As String) As String
        'en Last exception Message intentar capturar estos casos:
        If errorFE.ToLower.Contains("firmando") Then
            Return "Es posible que no esté bien configurado el CERTIFICADO de Facturación Electrónica, o que éste haya vencido. Verifíquelo y vuelva a intentarlo."
        ElseIf (errorFE.ToLower.Contains("service unavailable")) Or (errorFE.ToLower.Contains("error invocando al servicio")) Then
            Return "Es posible que no esté funcionando internet o la página de la AFIP. Verifique la conexión o vuelva a intentar más tarde."
        Else
            Return ""
        End If
    End Function

#End Region

End Class
