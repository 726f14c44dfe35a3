' Edits sales invoices that are already saved, through interactive prompts: the number and point
' of sale, the due date, the observation, the date of many invoices at once, and conversion of a
' manual invoice to an electronic one. It also sends an invoice to a fiscal printer and attaches
' fiscal lots. Most edits follow the same pattern: show an FrmIngresar dialog, change the shared
' Factura property in memory, open a transaction with IniciarTrn, persist through helpers such as
' PersistirEncabFactura, then commit or roll back through gettrn. Fiscal lot changes go through
' the invoice's FiscalLoteLinea, whose fields or EstadoFila are set before ModificaFiscalLote or
' Insert writes it. Option Compare Text makes the = string comparisons here case-insensitive,
' including point-of-sale numbers and the EPSON_TICKET brand.
Option Compare Text

Imports modEntities
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports modFiscal
Imports System.Math
Imports modFunciones
Imports modProduccion
Imports modPermisos
Imports modEstilos

Partial Public Class ClsFacturaVta
    Inherits ClsMain


#Region "Variables"

    ''' <summary>
    ''' State shared by the methods below: every edit reads and changes Factura, AsociarLoteFiscal
    ''' fills Fiscal and FiscalLote, and iFiscal supplies the last Z closing and the printer error
    ''' text.
    ''' </summary>
    Public Property Cliente As cliente
    Public Property iFiscal As modFiscal.ClsFiscal
    Public Property Lote As lote
    Public Property Factura As factura
    Public Property Fiscal As fiscal
    Public Property FiscalLote As fiscal_lote
    Public Property FiscalLoteLinea As fiscal_lote_linea

#End Region

#Region "Metodos"
    ''' <summary>
    ''' Returns True only when the new number was validated, the fiscal lot case was resolved and
    ''' the transaction committed; a cancelled dialog, an invalid or repeated number, or a point of
    ''' sale that cannot be found all return False.
    ''' </summary>
    Public Function ModificarNroFactura() As Boolean
        Dim frm = ClsPermisos.loadForm(New FrmIngresar("Indique el Nro de Factura:", "Nro de Factura", Factura.nro_factura, "S", 0D, True, True), True)
        Dim nro As String
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog() = DialogResult.OK Then
            nro = CStr(frm.Tag)
            If Not FuncUtiles.FacturaNroValido(nro) Then
                MessageBox.Show($"Ingrese un numero de factura valido. {vbCrLf}Ej: 0001-00054687", "Atencion")
                Return False
            End If

            ' The repeat check runs on a clone so that Factura keeps its original number if the
            ' new one is already taken.
            Dim ClonFc As factura = Factura.Clone
            ClonFc.nro_factura = CStr(frm.Tag)
            If ClonFc.nroRepetido(0) Then
                MessageBox.Show($"No puede utilizar el numero {ClonFc.nro_factura} porque ya existe una factura con ese numero", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            With Factura
                Dim nrOriginal As String = Factura.nro_factura
                Dim nroFCNuevo As String = nro
                ' The point of sale is the first four characters of the number, for example "0001"
                ' from "0001-00054687", and it is looked up in the current branch's list for both
                ' the old and the new number.
                Dim PtoVtaActual As String = Left(Factura.nro_factura, 4)
                Dim PtoVtaNuevo As String = Left(nroFCNuevo, 4)
                Dim ptoOrig = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(p) p.nro = PtoVtaActual)
                Dim ptoNew = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(p) p.nro = PtoVtaNuevo)
                ' Which of the four cases applies depends on whether the old and new points use a
                ' fiscal printer; the EstadoFila set on FiscalLoteLinea tells ModificaFiscalLote
                ' to insert (N), delete (D) or update (U) the lot line.
                If ptoNew IsNot Nothing And ptoOrig IsNot Nothing Then
                    '   Verifica si es FISCAL
                    If ptoNew.vEsImpresoraFiscal And Not ptoOrig.vEsImpresoraFiscal Then
                        'Caso 1:  cambia el numero y cambia el punto de venta a un punto FISCAL --> obliga a cargar el lote 
                        If Not solicitarLoteFiscal(factura, ptoNew) Then
                            ' Leaving here when no lot is chosen keeps the number and point of
                            ' sale unchanged in memory, because they are only assigned further
                            ' down.
                            Return False
                        End If
                        .FiscalLoteLinea.EstadoFila = "N"
                    ElseIf Not ptoNew.vEsImpresoraFiscal And ptoOrig.vEsImpresoraFiscal Then
                        'Caso 2:  cambia el numero y cambia el punto de venta a un punto NO FISCAL --> elimina el lote 
                        .FiscalLoteLinea.EstadoFila = "D"
                    ElseIf ptoNew.vEsImpresoraFiscal And ptoOrig.vEsImpresoraFiscal Then
                        If Not solicitarLoteFiscal(factura, ptoNew) Then
                            Return False
                        End If
                        .FiscalLoteLinea.EstadoFila = "U"
                    ElseIf Not ptoNew.vEsImpresoraFiscal And Not ptoOrig.vEsImpresoraFiscal Then
                        'Caso 4:  cambia el numero y deja el punto de venta FISCAL o NO FISCAL --> no hace nada
                    End If
                    ' The new number and point of sale are assigned only after the lot case is
                    ' settled, so the persisted header, the accounting entry and the lot line all
                    ' match.
                    .nro_factura = nro
                    .pto_vta_id = ptoNew.id
                    '   Pregunta si corresponde modificar la fecha
                    If MessageBox.Show("Quizás sea necesario cambiar la fecha de la Factura. ¿Desea modificarla?", "Modificar Fecha", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                        ' The date prompt is optional; cancelling it keeps the current date while
                        ' the number change still goes ahead.
                        Dim frmfecha = ClsPermisos.loadForm(New FrmIngresar("Indique la nueva fecha de la Factura:", "Fecha Factura", Factura.fecha.ToString, "F", 0D, True, True), True)
                        Dim fecha As Date
                        ClsEstilo.AplicarEstilo(frmfecha, ClsVariablesSesion.Instancia)
                        If frmfecha.ShowDialog() = DialogResult.OK Then
                            fecha = CDate(frmfecha.Tag)
                            Factura.fecha = fecha
                        End If
                    End If

                    Dim resultado As Boolean = False
                    IniciarTrn()
                    Try
                        PersistirEncabFactura()
                        ' The original number is passed so that the accounting entry recorded
                        ' under the old number can be found and renumbered in the same transaction
                        ' as the header.
                        ModificaComprobanteAsientoFc(nrOriginal)
                        ModificaFiscalLote(.FiscalLoteLinea)

                        gettrn.Commit()
                        resultado = True
                    Catch ex As Exception
                        gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error. " & vbCrLf &
                            ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End Try
                    If resultado Then
                        MessageBox.Show("Los datos se han guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Clearing the line list makes it load again on next access, so it matches
                        ' the saved header.
                        Factura.lst_FacturaLinea = Nothing 'para obligar a que se re-llenen
                        Return True
                    End If
                Else
                    ' Nothing is changed or saved in this branch, and control reaches the final
                    ' Return False.
                    MessageBox.Show($"No se encontro el punto de venta {PtoVtaNuevo} o el {PtoVtaActual} en la sucursal actual", "Atencion")
                End If
            End With
        Else
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes the due date and restores the previous one in memory if saving fails; the dialog is
    ''' shown without ClsPermisos.loadForm, unlike the number edit.
    ''' </summary>
    Public Function ModificarVencimientoFactura() As Boolean
        Dim frm As Form = New FrmIngresar("Indique el vencimiento:", "Vencimiento", CStr(Factura.vencimiento), "F", 0D, True, True)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        Dim Vtoant As Date = Factura.vencimiento
        If frm.ShowDialog = DialogResult.OK Then
            Dim resultado As Boolean
            resultado = False
            Factura.vencimiento = CDate(frm.Tag)

            ' For web-service electronic invoices whose request carries a payment due date, that
            ' date is updated and the stored JSON request in fe_request is serialized again, so it
            ' is persisted with the header.
            If Factura.Pto_vta.v_FEWebService Then
                Dim FE As New factura_electronica(Factura)
                If FE.fe_TieneFchVtoPago Then
                    FE.SetFechaVtoPago(Factura.vencimiento)
                    Factura.fe_request = Newtonsoft.Json.JsonConvert.SerializeObject(FE.FECAERequest)
                End If
            End If
            IniciarTrn()
            Try
                PersistirEncabFactura()

                gettrn.Commit()
                resultado = True
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbCrLf &
                    ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Factura.vencimiento = Vtoant
                Return False
            End Try
            If resultado Then
                MessageBox.Show("Los datos se han guardado correctamente", "Éxito",
                                 MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Saves a new observation together with the flag that decides whether it is printed; the
    ''' Yes/No question defaults to No, which stores 0.
    ''' </summary>
    Public Function ModificarObservacionFactura() As Boolean
        Dim frm As Form = New FrmIngresar("Ingrese una observación:", "Observación", Factura.observacion, "V", 0D, True, True)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        Dim ObservAnterior As String = Factura.observacion
        If frm.ShowDialog() = DialogResult.OK Then
            Dim resultado As Boolean = False
            Factura.observacion = CStr(frm.Tag)
            Dim dialog As DialogResult = MessageBox.Show("¿Desea que la observación se imprima en la factura?", "Mostrar Observasiones", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
            If dialog = DialogResult.Yes Then
                Factura.vAdicImprimirObservaciones = 1
            Else
                Factura.vAdicImprimirObservaciones = 0
            End If

            IniciarTrn()
            Try
                PersistirEncabFactura()

                gettrn.Commit()
                resultado = True
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbCrLf &
                    ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Only the observation text is restored in memory after a failed save.
                Factura.observacion = ObservAnterior
                Return False
            End Try
            If resultado Then
                MessageBox.Show("Los datos se han guardado correctamente", "Éxito",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Applies one date to each selected grid row, in a separate transaction per row, so one
    ''' failure does not undo the rows already committed. Each row's invoice is reloaded by id, and
    ''' Factura is replaced on each pass, so afterwards it holds the last row processed.
    ''' </summary>
    Public Sub ModificarFechaFactura(ByVal filasSeleccionadas As DataGridViewSelectedRowCollection, ByVal FechaSeleccionada As Date)

        Dim frmEspera As New Form
        Dim progreso As New ProgressBar
        Dim mensaje As New Label
        Dim intModificadas As Integer
        Dim intNOModificadas As Integer

        frmEspera = FuncUtiles.FormularioProgreso(progreso, mensaje)
        progreso.Value = 0
        progreso.Maximum = filasSeleccionadas.Count

        frmEspera.Show()
        For Each f As DataGridViewRow In filasSeleccionadas
            progreso.Value += 1
            ' Progress is the rounded percentage of rows handled; with 3 rows it shows 33%, 67%
            ' and 100%.
            mensaje.Text = Round(progreso.Value * 100 / progreso.Maximum).ToString & "%"
            frmEspera.Refresh()

            Factura = New factura
            Factura.FillByfactura(CType(f.DataBoundItem, factura).id, ClsVariablesSesion.Instancia.getConn)
            With Factura
                .fecha = FechaSeleccionada
                ' The due date is made equal to the new date, and the process operation date keeps
                ' the new day but takes its hour, minute and second from FechaHora.
                .vencimiento = .fecha
                .Proceso.fecha_operacion = New DateTime(.fecha.Year, .fecha.Month, .fecha.Day, FechaHora.Hour, FechaHora.Minute, FechaHora.Second)
            End With

            IniciarTrn()
            Try
                ' The process row is updated before the header, inside the same transaction, so
                ' both change or neither does.
                Factura.Proceso.Update(getConn, gettrn)
                PersistirEncabFactura()

                gettrn.Commit()
                intModificadas += 1
            Catch ex As Exception
                gettrn.Rollback()
                MessageBox.Show($"Ha ocurrido un error: {Factura.v_PrefijoTipoNro}" & vbCrLf &
                                ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' A failed row is reported and counted, and the loop continues with the next one.
                intNOModificadas += 1
            End Try
        Next

        frmEspera.Close()
        Dim msg As String = "Finalizó la actualización de fechas:"
        ' With 2 saved and 1 failed, the summary reads " se modificaron 2 facturas | no se
        ' pudieron modificar 1 facturas."; the separator appears only when both counts are above
        ' zero.
        If intModificadas > 0 Then msg &= $" se modificaron {intModificadas} facturas"
        If intModificadas > 0 And intNOModificadas > 0 Then msg &= " | "
        If intNOModificadas > 0 Then msg &= $" no se pudieron modificar {intNOModificadas} facturas"
        msg &= "."

        MessageBox.Show(msg, "Proceso Finalizado", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Returns False without doing anything when the point of sale is not fiscal. A failed printer
    ''' check rolls back and throws to the caller, because it happens before the Try block; later
    ''' failures are caught, rolled back and shown.
    ''' </summary>
    Public Function enviarAFiscal() As Boolean
        '   Caso 3: cambia el numero y mantiene el punto NO fiscal pero pasa a FISCAL --> manda a fiscal 
        With factura
            If .Pto_vta.vEsFiscal Then
                Dim hFiscal As Boolean
                ' This local Fiscal hides the Fiscal property inside this method, so
                ' doFacturaVtaFiscal receives a new ClsFiscal object and not the stored fiscal
                ' row.
                Dim Fiscal As New modFiscal.ClsFiscal
                Me.IniciarTrn()
                ' EPSON_TICKET printers are only checked for presence here, while other brands go
                ' through doFacturaVtaFiscal.
                If .Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                    Dim FiscalEpson As New ClsFiscalEPSONTICKET(.Pto_vta)
                    If Not FiscalEpson.ControlarSiTieneFiscal() Then
                        gettrn.Rollback()
                        Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                    End If
                Else
                    hFiscal = doFacturaVtaFiscal(Fiscal, .Pto_vta.PtoVtaFiscal)
                    If Not hFiscal Then
                        gettrn.Rollback()
                        Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & "Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                    End If
                End If
                Try
                    ' The lot is attached before the invoice is sent, and both share the
                    ' transaction opened above, so a send failure also rolls back the lot line.
                    AsociarLoteFiscal()
                    Dim siEnvioAFiscal As Boolean = True
                    Dim mensajeFiscal As String = ""
                    EnviarFacturaFiscalOElectronica(siEnvioAFiscal, mensajeFiscal)
                    gettrn.Commit()

                    Return True
                Catch ex As Exception
                    gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If
        End With

    End Function

    ''' <summary>
    ''' Works only inside a transaction opened by the caller, because it writes with gettrn. It does
    ''' something only for paid (conciliado) invoices on fiscal points; electronic web-service
    ''' points and non-fiscal points are skipped.
    ''' </summary>
    Public Sub AsociarLoteFiscal()
        With Factura
            If .conciliado Then 'se conciliaria cuando pagas
                If .Pto_vta.vEsFiscal Then
                    If .Pto_vta.v_FEWebService Then
                        '   ---------------------------------------------------------------------------------------------------------
                        '     NO SON NECESARIOS LOS LOTES PARA LAS Facturas Electronicas de WebServices
                        '   ---------------------------------------------------------------------------------------------------------
                    Else
                        '   Impresoras Fiscales no electronicas
                        .FiscalLoteLinea = Nothing
                        ' Reading .id right after clearing the property depends on its getter
                        ' supplying an object again; an existing line with a nonzero id is deleted
                        ' so that a fresh one can be inserted below.
                        If .FiscalLoteLinea.id <> 0 Then
                            .FiscalLoteLinea.Delete(getConn, gettrn)
                            .FiscalLoteLinea = Nothing
                        End If
                        Fiscal = .Pto_vta.PtoVtaFiscal
                        ' A zero id means no printer is configured for the point of sale, and the
                        ' exception aborts the caller's transaction.
                        If Fiscal.id = 0 Then
                            Throw New Exception($"No se pudo identificar la Imporesora Fiscal para el punto de venta: {.Pto_vta.vNro}")
                        End If
                        Dim nroLote As Integer
                        If Fiscal.marca = "EPSON_TICKET" Then
                            Dim FiscalEpson As New ClsFiscalEPSONTICKET(.Pto_vta)
                            ' The lot number follows the last one the printer generated, for the
                            ' invoice type for EPSON_TICKET and the last Z closing for other
                            ' brands; if the last Z closing is 125, the lot is 126.
                            nroLote = FiscalEpson.BuscarUltimoNroGenerado(.tipo, "LOTE") + 1

                        Else
                            nroLote = iFiscal.getUltimoCierreZ + 1
                        End If
                        ' Only lots with no closing date are matched, and a new open lot is
                        ' created and persisted when none has that number.
                        FiscalLote = Fiscal.LotesAbiertos.Find(Function(l) ((l.nro_lote = nroLote) And l.fecha_cierre = Nothing))

                        If FiscalLote Is Nothing OrElse FiscalLote.id = 0 Then
                            FiscalLote = New fiscal_lote
                            With FiscalLote
                                .nro_lote = nroLote
                                .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, usuario).id
                                .fecha_apertura = ClsMain.FechaHora
                                .fiscal_id = Fiscal.id
                            End With
                            PersistirLoteFiscal()
                        End If
                        ' The line links the matching or new lot to this invoice and is inserted
                        ' in the caller's transaction.
                        .FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                        .FiscalLoteLinea.factura_id = .id
                        .FiscalLoteLinea.Insert(getConn, gettrn)
                    End If
                Else
                    'no hago nada porque no requiere fiscal
                    'NO ME GENERES FiscalLoteLinea
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Offers only the current branch's web-service points of sale. The warning mentions the date
    ''' change only when the invoice is older than today, although the date is set to today in any
    ''' case.
    ''' </summary>
    Public Function convertirAFE() As Boolean

        Dim listaPtoVtaFE As List(Of pto_vta) = ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.FindAll(Function(x) x.v_FEWebService)
        Dim frm As Form
        Dim mensaje As String = ""

        If Factura.fecha < ClsMain.FechaHoy Then
            mensaje = " y se cambiará su fecha a HOY"
        End If

        frm = ClsPermisos.loadForm(New FrmIngresar($"La factura Manual se convertirá a Factura Electrónica{mensaje}. Indique el Punto de Venta Electrónico a utilizar:", "Punto de Venta", listaPtoVtaFE, "id", "vNro", ""), True)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)

        If frm.ShowDialog() = DialogResult.OK Then
            With Factura
                .Pto_vta = CType(frm.Tag, pto_vta)
                .pto_vta_id = .Pto_vta.id
                ' The type is recalculated for the company's and client's VAT conditions; the
                ' first suggested type is used, and the current type is kept when none is
                ' returned.
                Dim nuevoTpoFC As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                                                                    Factura.Cliente.iva,
                                                                    False,
                                                                    .Pto_vta.conciliado,
                                                                    True,
                                                                    True).FirstOrDefault
                If nuevoTpoFC IsNot Nothing Then .tipo = nuevoTpoFC
                If .Pto_vta.v_FEWebService Then
                    IniciarTrn()
                    Dim nroFCAnt As String
                    Try
                        nroFCAnt = .nro_factura

                        .fecha = FechaHoy
                        .vencimiento = .fecha

                        ' The electronic send is done before Update, and the log below shows the
                        ' number before and after the conversion.
                        EnviarFacturaFiscalOElectronica(False, "")
                        .Update(getConn, gettrn)

                        ModificaComprobanteAsientoFc(nroFCAnt)

                        ' Only the delivery order of the first line's first delivery-order line
                        ' gets the new number. An invoice with no lines makes First throw, which
                        ' the Catch handles with a rollback.
                        If Factura.lst_FacturaLinea.First.lst_OrdenEntregaLinea.Count > 0 Then
                            Dim oe As New orden_entrega
                            oe.FillByorden_entrega(Factura.lst_FacturaLinea.First.lst_OrdenEntregaLinea.First.orden_entrega_id, getConn)
                            oe.nro_factura = .nro_factura
                            oe.Update(getConn, gettrn)
                        End If
                        Dim descripcionLog As String = $"Convierto Factura Manual a FE: {nroFCAnt} -> {.nro_factura}"
                        Dim nuevolog As New log("CONVERTIR FACTURA MANUAL A ELECTRONICA", "factura", descripcionLog)
                        nuevolog.setAdicional("id", .id)
                        nuevolog.Insert(getConn, gettrn)
                        gettrn.Commit()
                        Return True
                    Catch ex As Exception
                        gettrn.Rollback()
                        MessageBox.Show($"Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End Try
                End If
            End With

        End If

        Return False
    End Function

    ''' <summary>
    ''' Lets the user pick an existing lot for the target point of sale. It only fills the lot and
    ''' invoice ids on Fc.FiscalLoteLinea; the caller saves them later through ModificaFiscalLote.
    ''' </summary>
    Private Function solicitarLoteFiscal(ByRef Fc As factura, ByRef PtoVta As pto_vta) As Boolean
        '   -------------------------------------------------------------------------------------------------------
        '   Cuando se cambia de punto de venta o el numero de factura y se necesita un nuevo Lote Fiscal
        '   solicita que se elija un lote dentro del rango de meses del parametro 'MESES ATRAS LOTE FISCAL'.
        '   Si el lote buscado no aparece, primero debe actualizarse ese parametro para ampliar el rango.
        Dim frm As Form
        Dim parametroTEXT As String = "MESES ATRAS LOTE FISCAL"
        Dim valorMesesRangoFechas As String = parametro.GetValor(parametroTEXT, "1",
            "Cantidad de meses hacia atrás con que se puede tomar un lote fiscal para asignarlo a una factura de venta al modificar su Número.",
            modEntities.ClsEnumerados.Acceso.USUARIO, "VENTA")
        ' A non-numeric parameter falls back to 1, and a positive value is negated so it counts
        ' backwards; "3" becomes -3, which lists lots from three months ago up to today.
        If IsNumeric(valorMesesRangoFechas) = False Then valorMesesRangoFechas = 1
        If CDbl(valorMesesRangoFechas) > 0 Then valorMesesRangoFechas *= -1
        Dim listaLotes = fiscal_lote.FillListByParameters(PtoVta.id, FechaHoy.AddMonths(valorMesesRangoFechas), FechaHoy, 0, 0, False, Nothing)
        ' Lots are listed with the highest lot number first.
        frm = ClsPermisos.loadForm(New FrmIngresar($"Indique el lote fiscal para la factura. Si no encuentra el que necesita, puede ampliar la búsqueda modificando el parámetro '{parametroTEXT}'.", "Lote", listaLotes.OrderByDescending(Function(l) l.nro_lote).ToList, "id", "nro_lote", ""), True)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        'que elija el lote 
        If frm.ShowDialog() = DialogResult.OK Then
            Fc.FiscalLoteLinea.fiscal_lote_id = CType(frm.Tag, fiscal_lote).id
            Fc.FiscalLoteLinea.factura_id = Fc.id
            Return True
        Else
            MessageBox.Show($"Para cambiar a un punto de venta fiscal debe seleccionar un lote", "Atención")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Turns known electronic-invoicing error texts into user guidance; the text is lowercased
    ''' first because Contains compares with case. An empty string means the error is not
    ''' recognized, so the caller can show the original message.
    ''' </summary>
    Public Function getMensajeErrorFacturaElectronica(errorFE As String) As String

        If errorFE.ToLower.Contains("firmando") Then
            Return "Es posible que no esté bien configurado el CERTIFICADO de Facturación Electrónica, o que éste haya vencido. Verifíquelo y vuelva a intentarlo."
        ElseIf errorFE.ToLower.Contains("service unavailable") Or errorFE.ToLower.Contains("error invocando al servicio") Then
            Return "Es posible que no esté funcionando internet o la página de la AFIP. Verifique la conexión o vuelva a intentar más tarde."
        Else
            Return ""
        End If

    End Function

#End Region

End Class
