' A form that lets the user pick points of sale and a date range, then lists invoices that break
' the numbering sequence. On load, the checklist is filled with points of sale, and the dates
' default to the current session month. Searching groups the invoices in that range by point of
' sale, type and invoice type. It then walks each group in number order and collects every invoice
' that appears after a gap. The results go to a grid that can be exported or whose checklist can
' be toggled in bulk. Option Compare Text makes the string equality tests below case-insensitive.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFunciones


Public Class FrmCorrelatividadFc
    ''' <summary>
    ''' Rebuilt from scratch on every search, and it backs the grid's rows.
    ''' </summary>
    Dim lstFcFaltantes As List(Of factura)

    Private Class fcaux
        Public Property tipo As String
        Public Property tipo_factura As String
        Public Property max As Integer
        Public Property min As Integer

    End Class

    Private Sub FrmCorrelatividadFc_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call New ClsEstilo(Nothing).AplicarEstilo(Me, False)

        With chklstPtoVta

            ' Keeps only reconciled points of sale whose TIPO_FACTURA extra value equals "E",
            ' ignoring case.
            .DataSource = ClsEnumerados.Instancia.lstPtoVta.FindAll(Function(x) x.conciliado And x.getAdicional("TIPO_FACTURA") = "E")

            .DisplayMember = "vDescripcionNro"
            .ValueMember = "id"
        End With

        dtpDesde.Value = FuncUtiles.getPrimerDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy)
        dtpHasta.Value = FuncUtiles.getUltimoDiaDelMes(ClsVariablesSesion.Instancia.FechaHoy)

    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        Dim lstPtoVta = New List(Of pto_vta)

        ' CheckedItems yields the bound pto_vta objects themselves, because the DataSource is a
        ' list of them.
        For Each pto In chklstPtoVta.CheckedItems
            lstPtoVta.Add(pto)
        Next

        lstFcFaltantes = New List(Of factura)

        Dim lstFc = New List(Of factura)
        'Traigo todas las Facturas entre las Fechas
        lstFc = factura.FillListByPtoVenta(lstPtoVta.Select(Function(x) x.id).ToList, dtpDesde.Value, dtpHasta.Value, True, "", 0)
        'Agrupo por Pto de Venta (Sucursal) Tipo de Fc (A, B, E, M) y Tipo Factura
        Dim qFc = From fa In lstFc
                  Group fa By fa.pto_vta_id, fa.tipo, fa.tipo_factura
                  Into Group,
                    maximo = Max(CInt(fa.nro_factura.Substring(fa.nro_factura.Length - 8))),
                    minimo = Min(CInt(fa.nro_factura.Substring(fa.nro_factura.Length - 8)))
                  Select maximo, minimo, pto_vta_id, tipo, tipo_factura
        'Recorremos y de acuerdo a la Query determinamos cuales son las facturas faltantes
        For Each qm In qFc.ToList
            ' Groups and their bounds use the last eight characters of nro_factura with CInt, so
            ' each number must end in at least eight digits.
            Dim nroFc = qm.minimo
            Dim nroFcMax = qm.maximo
            ' Sorting on the fixed-width eight-character text puts equal-length digit strings in
            ' numeric order.
            For Each fa In lstFc.Where(Function(fa2) fa2.pto_vta_id = qm.pto_vta_id And
                fa2.tipo = qm.tipo And
                fa2.tipo_factura = qm.tipo_factura).OrderBy(Function(fa2) fa2.nro_factura.Substring(fa2.nro_factura.Length - 8)).ToList
                ' With numbers 10, 11 and 14, the expected value goes 10 and then 11; at 14 it
                ' expects 12, so invoice 14 is recorded, and the expected value resyncs to 15.
                If nroFc <> CInt(fa.nro_factura.Substring(fa.nro_factura.Length - 8)) Then
                    lstFcFaltantes.Add(fa)
                    nroFc = fa.nro_factura.Substring(fa.nro_factura.Length - 8)
                End If
                nroFc = nroFc + 1
            Next

        Next

        ' The projection limits the grid to these five columns, and ToList gives the grid a
        ' bindable list.
        dgvResultado.DataSource = lstFcFaltantes.Select(Function(f) New With {f.AyNentidad,
                                                                              f.fecha,
                                                                              f.v_PrefijoTipoNro,
                                                                              f.v_TotalFactura,
                                                                              f.Pto_vta.descripcion}).ToList

    End Sub

    Private Sub SeleccionarTodoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SeleccionarTodoToolStripMenuItem.Click

        For i = 0 To chklstPtoVta.Items.Count - 1
            chklstPtoVta.SetItemCheckState(i, CheckState.Checked)
        Next

    End Sub

    Private Sub DeseleccionarTodoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeseleccionarTodoToolStripMenuItem.Click

        For i = 0 To chklstPtoVta.Items.Count - 1
            chklstPtoVta.SetItemCheckState(i, CheckState.Unchecked)
        Next

    End Sub

    Private Sub ExportarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarToolStripMenuItem.Click

        ' Exports the grid as it is currently shown, so it reflects the last search.
        Call FuncUtiles.DataGridView2Excel(dgvResultado)

    End Sub
End Class
