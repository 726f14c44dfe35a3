' Lets the user pick points of sale and a date range, then lists invoices whose number does not
' follow the previous one in the same series. On load, the form fills the point-of-sale list and
' sets the range to the current month. The search groups the checked points' invoices by point of
' sale, tipo and tipo_factura, walks each group in number order and stores each break in
' lstFcFaltantes for the grid. Text comparison makes string equality case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones

Public Class FrmCorrelatividadFc

    Private Class fcaux

        Property tipo As String
        Property tipo_factura As String
        Property max As Integer
        Property min As Integer

    End Class
    ''' <summary>
    ''' Rebuilt on every search, this holds the invoice found just after each gap, not the missing
    ''' numbers themselves.
    ''' </summary>
    Dim lstFcFaltantes As List(Of factura)

    Private Sub FrmCorrelatividadFc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim _estilo As New modEstilos.ClsEstilo(Nothing)
        _estilo.AplicarEstilo(Me, False)
        With Me.chklstPtoVta
            ' Only points of sale that are conciliado and whose TIPO_FACTURA additional value
            ' equals "E" are offered.
            .DataSource = ClsEnumerados.Instancia.lstPtoVta.FindAll(Function(x) x.conciliado And x.getAdicional("TIPO_FACTURA") = "E")
            .DisplayMember = "vDescripcionNro"
            .ValueMember = "id"
        End With
        dtpDesde.Value = FuncUtiles.getPrimerDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy)
        dtpHasta.Value = FuncUtiles.getUltimoDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy)
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        Dim lstpto As New List(Of pto_vta)
        For Each pto As pto_vta In Me.chklstPtoVta.CheckedItems
            lstpto.Add(pto)
        Next
        lstFcFaltantes = New List(Of factura)
        Dim lstFc As New List(Of factura)
        lstFc = factura.FillListByPtoVenta(lstpto.Select(Function(x) x.id).ToList(), Me.dtpDesde.Value, Me.dtpHasta.Value, True, "", 0)
        ' The sequence number is the last 8 characters of nro_factura read as an integer, so each
        ' number needs at least 8 characters with numeric final digits, or Substring or CInt
        ' throws.
        For Each Fc In lstFc.GroupBy(Function(fa) (New With {Key .pto_vta_id = fa.pto_vta_id, Key .tipo = fa.tipo, Key .tipo_factura = fa.tipo_factura}), Function(fa, source) (New With {.pto_vta_id = fa.pto_vta_id, .tipo = fa.tipo, .tipo_factura = fa.tipo_factura, .group = source, .maximo = source.Max(Function(f) CInt(f.nro_factura.Substring(f.nro_factura.Length - 8))), .minimo = source.Min(Function(f) CInt(f.nro_factura.Substring(f.nro_factura.Length - 8)))})).Select(Function(a) (New With {.maximo = a.maximo, .minimo = a.minimo, .pto_vta_id = a.pto_vta_id, .tipo = a.tipo, .tipo_factura = a.tipo_factura})).ToList
            Dim min As Integer = Fc.minimo
            Dim max As Integer = Fc.maximo
            ' Sorting the 8-character suffix as text gives numeric order because every suffix has
            ' the same length.
            For Each fcr In lstFc.Where(Function(fa2) fa2.pto_vta_id = Fc.pto_vta_id And fa2.tipo = Fc.tipo And fa2.tipo_factura = Fc.tipo_factura).OrderBy(Function(fa2) fa2.nro_factura.Substring(fa2.nro_factura.Length - 8)).ToList()
                ' min holds the expected next number. For 5, 6, 9, it expects 5, then 6, then 7; 9
                ' differs, so invoice 9 is added and counting resumes at 10. A repeated number is
                ' also added.
                If min <> CInt(fcr.nro_factura.Substring(fcr.nro_factura.Length - 8)) Then
                    lstFcFaltantes.Add(fcr)
                    min = CInt(fcr.nro_factura.Substring(fcr.nro_factura.Length - 8))
                End If
                min += 1
            Next
        Next

        ' The grid shows a projection of each flagged invoice, including its point-of-sale
        ' description.
        Me.dgvResultado.DataSource = lstFcFaltantes.Select(Function(f) (New With {.AyNentidad = f.AyNentidad, .fecha = f.fecha, .v_PrefijoTipoNro = f.v_PrefijoTipoNro, .v_TotalFactura = f.v_TotalFactura, .descripcion = f.Pto_vta.descripcion})).ToList()
    End Sub

    Private Sub SeleccionarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeleccionarTodoToolStripMenuItem.Click
        For i As Integer = 0 To chklstPtoVta.Items.Count - 1
            chklstPtoVta.SetItemCheckState(i, CheckState.Checked)
        Next
    End Sub

    Private Sub DeseleccionarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeseleccionarTodoToolStripMenuItem.Click
        For i As Integer = 0 To chklstPtoVta.Items.Count - 1
            chklstPtoVta.SetItemCheckState(i, CheckState.Unchecked)
        Next
    End Sub

    Private Sub ExportarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportarToolStripMenuItem.Click
        FuncUtiles.DataGridView2Excel(dgvResultado)
    End Sub
End Class
