' Keeps a sales invoice in step with its fiscal printer and asks for the return warehouse when an
' invoice is annulled. Most methods take the branch's first point of sale flagged as fiscal and
' read its printer brand in upper case. They then hand the work to a HASAR form class or an EPSON
' ticket class; other brands fall through and do nothing. The annulment helpers show a FrmIngresar
' warehouse picker, pass the chosen deposit back ByRef and return False when the user cancels.
' ConciliarFacturaPrueba moves every line of the current invoice to one VAT rate, sends the
' invoice, and then saves the invoice and its related records with the shared connection and
' transaction.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data
Imports modEntidad
Imports modEntities
Imports modVentas.modVentas
Imports modLogistica
Imports modFunciones
Imports modEstilos
Imports modFiscal
Imports Newtonsoft.Json
Imports modTarjeta
Imports Telerik.Reporting
Imports Telerik.ReportViewer.WinForms
Imports System.Windows.Forms
Imports modReportes
Imports modProduccion
Imports modStock
Imports modComunicacion
Imports EPPlus.Core.Extensions
Imports EPPlus.Table.PivotTable
Imports modEcom
Imports modCuentas

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Returns True with depAdicional set or left unchanged, or False if the user cancels the
    ''' picker; estadoOrdenTrabajo is not read here.
    ''' </summary>
    Private Function anularFacSinOTAsociada(ByRef depAdicional As deposito, ByRef estadoOrdenTrabajo As String, ordenEntregaAsociada As Boolean, lstDeposito As List(Of deposito)) As Boolean

        If ordenEntregaAsociada Then

            ' When the invoice came from a delivery order, goods may already sit in the
            ' reserved-stock deposit named by this branch parameter.
            Dim depos_res As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)

            ' The parameter holds a deposit's v_CodigoSist, so a value that matches no branch
            ' deposit stops the annulment before any dialog opens.
            If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.v_CodigoSist = depos_res) Then
                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine &
                                   "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
            End If
            ' Swaps the system code for that deposit's id, still as a string, because line
            ' deposits are compared by id.
            depos_res = CStr(ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(x) x.v_CodigoSist = depos_res).id)
            ' Asks for a deposit only if no line has a delivery-order line in the reserved
            ' deposit; for example, if the reserved deposit has id 7 and some line's deposito_id
            ' is 7, there is no prompt and depAdicional stays as passed in.
            If Not Factura.lst_FacturaLinea.Exists(Function(y) Not y.ordenEntregaLinea Is Nothing AndAlso y.ordenEntregaLinea.deposito_id <> 0 AndAlso y.ordenEntregaLinea.deposito_id.ToString = depos_res) Then
                Dim frmIngresar As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")
                If frmIngresar.ShowDialog = DialogResult.OK Then
                    depAdicional = frmIngresar.Tag
                Else
                    Return False
                End If
            End If
        Else
            ' Without a delivery order the user must always pick a deposit; Using disposes the
            ' form even on the early Return False.
            Using frmIngresar As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")
            If frmIngresar.ShowDialog = DialogResult.OK Then
                depAdicional = frmIngresar.Tag
            Else : Return False
            End If
            End Using
        End If

        Return True

    End Function

    ''' <summary>
    ''' Always prompts for a deposit; the branch style is applied to the form before it is shown.
    ''' </summary>
    Private Function anularPrefacSinOTAsociada(ByRef depAdicional As deposito, lstDeposito As List(Of deposito)) As Boolean
        Dim frmIngresar As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")
        Using frmI_2 As Form = frmIngresar
        ClsEstilo.AplicarEstilo(frmI_2, ClsVariablesSesion.Instancia)
        frmIngresar = DirectCast(frmI_2, FrmIngresar)
        If frmIngresar.ShowDialog = DialogResult.OK Then
            depAdicional = frmIngresar.Tag
        Else : Return False
        End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Without the ANULAR ORDEN BENEFICIO permission, returns False and leaves Me.Factura
    ''' unchanged; otherwise the given invoice becomes the current one before AnularFactura(0) runs
    ''' on it.
    ''' </summary>
    Public Function AnularFacturaOrdenBeneficio(ByVal factura As factura) As Boolean
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR ORDEN BENEFICIO", True, "", "Creado dinamicamente, agregar descripcion") Then
            Me.Factura = factura
            Return Me.AnularFactura(0)
        Else : Return False
        End If
    End Function

    Public Sub IniciarComunicacionFiscal(ByVal iniciar As Boolean)

        Try
            ' First throws when the branch has no fiscal point of sale; the Catch turns that into
            ' a plain Exception that carries only the message.
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim ifiscal As New ClsFiscalHasarForm

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then

                ' Only the EPSON ticket printer is opened or closed here, depending on iniciar.
                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET
                ifiscal.InicializarFinalizar(iniciar)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' For HASAR form and EPSON ticket, returns whether the printer responds; for other brands it
    ''' reaches End Function and returns False.
    ''' </summary>
    Public Function ControlarExistenciaFiscal() As Boolean

        Try
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim ifiscal As New ClsFiscalHasarForm
                Return ifiscal.ControlarSiTieneFiscal()

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then

                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET
                Return ifiscal.ControlarSiTieneFiscal()

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Does the same brand check and the same ControlarSiTieneFiscal call as
    ''' ControlarExistenciaFiscal.
    ''' </summary>
    Public Function ControlarEstadoFiscal() As Boolean

        Try
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim ifiscal As New ClsFiscalHasarForm
                Return ifiscal.ControlarSiTieneFiscal()

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then

                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET
                Return ifiscal.ControlarSiTieneFiscal()

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only the HASAR form printer is told to cancel its open documents; for other brands the
    ''' method returns False.
    ''' </summary>
    Public Function TratarDeCancelar() As Boolean

        Try
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim i As New ClsFiscalHasarForm
                Try
                    i.HasarForm.TratarDeCancelarTodo()
                    Return True
                Catch ex2 As Exception
                    Return False
                End Try

            ElseIf puntoFiscal = "HASAR_TICKET" Then


            ElseIf puntoFiscal = "EPSON_FORM" Then


            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other printer checks, errors are shown to the user and reported as False instead
    ''' of being rethrown.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean

        Try
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim i As New ClsFiscalHasarForm
                Return i.HoraIgualAlSistema()

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then

                Dim i As New modFiscal.ClsFiscalEPSONTICKET
                Return i.HoraIgualAlSistema()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The printer brand comes from the point of sale passed in, not from the branch's first fiscal
    ''' one.
    ''' </summary>
    Public Sub ImprimirFiscal(PtoVta As pto_vta, Optional nroFiscalRef As Integer = 0)
        Try
            Dim listPtoVtaVenta As New Dictionary(Of String, String)

            Dim puntoFiscal As String = PtoVta.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim ifiscal As New ClsFiscalHasarForm
                ' HASAR prints only VENTA invoices and NOTA DE CREDITO credit notes; a credit note
                ' also carries nroFiscalRef, which is 0 when the caller omits it.
                If Factura.tipo_factura.Equals("VENTA") Then
                    ifiscal.ImprimirFacturaCantidad(Factura)
                ElseIf Factura.tipo_factura.Equals("NOTA DE CREDITO") Then
                    ifiscal.ImprimirNotaCreditoCantidad(Factura, nroFiscalRef)
                End If

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then
                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET

                ' The EPSON ticket path sends every invoice type to the same method.
                ifiscal.GenerarDocumentoFiscalCantidad(Factura)

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Asks the printer for the last number it issued for this letter and invoice type and adds
    ''' one, so a last number of 1234 gives 1235.
    ''' </summary>
    Public Function SiguienteNroFiscal(PtoVta As pto_vta) As Integer

        Try
            Dim listPtoVtaVenta As New Dictionary(Of String, String)

            Dim puntoFiscal As String = PtoVta.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then

                Dim ifiscal As New ClsFiscalHasarForm
                Return ifiscal.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then
                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET

                Return ifiscal.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The HASAR close takes its result from the printer call, while the EPSON close returns True
    ''' once CierreZ returns without an exception.
    ''' </summary>
    Public Function CierreFiscalZ() As Boolean
        Try
            Dim puntoFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal = True).First.PtoVtaFiscal.marca.ToUpper()

            If puntoFiscal = "HASAR_FORM" Then
                Dim ifiscal As New ClsFiscalHasarForm
                Return ifiscal.CierreZ(modEntities.ClsVariablesSesion.Instancia)

            ElseIf puntoFiscal = "HASAR_TICKET" Then

            ElseIf puntoFiscal = "EPSON_FORM" Then

            ElseIf puntoFiscal = "EPSON_TICKET" Then

                Dim ifiscal As New modFiscal.ClsFiscalEPSONTICKET()

                ifiscal.CierreZ()
                Return True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Nothing in a Boolean function becomes False, so a failed close shows a message and
            ' reads as not done.
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' nroFacturaAnterior is used only in the log text that records the old and new invoice
    ''' numbers.
    ''' </summary>
    Public Sub ConciliarFacturaPrueba(nroFacturaAnterior As String)

        Try
            Dim Facturatmp As factura = Factura
            Dim tienePtoVtaFiscal As Boolean


            Facturatmp.conciliado = True 'Los datos fiscales se imprimen y tienen que enviarse al contador
            ' The conciliated invoice is dated today and falls due the same day.
            Facturatmp.fecha = FechaHoy
            Facturatmp.vencimiento = Facturatmp.fecha


            'recalcula los ivas de las líneas modificados por NC.
            For Each fl As factura_linea In Facturatmp.lst_FacturaLinea
                ' Product lines take their VAT from the product's calculation rules; service lines
                ' copy the service's rate and extra type; other lines keep what they had.
                If fl.producto_id > 0 Or fl.producto_stk_id > 0 Then
                    fl.iva = fl.vProducto.ObtenerIVA(fl.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                    fl.vTipoIvaAdic = fl.vProducto.vTipoIvaAdic
                ElseIf fl.servicio_id > 0 Then
                    fl.iva = fl.Servicio.iva
                    fl.vTipoIvaAdic = fl.Servicio.vTipoIvaAdic
                End If
                'Verifica si hay algún iva que sea 0 y, si lo hay, lo modifica por el iva que viene de la configuración
                Dim flEsIva_0 As Boolean = False

                ' A zero rate counts as unset only when the extra type is blank or G; lines with a
                ' labor price are always sent to the default.
                If fl.iva = 0 Then
                    If String.IsNullOrWhiteSpace(fl.vTipoIvaAdic) OrElse
                            fl.vTipoIvaAdic = "G" Then
                        flEsIva_0 = True
                    End If
                End If

                If fl.trabajo_precio_id > 0 Then
                    flEsIva_0 = True
                End If

                If flEsIva_0 Then
                    ' A numeric default such as "21" sets rate 21 with type G; a non-numeric
                    ' default is stored as the extra type and the rate stays as it was.
                    Dim ivaConfig As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO()

                    If IsNumeric(ivaConfig) Then
                        fl.iva = CDec(ivaConfig)
                        fl.vTipoIvaAdic = "G"
                    Else
                        fl.vTipoIvaAdic = ivaConfig
                    End If

                End If
            Next

            ' Modificación para capturar los grupos de renglones que tienen distinta tasa de IVA
            Dim grupos = (From fl In Factura.lst_FacturaLinea
                          Group By fl.iva, fl.vTipoIvaAdic Into montoIva = Sum(fl.v_montoIvaPeso - fl.v_iva_bonificacion),
                                                                montoBruto = Sum(fl.v_Subtotal)
                          Select iva, montoIva, montoBruto, vTipoIvaAdic
                          Where montoBruto > 0
                          Order By montoBruto Descending
                          Select iva, montoIva, montoBruto, vTipoIvaAdic).ToList

            ' Groups are ordered by gross subtotal, largest first, and groups whose gross is zero
            ' or less are dropped. With 21%/G at 1000 and 10.5%/G at 300, every line becomes
            ' 21%/G.
            If Not grupos Is Nothing AndAlso grupos.Any Then
                For Each fl In Facturatmp.lst_FacturaLinea.FindAll(Function(x) Not (x.iva = grupos.First.iva AndAlso x.vTipoIvaAdic = grupos.First.vTipoIvaAdic))
                    fl.iva = grupos.First.iva
                    fl.vTipoIvaAdic = grupos.First.vTipoIvaAdic
                Next
            End If

            ' Recalculo los importes de impuestos por renglón
            Me.RecalcularImpuestos(Me.Factura, False)
            ' Both tax passes run after the lines share one rate, so the amounts they compute
            ' match the rate that is sent.
            Me.RecalcularImpuestos(Me.Factura, True)

            'calculo de fiscal
            Dim Concilio As Boolean = False 'PARA QUE TOME EL NUMERO DE PROCESO POS
            Dim msg As String = ""

            ' The invoice is sent with Concilio set to False, as the comment above notes, and the
            ' number it holds afterwards is the one written to the process and to the log.
            EnviarFacturaFiscalOElectronica(Concilio, msg)


            ' Every save below uses the same getConn connection and gettrn transaction.
            Facturatmp.Update(getConn, gettrn)

            For Each pg As pago In Facturatmp.lst_Pago
                ' The payments are pointed at the current invoice before it is saved.
                pg.Factura = Factura
            Next
            Facturatmp.Proceso.comprobante = Facturatmp.nro_factura
            Facturatmp.Proceso.Update(getConn, gettrn)

            For Each fl As factura_linea In Factura.lst_FacturaLinea
                fl.Update(getConn, gettrn)
            Next

            tienePtoVtaFiscal = Facturatmp.Pto_vta.vEsFiscal
            Dim tieneFiscalWS As Boolean = Facturatmp.Pto_vta.v_FEWebService

            iFiscal.ControlarSiTieneFiscal(Facturatmp.Pto_vta.PtoVtaFiscal)

            ' A fiscal lot line is added only for a fiscal point of sale that does not use the
            ' electronic-invoice web service; it is linked to the current lot and marked N.
            If (tienePtoVtaFiscal = True And tieneFiscalWS = False) Then

                Facturatmp.FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                Facturatmp.FiscalLoteLinea.factura_id = Facturatmp.id
                Facturatmp.FiscalLoteLinea.EstadoFila = "N"c
                ModificaFiscalLote(Facturatmp.FiscalLoteLinea) 'insert N° fiscal
            End If
            ReAsiento() ''RE GENERAAAA NO PUEDE EXISTIR 2 ASIENTOS

            ' The first line's delivery-order lines decide whether the delivery note gets the new
            ' invoice number; an invoice with no lines makes First throw, and the Catch below
            ' rethrows that.
            If (Facturatmp.lst_FacturaLinea.First.lst_OrdenEntregaLinea.Count > 0) Then
                Dim nota_entrega_new As New orden_entrega
                ' The note is loaded with the connection only, while its update joins the open
                ' transaction.
                nota_entrega_new.FillByorden_entrega(Factura.lst_FacturaLinea.First.lst_OrdenEntregaLinea.First.orden_entrega_id, getConn)
                nota_entrega_new.nro_factura = Facturatmp.nro_factura
                nota_entrega_new.Update(getConn, gettrn)
            End If


            ' Produces a message such as "Concilio Factura: old -> new", logged under the invoice
            ' id.
            msg = "Concilio Factura: " & nroFacturaAnterior & " -> " & Facturatmp.nro_factura
            Dim l2 As New log("CONCILIAR FACTURA PRUEBA", "factura", msg)
            l2.setAdicional("id", CStr(Facturatmp.id))
            l2.Insert(getConn, gettrn)

            ' Journal entries get the new voucher number and the point of sale's conciliado flag
            ' only when a warranty invoice with a non-zero id is linked.
            If Me.Factura.FacturaGarantia IsNot Nothing AndAlso Me.Factura.FacturaGarantia.id <> 0 Then
                For Each libDiario As libro_diario In Facturatmp.v_LstLibroDiarioComprobanteEntidad
                    libDiario.comprobante = Facturatmp.nro_factura
                    libDiario.conciliado = Facturatmp.Pto_vta.conciliado
                    libDiario.InsertUpdate(getConn, gettrn)
                Next
            End If

            Facturatmp = Nothing

        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception with the same message text, with no
            ' other handling in this method.
            Throw New Exception(ex.Message)
        End Try
    End Sub

End Class
