' Chooses the return deposit when an invoice or pre-invoice is voided, and sends fiscal printer
' work to a driver picked by brand. Each fiscal method reads the brand from the point of sale it
' is given, or else from the first point of sale of the branch that is flagged fiscal. It then
' builds a new HASAR form or EPSON ticket object for that single call. Errors are either rethrown
' as a plain Exception that keeps only the message, or shown in a MessageBox, in which case the
' method returns False. Under Option Compare Text the Select Case matches ignore letter case.
Option Compare Text

Imports modEntities
Imports System.Windows.Forms
Imports modEntidad
Imports modFunciones
Imports System.Linq
Imports modPermisos
Imports modRecursos
Imports modEstilos
Imports modFiscal


Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Returns False only when the user cancels the deposit dialog; depAdicional is set only when a
    ''' dialog is shown and confirmed. With an associated delivery order, the reserved-stock deposit
    ''' comes from the branch parameter DEPOSITO RESERVADOS, with "51" as its default. That deposit
    ''' must be one of the branch's deposits, or an exception is thrown.
    ''' </summary>
    Private Function anularFacSinOTAsociada(ByRef depAdicional As deposito, ByRef estadoOrdenTrabajo As String, ordenEntregaAsociada As Boolean, lstDeposito As List(Of deposito)) As Boolean
        If ordenEntregaAsociada Then
            Dim dv_OrdenTrabajo = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)

            If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(o) o.id = dv_OrdenTrabajo) Then
                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
            End If

            dv_OrdenTrabajo = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(o) o.id = dv_OrdenTrabajo).id


            ' The dialog opens only when no invoice line lies outside the reserved deposit, which
            ' is also the case for an empty line list. For example, if both lines are in the
            ' reserved deposit the user is asked; if one line is in another deposit, True is
            ' returned and depAdicional stays as passed.
            If Not Factura.lst_FacturaLinea.Exists(Function(o) o.dep.id <> dv_OrdenTrabajo) Then
                Dim DepositoDevoluciones As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")
                If DepositoDevoluciones.ShowDialog = DialogResult.OK Then
                    ' The deposit the user picks is read from the form's Tag.
                    depAdicional = CType(DepositoDevoluciones.Tag, deposito)
                Else
                    Return False
                End If
            End If
        Else
            ' Without an associated delivery order the user is always asked for the return
            ' deposit.
            Using DepositoDevoluciones As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")

            If DepositoDevoluciones.ShowDialog = DialogResult.OK Then
                depAdicional = CType(DepositoDevoluciones.Tag, deposito)
            Else
                Return False
            End If
            End Using
        End If
        Return True
    End Function


    ''' <summary>
    ''' Always asks for the return deposit and applies the session style to the dialog before
    ''' showing it. Cancelling returns False and leaves depAdicional unchanged.
    ''' </summary>
    Private Function anularPrefacSinOTAsociada(ByRef depAdicional As deposito, lstDeposito As List(Of deposito)) As Boolean
        Using DepositoDevoluciones As New FrmIngresar("Ingrese el depósito de devolución de la mercadería.", "Depósito", lstDeposito, "id", "v_NombreDesc", "")

        ClsEstilo.AplicarEstilo(DepositoDevoluciones, ClsVariablesSesion.Instancia)

        If DepositoDevoluciones.ShowDialog = DialogResult.OK Then
            depAdicional = CType(DepositoDevoluciones.Tag, deposito)
        Else
            Return False
        End If
        End Using
        Return True
    End Function


    ''' <summary>
    ''' The invoice is stored on the instance before AnularFactura(0) runs, because that call
    ''' receives only the numeric argument. Without the "ANULAR ORDEN BENEFICIO" permission, False
    ''' is returned and nothing is voided.
    ''' </summary>
    Public Function AnularFacturaOrdenBeneficio(factura As factura) As Boolean

        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR ORDEN BENEFICIO", True, "", "Creado dinamicamente, agregar descripcion") Then
            Me.Factura = factura
            Return AnularFactura(0)
        Else
            Return False
        End If

    End Function

    Public Sub IniciarComunicacionFiscal(iniciar As Boolean)
        Try
            ' First throws when no point of sale of the branch is flagged fiscal; the Catch below
            ' turns that into a plain Exception with the same message.
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal.ToUpper
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    ' Only EPSON_TICKET opens or closes communication, according to iniciar; the
                    ' HASAR_FORM branch only builds its object.
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    EpsonTicket.InicializarFinalizar(iniciar)
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the printer of the first fiscal point of sale is present, through the
    ''' driver's ControlarSiTieneFiscal.
    ''' </summary>
    Public Function ControlarExistenciaFiscal() As Boolean
        Try
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal.ToUpper
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm
                    Return HasarForm.ControlarSiTieneFiscal()
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    Return EpsonTicket.ControlarSiTieneFiscal
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as ControlarExistenciaFiscal: both call ControlarSiTieneFiscal on the same
    ''' driver.
    ''' </summary>
    Public Function ControlarEstadoFiscal() As Boolean
        Try
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal.ToUpper
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm
                    Return HasarForm.ControlarSiTieneFiscal()
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    Return EpsonTicket.ControlarSiTieneFiscal
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Public Function TratarDeCancelar() As Boolean
        Dim HasarForm As ClsFiscalHasarForm
        Try
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            ' No second ToUpper is needed here, because the brand was already uppercased when it
            ' was read.
            Select Case MarcaImpresoraFiscal
                Case "HASAR_FORM"
                    HasarForm = New ClsFiscalHasarForm()
                    Try
                        ' Only HASAR_FORM attempts to cancel pending documents. A failure during
                        ' the cancel returns False, while a failure while reading the brand is
                        ' rethrown.
                        HasarForm.HasarForm.TratarDeCancelarTodo()
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try

                Case "HASAR_TICKET"

                Case "EPSON_FORM"

            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compares the printer clock with the system clock. Any error is shown to the user and gives
    ''' False instead of being thrown.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean

        Try
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal.ToUpper
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm
                    Return HasarForm.HoraIgualAlSistema()
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    Return EpsonTicket.HoraIgualAlSistema
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

    Public Sub ImprimirFiscal(PtoVta As pto_vta, Optional nroFiscalRef As Integer = 0)
        Try
            ' Uses the brand of the point of sale passed in, not the first fiscal one of the
            ' branch.
            Dim MarcaImpresoraFiscal As String = PtoVta.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm()
                    ' Equals compares ordinally, so the text of tipo_factura must match exactly; a
                    ' HASAR document whose type is neither VENTA nor NOTA DE CREDITO prints
                    ' nothing. A credit note passes nroFiscalRef, which defaults to 0.
                    If Factura.tipo_factura.Equals("VENTA") Then
                        HasarForm.ImprimirFacturaCantidad(Factura)
                    ElseIf Factura.tipo_factura.Equals("NOTA DE CREDITO") Then

                        HasarForm.ImprimirNotaCreditoCantidad(Factura, nroFiscalRef)
                    End If
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    ' The EPSON ticket driver receives the invoice whatever its tipo_factura.
                    EpsonTicket.GenerarDocumentoFiscalCantidad(Factura)
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Public Function SiguienteNroFiscal(PtoVta As pto_vta) As Integer
        Try
            Dim MarcaImpresoraFiscal As String = PtoVta.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal
                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm()
                    ' The next number is the last one the printer generated for this letter and
                    ' document type, plus one; for example, a last number of 1234 gives 1235.
                    Return HasarForm.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    Return EpsonTicket.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function CierreFiscalZ() As Boolean
        Try
            Dim MarcaImpresoraFiscal As String = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pv) pv.vEsFiscal).First.PtoVtaFiscal.marca.ToUpper
            Select Case MarcaImpresoraFiscal.ToUpper

                Case "HASAR_FORM"
                    Dim HasarForm As New ClsFiscalHasarForm()
                    ' HASAR returns the result of its own Z close, using the session data.
                    Return HasarForm.CierreZ(ClsVariablesSesion.Instancia)
                Case "HASAR_TICKET"
                Case "EPSON_FORM"
                Case "EPSON_TICKET"
                    Dim EpsonTicket As New ClsFiscalEPSONTICKET
                    ' EPSON reports success whenever CierreZ returns without throwing. Errors from
                    ' either brand are shown in a MessageBox and give False.
                    EpsonTicket.CierreZ()
                    Return True
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

End Class
