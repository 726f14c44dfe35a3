' Handlers on the customer invoice form that decide whether the invoice may be issued to a final
' consumer, check the customer's tax and required data, and append product property values from
' the grid's grouped lines to the observation text. adecuarConsumidorFinal sets the checkbox from
' the reconciliation flag, invoice letter, a configured amount limit and invoice kind. Ticking or
' unticking the checkbox runs the same check as leaving it, which needs a valid IVA condition when
' it is unticked. Editing the customer reloads it, puts it on the invoice and checks its required
' data again. Option Compare Text makes string comparisons such as cbxTipo.Text = "A"
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEntidad
Imports modPermisos
Imports modStock

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Acts only when exactly one row is selected. After the dialog returns OK, it appends each
    ''' property value whose visibility is an empty string, one per line.
    ''' </summary>
    Private Sub BtnVerAgrupacion_Click(sender As Object, e As EventArgs) Handles btnVerAgrupacion.Click
        If dgvLineas.SelectedRows.Count() = 1 Then
            Dim lineaAg As producto_stk
            Dim lst_producto_stk As New List(Of producto_stk)
            ' DataBoundItem is typed Object, so lstLineas is resolved late, at run time, and each
            ' invoice line yields one producto_stk.
            Dim lst_Lineas As List(Of factura_linea) = dgvLineas.CurrentRow.DataBoundItem.lstLineas
            lst_producto_stk = lst_Lineas.Select(Function(fl) fl.Producto_stk).ToList
            If Not lst_producto_stk Is Nothing AndAlso lst_producto_stk.Count <> 0 Then
                Using dlgDetField As New DlgProductoStkDetallePropiedades(lst_producto_stk, True)
                dlgDetField.CargarListaProductoStk(lst_producto_stk, False)
                If dlgDetField.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    For Each lineaAg In lst_producto_stk
                        For Each pps As propiedad_producto_stk In lineaAg.lst_PropiedadProducto_stk.Where(Function(p) p.Propiedad.visibilidad = "").Select(Function(p) p).ToList
                            txtObservacion.Text += pps.valor + vbCrLf
                        Next
                    Next
                End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks every grid row and appends "name: value" for each property of each product, with no
    ''' visibility filter, so repeated clicks append the same text again.
    ''' </summary>
    Private Sub BtnCopiarPropProductos_Click(sender As Object, e As EventArgs) Handles btnCopiarPropProductos.Click
        For Each linea As DataGridViewRow In dgvLineas.Rows
            Dim lineaAg As producto_stk
            Dim lst_producto_stk As New List(Of producto_stk)
            Dim lst_Lineas As List(Of factura_linea) = linea.DataBoundItem.lstLineas
            lst_producto_stk = lst_Lineas.Select(Function(fl) fl.Producto_stk).ToList
            For Each lineaAg In lst_producto_stk
                For Each pps As propiedad_producto_stk In lineaAg.lst_PropiedadProducto_stk
                    txtObservacion.Text += pps.Propiedad.nombre + ": " + pps.valor + vbCrLf
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Closes the form as soon as it is first displayed when cerrarPantalla is set.
    ''' </summary>
    Private Sub FrmFacturaCliente_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If cerrarPantalla Then
            Me.Close()
        End If
    End Sub


    Private Sub adecuarConsumidorFinal()
        If Cls.Factura.conciliado Then
            If cbxTipo.Text = "A" Then
                chkConsumidorFinal.Checked = False
                chkConsumidorFinal.Enabled = False
                ToolTip1.SetToolTip(lblConsumidorFinal, "Las facturas A no pueden ser a Consumidor Final")
            Else
                ' The parameter defaults to 0, and the code treats 0 as no limit.
                Dim limite As String = parametro.GetValor("LIMITE CONSUMIDOR FINAL", 0, "Facturas de importe menor a este límite pueden ser a Consumidor Final, pero facturas mayores deben identificar al cliente.")
                ' Example: with limit "5000" and a total of 6000 the checkbox is locked off. A
                ' non-numeric or zero limit skips this branch.
                If IsNumeric(limite) AndAlso Val(limite) > 0 AndAlso Cls.Factura.v_TotalFactura > Val(limite) Then
                    chkConsumidorFinal.Checked = False
                    chkConsumidorFinal.Enabled = False
                    ToolTip1.SetToolTip(lblConsumidorFinal, "Las facturas mayores a " + String.Format("{0:c}", Val(limite)) + " no pueden ser a Consumidor Final")
                Else
                    ' A VENTA invoice starts unticked; any other kind copies the consumer-final
                    ' flag from FacturaDeNota.
                    If Cls.Factura.tipo_factura = "VENTA" Then
                        chkConsumidorFinal.Checked = False
                    Else
                        chkConsumidorFinal.Checked = Cls.FacturaDeNota.vConsumidorFinal
                    End If
                    chkConsumidorFinal.Enabled = True
                    ToolTip1.SetToolTip(lblConsumidorFinal, "Si la factura se registra o no a Consumidor Final")
                End If
            End If
        Else
            ' Non-reconciled invoices hide the checkbox, and the VisibleChanged handler hides the
            ' label with it.
            chkConsumidorFinal.Checked = False
            chkConsumidorFinal.Visible() = False
            ToolTip1.SetToolTip(lblConsumidorFinal, "")
        End If
    End Sub

    Private Sub chkConsumidorFinal_VisibleChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.VisibleChanged
        lblConsumidorFinal.Visible = chkConsumidorFinal.Visible
    End Sub

    Private Sub chkConsumidorFinal_CheckedChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.CheckedChanged
        ' Passes a fresh CancelEventArgs, so setting Cancel has no effect here; only the error
        ' icon changes.
        chkConsumidorFinal_Validating(sender, New System.ComponentModel.CancelEventArgs)
    End Sub

    Private Sub chkConsumidorFinal_Validating(sender As Object, e As CancelEventArgs) Handles chkConsumidorFinal.Validating
        ' The error appears only when the checkbox is visible and unticked and the customer's IVA
        ' condition fails the check.
        If chkConsumidorFinal.Visible AndAlso Not chkConsumidorFinal.Checked AndAlso Not Cls.Factura.Cliente.CondicionIvaValida(False) Then
            erpError.SetError(sender, "Verifique que el cliente tenga cargado el CUIT o facture a Consumidor Final")
            e.Cancel = True
        Else
            erpError.SetError(sender, Nothing)
        End If
    End Sub
    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click
        Dim pantalla As New System.Windows.Forms.Form
        Dim c As New cliente
        c.FillBycliente(Cls.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        ' Only on OK are ClsEnumerados.Instancia cleared and the reloaded customer assigned; the
        ' check is called with Nothing, which it never reads.
        If ClsPermisos.loadForm(New FrmAsociado(c, ClsVariablesSesion.Instancia), True).ShowDialog() = Windows.Forms.DialogResult.OK Then
            ClsEnumerados.Instancia = Nothing
            Cls.Factura.Cliente = c
            btnModificarCliente_Validating(btnModificarCliente, Nothing)
        End If
    End Sub

    Private Sub btnModificarCliente_Validating(sender As Object, e As CancelEventArgs) Handles btnModificarCliente.Validating
        erpError.SetError(sender, Nothing)
        Dim err As String = ""
        ' A customer id of 0 or less only clears the error.
        If Cls.Factura.Cliente.id > 0 Then
            If Not cliente.TieneDatosObligatorios(Cls.Factura.Cliente, err) Then
                erpError.SetError(sender, err)
            End If
        Else
            erpError.SetError(sender, Nothing)
        End If
    End Sub

End Class
