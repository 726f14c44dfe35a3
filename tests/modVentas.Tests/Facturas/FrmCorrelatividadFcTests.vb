Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Correlatividad: lista las facturas electrónicas que siguen a un salto en la numeración.</summary>
<Collection("BaseDatos")>
Public Class FrmCorrelatividadFcTests
    <Fact>
    Public Sub ListaLaFacturaQueSigueAlSalto()
        BaseDatos.AbrirSesion()
        ' A random day from 1990 onward makes it unlikely that other invoices fall in the one-day
        ' range searched below.
        Dim dia = New Date(1990, 1, 1).AddDays(New Random().Next(0, 3000))
        Dim n = New Random().Next(20000000, 90000000)
        ' Numbers n, n+1 and n+3 leave n+2 missing, so only n+3 follows a gap. Every n has eight
        ' digits, the same width as a padded number.
        For Each nro In {n, n + 1, n + 3}
            Dim f As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1, .entidad_id = 1,
                                       .fecha = dia, .vencimiento = dia, .nro_factura = "0001-" & nro}
            f.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Next
        Using frm As New FrmCorrelatividadFc
            frm.Show()
            Dim ptos = CType(frm.Controls.Find("chklstPtoVta", True).First, CheckedListBox)
            ' Only point of sale 1 is checked, and its index is found by id among the listed
            ' items.
            ptos.SetItemChecked(ptos.Items.Cast(Of pto_vta).ToList.FindIndex(Function(p) p.id = 1), True)
            CType(frm.Controls.Find("dtpDesde", True).First, DateTimePicker).Value = dia
            CType(frm.Controls.Find("dtpHasta", True).First, DateTimePicker).Value = dia
            CType(frm.Controls.Find("btnBuscar", True).First, Button).PerformClick()
            Dim filas = CType(frm.Controls.Find("dgvResultado", True).First, DataGridView).Rows.Cast(Of DataGridViewRow).ToList
            ' Exactly one row is expected: the invoice after the gap.
            Assert.Single(filas)
            Assert.Contains(CStr(n + 3), CStr(filas(0).DataBoundItem.v_PrefijoTipoNro))
        End Using
    End Sub
End Class
