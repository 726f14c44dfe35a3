' Shows a budget's invoice lines with cost, sale price and profit in a grid, and sums them into
' labels. The constructor gives the lines to a ClsUtilidades instance, Load binds the grid to its
' GetLineas result and calls CalcularTotales, and ActualizarDatos rebinds and recalculates after a
' line changes.
Imports modEntities
Imports modEstilos
Public Class FrmUtilidadesPresupuesto

    Protected Cls As New ClsUtilidades

    Sub New(lstFacturaLinea As List(Of factura_linea))
        InitializeComponent()
        ' Only a non-empty list replaces the helper's list; an empty one leaves what ClsUtilidades
        ' already holds.
        If lstFacturaLinea.Any Then
            Cls.lstFacturaLinea = lstFacturaLinea
        End If
    End Sub

    Private Sub FrmUtilidadesPresupuesto_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call (New ClsEstilo).AplicarEstilo(Me, False)

        Me.dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Me.Cls.GetLineas)

        Me.CalcularTotales()
    End Sub

    Private Sub CalcularTotales()

        Dim lstLineas = Me.Cls.GetLineas

        ' Promotion lines are left out of every total and of the percentage.
        Dim lstLineasNoPromos = lstLineas.FindAll(Function(x) Not x.FactLinea.vEsLineaPromocion).ToList

        Dim totalCosto = lstLineasNoPromos.Sum(Function(x) x.vCosto)

        Dim totalPrecioVenta = lstLineasNoPromos.Sum(Function(x) x.precioVenta)

        Dim totalUtilidad = lstLineasNoPromos.Sum(Function(x) x.vUtilidadCosto)

        Dim utilidadPorcentaje As Decimal = 0

        ' Profit over sale price, rounded to two decimals through the format; profit 25 on sales
        ' 200 gives 12.50, and zero sales leave 0.
        If totalPrecioVenta > 0 Then utilidadPorcentaje = CDec(String.Format("{0:N2}", totalUtilidad * 100 / totalPrecioVenta))

        ' Formatting and converting back rounds each total to two decimals before it is shown.
        totalPrecioVenta = CDec(String.Format("{0:C2}", totalPrecioVenta))
        totalUtilidad = CDec(String.Format("{0:C2}", totalUtilidad))

        totalCosto = CDec(String.Format("{0:C2}", totalCosto))

        Me.lblCostoTotal.Text = $"Costo: $ {totalCosto}"
        Me.lblPrecioTotal.Text = $"Precio Venta: $ {totalPrecioVenta}"
        Me.lblUtilidad.Text = $"Utilidad: $ {totalUtilidad}"
        Me.lblUtilidadPorcentaje.Text = $"Utilidad %: {utilidadPorcentaje}"

    End Sub

    Public Sub ActualizarDatos(linea As factura_linea)

        If linea.producto_id > 0 Then
            ' The lookup only confirms that a line with this product exists; the removal below
            ' uses the passed line object.
            Dim actLinea = Me.Cls.lstFacturaLinea.Find(Function(x) x.producto_id = linea.producto_id)
            If actLinea IsNot Nothing Then
                ' Zero quantity drops the line; otherwise the grid just rebinds to show the
                ' changed values.
                If linea.cantidad = 0 Then
                    Me.Cls.lstFacturaLinea.Remove(linea)
                End If
                Me.dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Me.Cls.GetLineas)
                Me.CalcularTotales()
            End If
        ElseIf linea.trabajo_precio_id > 0 Then
            Dim actLinea = Me.Cls.lstFacturaLinea.Find(Function(x) x.trabajo_precio_id = linea.trabajo_precio_id)
            If actLinea IsNot Nothing Then
                If linea.cantidad = 0 Then
                    Me.Cls.lstFacturaLinea.Remove(linea)
                End If
                Me.dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Me.Cls.GetLineas)
                Me.CalcularTotales()
            End If
        ElseIf linea.vEsLineaPromocion Then

            Dim actLinea = Me.Cls.lstFacturaLinea.Find(Function(x) x.producto_id = linea.producto_id)

            If actLinea IsNot Nothing Then
                Dim ctrllerFactVta As New ClsFacturaVta
                Me.Cls.lstFacturaLinea.Remove(linea)
                ' With the promotion removed, the remaining lines are passed to
                ' DistribuirPromocionEnLineas before the grid and totals are rebuilt.
                ctrllerFactVta.DistribuirPromocionEnLineas(Me.Cls.lstFacturaLinea)
                Me.dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Me.Cls.GetLineas)
                Me.CalcularTotales()
            End If
        End If
    End Sub


End Class
