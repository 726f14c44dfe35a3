' Recalculates and validates the VAT (IVA) of invoice lines, and turns electronic-invoicing error
' text into user messages. RecalcularIVA and ControlarIVA use the same gate: the invoice is
' conciliado, or a non-empty comprobante type other than FACTURA was chosen. So the check applies
' exactly where rates were recalculated. Option Compare Text makes the = and <> string tests below
' case-insensitive.
Option Compare Text
Imports EntidadManager
Imports modEntidad
Imports modEstilos
Imports System.Drawing.Design
Imports modPermisos
Imports modFunciones
Imports modTesoreria
Imports modProduccion
Imports modEntities
Imports Newtonsoft.Json
Imports System.Data.Entity
Imports OfficeOpenXml
Imports modFiscal

Partial Public Class ClsFacturaVta
    Inherits ClsMain
    ''' <summary>
    ''' Shows a friendly message for the first known substring found in msgError. String.Contains is
    ''' ordinal, so these matches stay case-sensitive.
    ''' </summary>
    Public Function controlarMsjErrorFE(msgError As String) As String

        If msgError.Contains("27.440") Then
            MessageBox.Show("Este cliente figura como MiPyMES en Afip, por favor en la solapa característica indique dicha condición.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf msgError.Contains("Para comprobantes de Credito B el tipo de documento del receptor debe ser 80") Then
            MessageBox.Show("Debe configurar correctamente la condición del cliente en la solapa característica.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ElseIf msgError.Contains("Campo CbtesAsoc con tipo invalido") Then
            MessageBox.Show("El tipo del comprobante asociado no es válido. Por favor, revise que la condición del cliente sea correcto y que el tipo de comprobante de la Nota y la Factura sean iguales.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ElseIf msgError.Contains("no autorizado") Then
            ' Authorization failures are shown with their original text.
            MessageBox.Show(msgError)
        Else
            ' Only unmatched errors return an empty string. The other branches fall off the end
            ' and return Nothing, so a caller can tell whether a message was already shown.
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Lines are updated in place, because linea and fl are the same object.
    ''' </summary>
    Public Sub RecalcularIVA(Optional tipoComprobanteSeleccionado As String = "")
        For Each fl In Factura.lst_FacturaLinea
            Dim linea = fl
            If Factura.conciliado OrElse (tipoComprobanteSeleccionado <> "" AndAlso tipoComprobanteSeleccionado <> "FACTURA") Then
                ' The configured default may be a numeric rate or non-numeric text, and each is
                ' handled differently below.
                Dim ivaPredeterminado As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                If fl.Producto.id > 0 Then
                    ' Only the product's calculation entries for the session company are used.
                    linea.iva = fl.Producto.ObtenerIVA(fl.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, DateTime.MinValue, 0, 0)
                    linea.vTipoIvaAdic = linea.vProducto.vTipoIvaAdic

                ElseIf IsNumeric(ivaPredeterminado) Then

                    linea.iva = CDec(ivaPredeterminado)
                End If

                ' A zero rate with an empty type or type "G", or any line tied to a
                ' trabajo_precio, is replaced by the default. For example, with a default of "21",
                ' a product line that gets iva 0 and type "G" ends with iva 21 and type "G".
                Dim actualizarIVA = False
                If linea.iva = 0 Then
                    If String.IsNullOrWhiteSpace(linea.vTipoIvaAdic) OrElse linea.vTipoIvaAdic = "G" Then
                        actualizarIVA = True
                    End If
                End If
                If linea.trabajo_precio_id > 0 Then
                    actualizarIVA = True
                End If
                If actualizarIVA Then
                    If IsNumeric(ivaPredeterminado) Then
                        linea.iva = CDec(ivaPredeterminado)
                        linea.vTipoIvaAdic = "G"
                    Else
                        ' A non-numeric default is stored as the line's type and iva is left
                        ' unchanged.
                        linea.vTipoIvaAdic = ivaPredeterminado
                    End If

                End If
            Else
                ' Outside the gate, lines carry no VAT.
                linea.iva = 0
                linea.vTipoIvaAdic = ""
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stops at the first offending line, shows one message and returns False.
    ''' </summary>
    Public Function ControlarIVA(Optional tipoComprobanteSeleccionado As String = "") As Boolean
        If Factura.conciliado OrElse (tipoComprobanteSeleccionado <> "" AndAlso tipoComprobanteSeleccionado <> "FACTURA") Then
            ' Type "C" invoices are exempt from the zero-rate check.
            If Factura.tipo <> "C" Then
                For Each fl In Factura.lst_FacturaLinea
                    If fl.iva = 0 Then
                        If String.IsNullOrWhiteSpace(fl.vTipoIvaAdic) OrElse fl.vTipoIvaAdic = "G" Then
                            MessageBox.Show("Existen líneas de la Factura cuyo IVA es cero.")
                            Return False
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Runs the same zero-rate check on the separate product and warranty invoices. Each is gated
    ''' only by its own conciliado flag, and the product invoice is checked first.
    ''' </summary>
    Public Function ControlarIVAFactGarantiaSeparada() As Boolean
        If FacturaDeProductos.conciliado Then
            If FacturaDeProductos.tipo <> "C" Then
                For Each fl In FacturaDeProductos.lst_FacturaLinea
                    If fl.iva = 0 Then
                        If String.IsNullOrWhiteSpace(fl.vTipoIvaAdic) OrElse fl.vTipoIvaAdic = "G" Then
                            MessageBox.Show("Existen líneas de la Factura de Productos cuyo IVA es cero.")
                            Return False
                        End If
                    End If
                Next
            End If
        End If

        ' Reached only if the product invoice passed or was not checked.
        If FacturaDeGarantias.conciliado Then
            If FacturaDeGarantias.tipo <> "C" Then
                For Each fl In FacturaDeGarantias.lst_FacturaLinea
                    If fl.iva = 0 Then
                        If String.IsNullOrWhiteSpace(fl.vTipoIvaAdic) OrElse fl.vTipoIvaAdic = "G" Then
                            MessageBox.Show("Existen líneas de la Factura de Garantías cuyo IVA es cero.")
                            Return False
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function

End Class
