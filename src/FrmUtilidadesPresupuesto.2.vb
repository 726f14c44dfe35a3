Imports modEntities

Public Class FrmUtilidadesPresupuesto

    Public Sub New(lstFacturaLinea As List(Of factura_linea))
        InitializeComponent()
        ' An empty list keeps whatever list Cls already holds.
        If lstFacturaLinea.Any Then
            Cls.lstFacturaLinea = lstFacturaLinea
        End If
    End Sub
    Protected Cls As New ClsUtilidades

    Private Sub FrmUtilidadesPresupuesto_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim objEsti As New modEstilos.ClsEstilo
        objEsti.AplicarEstilo(Me, False)

        dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Cls.GetLineas)

        CalcularTotales()
    End Sub

    Private Sub CalcularTotales()
        Dim lstUtilidades = Cls.GetLineas

        ' Promotion lines are left out of every total, so a promotion never adds to cost, price or
        ' profit.
        Dim utilidadesSinPromocion = lstUtilidades.FindAll(Function(x) x.FactLinea.vEsLineaPromocion = False).ToList

        Dim costos As Decimal = utilidadesSinPromocion.Sum(Function(x) x.vCosto)
        Dim precioVenta As Decimal = utilidadesSinPromocion.Sum(Function(x) x.precioVenta)
        Dim utilidad As Decimal = utilidadesSinPromocion.Sum(Function(x) x.vUtilidadCosto)

        Dim utilidadPorcentaje As Decimal = 0
        ' The margin is taken over sale price, not cost, and rounded to two decimals; it stays 0
        ' when the price total is zero or less. Example: profit 250 on price 1000 gives 25.00.
        If precioVenta > 0 Then utilidadPorcentaje = CDec(String.Format("{0:N2}", utilidad * 100 / precioVenta))

        ' Going through the two-decimal currency format rounds each total to cents before it is
        ' shown.
        precioVenta = CDec(String.Format("{0:C2}", precioVenta))
        utilidad = CDec(String.Format("{0:C2}", utilidad))
        costos = CDec(String.Format("{0:C2}", costos))

        lblCostoTotal.Text = $"Costo: $ {costos}"
        lblPrecioTotal.Text = $"Precio Venta: $ {precioVenta}"
        lblUtilidad.Text = $"Utilidad: $ {utilidad}"
        lblUtilidadPorcentaje.Text = $"Utilidad %: {utilidadPorcentaje}"
    End Sub

    Public Sub ActualizarDatos(linea As factura_linea)

        'Busca el producto en la lista
        If linea.producto_id > 0 Then
            Dim newPro = Cls.lstFacturaLinea.Find(Function(x) x.producto_id = linea.producto_id)
            If newPro IsNot Nothing Then
                'Ya esta cargado el producto en la linea factura normal
                If linea.cantidad = 0 Then
                    'Se hace 0 la linea que se modifico por lo que se quita de la lista
                    Cls.lstFacturaLinea.Remove(linea)
                End If

                ' A new SortList is bound so the grid shows the lines rebuilt from the updated
                ' list.
                dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Cls.GetLineas)

                CalcularTotales()
            End If
        ElseIf linea.trabajo_precio_id > 0 Then
            'Es una linea con trabajo
            Dim newPro = Cls.lstFacturaLinea.Find(Function(x) x.trabajo_precio_id = linea.trabajo_precio_id)
            If newPro IsNot Nothing Then
                If linea.cantidad = 0 Then
                    'Se hace 0 la linea que se modifico por lo que se quita de la lista
                    Cls.lstFacturaLinea.Remove(linea)
                End If

                dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Cls.GetLineas)

                CalcularTotales()
            End If
        ElseIf linea.vEsLineaPromocion Then
            'Es una linea de promocion
            Dim newPro = Cls.lstFacturaLinea.Find(Function(x) x.producto_id = linea.producto_id)
            If newPro IsNot Nothing Then
                'Ya esta cargado la promocion en la linea factura, se volverá a generar todas las promociones
                Dim clsF = New ClsFacturaVta()
                ' The promotion line is removed before redistributing, so the promotions are
                ' rebuilt over the remaining lines only.
                Cls.lstFacturaLinea.Remove(linea)

                clsF.DistribuirPromocionEnLineas(Cls.lstFacturaLinea)

                dgvLineas.DataSource = New SortList(Of ClsUtilidades.utilidades_presupuesto)(Cls.GetLineas)

                CalcularTotales()
            End If
        End If
    End Sub

End Class
