' Builds order-level promotion lines for the order form. The selected grid rows give a base
' amount, a promotion dialog picks the promotion, and a new order line carrying it is appended,
' sometimes split in two across VAT rates. A permission-gated prompt may replace the line's
' description. Option Compare Text makes string tests here, such as tipo and EstadoFila,
' case-insensitive.
Option Compare Text


Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Telerik.WinControls.UI
Imports modEntidad.ClsEntidad
Imports modEntities
Imports modEntities.ClsEntities
Imports modFiscal.ClsFiscal
Imports modFunciones
Imports modPermisos.ClsPermisos
Imports modServicios

Partial Public Class FrmPedido
    Inherits System.Windows.Forms.Form

#Region "Promociones"


    Private Sub AgregarPromocionLinea(descuento As Boolean)
        ' Base amount for percentage promotions. It is the sum of the selected rows' subtotals, so
        ' with no selection it is 0 and a percentage yields no discount.
        Dim montoSeleccionado As Decimal = Aggregate r As DataGridViewRow In dgvLnPedidos.SelectedRows Into Sum(DirectCast(r.DataBoundItem, pedido_linea).v_SubTotal)
        Dim dlgNuevaPromo As Form = loadForm(New DlgPromocion("FACTURA CLIENTE", 0, montoSeleccionado, Nothing, descuento, Not descuento, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, False), False)
        dlgNuevaPromo.MdiParent = Nothing
        If dlgNuevaPromo.ShowDialog = DialogResult.OK Then
            ' The dialog returns the chosen promocion_linea through its Tag, and the new line is
            ' filled from it below.
            Cls.PromocionLinea = DirectCast(dlgNuevaPromo.Tag, promocion_linea)
            Cls.PedidoLinea = Nothing
            ' Agrega un pedido_linea con esa promocion automáticamente
            Dim nrOrden As Integer
            With Cls.PedidoLinea
                .Pedido = Cls.Pedido
                .cantidad = 1
                .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                .promocion_linea_id = Cls.PromocionLinea.id
                .Promocion_linea = Cls.PromocionLinea
                .descripcion = .Promocion_linea.descripcion
                Dim descripcion As String = SolicitarDescripcionLinea(.descripcion)
                ' A blank answer, from a missing permission or a cancel, keeps the promotion's own
                ' description.
                If Not String.IsNullOrWhiteSpace(descripcion) Then .descripcion = descripcion

                ' el primer iva presente en la linea mas costosa
                Dim ivas = (From l In Cls.Pedido.lst_Pedido_linea
                            Group By l.iva, l.vTipoIvaAdic Into
                                montoIva = Sum(l.v_montoIvaPeso - l.v_iva_bonificacion),
                                montoBruto = Sum(l.v_SubTotal)
                            Select iva, montoIva, montoBruto, vTipoIvaAdic
                            Where montoBruto > 0
                            Order By montoBruto Descending
                            Select iva, montoIva, montoBruto, vTipoIvaAdic).ToList()


                ' Groups are ordered by gross descending, so the first is the rate carrying the
                ' most amount. Groups without a positive gross are ignored.
                If ivas IsNot Nothing AndAlso ivas.Any Then
                    .iva = ivas.First().iva
                    .vTipoIvaAdic = ivas.First().vTipoIvaAdic
                End If
                ' Falls back to the configured default sale VAT when there is no positive-gross
                ' group or its rate is 0.
                If .iva = 0 Then .iva = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                ' The order number goes after the highest existing one, and the first line of an
                ' empty order gets 0.
                nrOrden = If(Cls.Pedido.lst_Pedido_linea.Any, Cls.Pedido.lst_Pedido_linea.Max(Function(x) x.vOrdenAdic) + 1, 0)
                .setAdicional("nro_orden", nrOrden)
                If Cls.PromocionLinea.tipo = "PORCENTAJE" Then
                    ' Example: 1500 selected at 10 gives a bonificacion of 150.00.
                    .bonificacion = Math.Round(montoSeleccionado * Cls.PromocionLinea.descuento / 100, 2)
                    .setAdicional("porcentaje_promocion", Cls.PromocionLinea.descuento)
                ElseIf Cls.PromocionLinea.tipo = "IMPORTE" Then
                    .bonificacion = Cls.PromocionLinea.descuento
                    Dim subtotal = Cls.Pedido.lst_Pedido_linea.FindAll(Function(x) x.EstadoFila <> "D").Select(Function(x) x.v_SubTotal).Sum()
                    ' Stores the fixed amount as a percentage of the non-deleted lines' subtotal,
                    ' for example 200 over 4000 gives 5. It is skipped when that subtotal is zero,
                    ' which avoids a division by zero.
                    If Convert.ToBoolean(subtotal) Then .setAdicional("porcentaje_promocion", Cls.PromocionLinea.descuento * 100 / Cls.Pedido.lst_Pedido_linea.FindAll(Function(x) x.EstadoFila <> "D").Select(Function(x) x.v_SubTotal).Sum())
                End If
                ' A discount whose VAT exceeds that of the largest group is split: that group takes its
                ' gross minus 0.10 and the rest goes at the second group's rate.
                If ivas.Count > 1 AndAlso .v_iva_bonificacion > (ivas.First().montoIva) Then
                    ' Example: a top group gross of 1000 and a discount of 1200 give a clone with
                    ' 999.90, and this line keeps 200.10 at the second rate. Count > 1 guarantees
                    ' that ivas(1) exists.
                    Dim dif = ivas.First().montoBruto - 0.1
                    Dim resto = .bonificacion - dif
                    .bonificacion = dif
                    ' The clone is added here. The original, now holding the remainder, is added
                    ' after the With block.
                    Cls.Pedido.lst_Pedido_linea.Add(.Clone())
                    .bonificacion = resto
                    .iva = ivas(1).iva
                End If

            End With
            Cls.Pedido.lst_Pedido_linea.Add(Cls.PedidoLinea)
            CargarBindings()
            calcularTotales()
            lblCantidadDeProductosCargados.Text = "#Lineas:  " & dgvLnPedidos.RowCount
        End If
        ' Runs on both OK and cancel.
        dlgNuevaPromo.Dispose()
    End Sub

    Private Sub AvisarPromocionNoSeRecalcula()
        If Cls.Pedido Is Nothing OrElse Cls.Pedido.lst_Pedido_linea Is Nothing Then Return
        ' Lines without a product but with a promotion are order-level promotions or surcharges.
        ' Deleted rows ("D") don't count.
        If Cls.Pedido.lst_Pedido_linea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id = 0 AndAlso x.promocion_linea_id > 0) Then
            MessageBox.Show("Recuerde: las Promociones y Recargos a nivel de Pedido no se recalculan al cambiar las líneas." & vbNewLine & "Si el importe ya no corresponde, quítelo y vuelva a agregarlo.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


#End Region

    Private Function SolicitarDescripcionLinea(descripcionActual As String) As String
        ' Without the permission no dialog appears, and the empty result leaves the caller's
        ' description unchanged.
        If usuario_autorizado.EstaAutorizado("CAMBIAR DESCRIPCION FACTURA", "Permite cambiar la descripción de una línea de factura.", 0) Then

            Using dlgDescripcion As Form = New FrmIngresar("Ingrese la nueva Descripción:", "Descripción", descripcionActual, "S"c, 0, True, True)
                modEstilos.ClsEstilo.AplicarEstilo(dlgDescripcion, ClsVariablesSesion.Instancia)
                Application.DoEvents()
                If dlgDescripcion.ShowDialog = DialogResult.OK Then
                    If dlgDescripcion.Tag IsNot Nothing Then
                        ' An OK with no Tag falls through to the empty string.
                        Return dlgDescripcion.Tag
                    End If
                End If
            End Using
        End If
        Return ""
    End Function

End Class
