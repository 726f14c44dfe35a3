' Assigns and checks the VAT rate of invoice lines, and turns electronic-invoicing error text into
' warnings for the user. RecalcularIVA fills in each line's rate and additional VAT type.
' ControlarIVA then rejects the invoice if any line still has a zero rate with an empty or "G"
' type, using the same gating condition. ControlarIVAFactGarantiaSeparada applies that rule to the
' separate products and guarantees invoices. Option Compare Text makes the = and <> comparisons
' case-insensitive, so "factura" counts as "FACTURA".
Option Compare Text
Imports modEntities
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' Matches the error text by substring and shows a warning for each known case; msg is assigned
    ''' only when nothing matches, and then to an empty string.
    ''' </summary>
    Public Function controlarMsjErrorFE(msgError As String) As String


        Dim msg As String

        If msgError.Contains("27.440") Then
            MessageBox.Show("Este cliente figura como MiPyMES en Afip, por favor en la solapa característica indique dicha condición.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf msgError.Contains("Para comprobantes de Credito B el tipo de documento del receptor debe ser 80") Then
            MessageBox.Show("Debe configurar correctamente la condición del cliente en la solapa característica.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf msgError.Contains("Campo CbtesAsoc con tipo invalido") Then

            MessageBox.Show("El tipo del comprobante asociado no es válido. Por favor, revise que la condición del cliente sea correcto y que el tipo de comprobante de la Nota y la Factura sean iguales.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ElseIf msgError.Contains("no autorizado") Then

            ' For authorization errors the service text is shown unchanged.
            MessageBox.Show(msgError)
        Else

            msg = ""
        End If

        Return msg

    End Function


    Public Sub RecalcularIVA(Optional tipoComprobanteSeleccionado As String = "")

        Dim ivaPorDefecto As String

        For Each item In Factura.lst_FacturaLinea
            With item

                ' Lines get a rate only for reconciled invoices or when a type other than FACTURA
                ' is chosen; an empty type means no choice, so an unreconciled invoice falls to
                ' the Else and is cleared.
                If Factura.conciliado OrElse (tipoComprobanteSeleccionado <> "" AndAlso tipoComprobanteSeleccionado <> "FACTURA") Then


                    ivaPorDefecto = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                    ' The rate comes from the product's calculation rows filtered to the session's
                    ' company; an id of zero or less is handled as a service.
                    If item.Producto.id > 0 Then

                        'si es un producto  
                        .iva = item.Producto.ObtenerIVA(item.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True)

                        .vTipoIvaAdic = .vProducto.vTipoIvaAdic

                    Else
                        'si es un servicio
                        If IsNumeric(ivaPorDefecto) Then
                            .iva = ivaPorDefecto
                        End If

                    End If

                    Dim esServicioSoftland As Boolean = False

                    ' This is the same zero-rate test ControlarIVA rejects, so these lines would
                    ' fail without the default.
                    If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then
                        esServicioSoftland = True
                    End If

                    ' A line with a trabajo_precio_id always takes the default, even when the
                    ' product gave a rate.
                    If .trabajo_precio_id > 0 Then
                        esServicioSoftland = True
                    End If

                    If esServicioSoftland Then


                        ' For example, a default of "21" sets iva to 21 and the type to "G"; a
                        ' non-numeric default becomes the additional type and iva is left as it
                        ' was.
                        If IsNumeric(ivaPorDefecto) Then
                            .iva = ivaPorDefecto
                            .vTipoIvaAdic = "G"
                        Else
                            .vTipoIvaAdic = ivaPorDefecto
                        End If

                    End If

                Else
                    .iva = 0
                    .vTipoIvaAdic = ""
                End If

            End With

        Next

    End Sub

    Public Function ControlarIVA(Optional tipoComprobanteSeleccionado As String = "") As Boolean
        If Factura.conciliado OrElse (tipoComprobanteSeleccionado <> "" AndAlso tipoComprobanteSeleccionado <> "FACTURA") Then


            ' Type "C" invoices skip the check; the first offending line stops it.
            If Factura.tipo <> "C" Then
                For Each item In Factura.lst_FacturaLinea
                    With item
                        If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then

                            MessageBox.Show("Existen líneas de la Factura cuyo IVA es cero.")

                            Return False
                        End If
                    End With
                Next
            End If
        End If

        Return True
    End Function


    Public Function ControlarIVAFactGarantiaSeparada() As Boolean

        ' Products are checked before guarantees, so only the first failure is shown; each invoice
        ' is checked only when reconciled.
        If FacturaDeProductos.conciliado Then
            If FacturaDeProductos.tipo <> "C" Then
                For Each item In FacturaDeProductos.lst_FacturaLinea
                    With item
                        If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then

                            MessageBox.Show("Existen líneas de la Factura de Productos cuyo IVA es cero.")

                            Return False
                        End If
                    End With
                Next
            End If
        End If

        If FacturaDeGarantias.conciliado Then
            If FacturaDeGarantias.tipo <> "C" Then
                For Each item In FacturaDeGarantias.lst_FacturaLinea
                    With item
                        If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then

                            MessageBox.Show("Existen líneas de la Factura de Garantías cuyo IVA es cero.")

                            Return False
                        End If
                    End With
                Next
            End If
        End If

        Return True
    End Function


End Class
