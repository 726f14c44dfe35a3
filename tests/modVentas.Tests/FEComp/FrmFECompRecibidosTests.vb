Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>El control de FrmFECompRecibidos de los comprobantes recibidos contra las facturas de proveedores de la base.</summary>
<Collection("BaseDatos")>
Public Class FrmFECompRecibidosTests
    Public Sub New()
        AbrirSesion()
    End Sub

    <Fact>
    Public Sub MarcaLosComprobantesQueNoEstanEnLaBase()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cuit = "30" & Now.ToString("HHmmssfff")
        Dim ent As New entidad With {.nombre = "PROVEEDOR PRUEBA", .ApeyNom = "PROVEEDOR PRUEBA", .cuil = cuit}
        ent.Insert(conn, Nothing)
        Dim prov As New proveedor With {.entidad_id = ent.id}
        prov.Insert(conn, Nothing)
        Dim fac As New factura With {.nro_factura = "0002-00000015", .fecha = Today, .entidad_id = ent.id, .proveedor_id = prov.id, .sucursal_id = 1}
        fac.Insert(conn, Nothing)

        Dim tabla As New DataTable
        For Each c In {"Fecha", "Tipo", "Punto de Venta", "Número Desde", "Nro# Doc# Emisor", "Factura Cargada", "motivo"}
            tabla.Columns.Add(c)
        Next
        tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "2", "16", cuit)
        tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "2", "15", cuit)
        tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "2", "15", "20999999990")
        Using frm As New FrmFECompRecibidos
            frm.Show()
            Dim dgv = DirectCast(frm.Controls.Find("dgvFacturas", True).First, DataGridView)
            dgv.DataSource = tabla
            Assert.Equal({"NO", "SI", "NO"}, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colCargada").Value)).ToArray)
            Assert.Equal(Color.Red, dgv.Rows(0).DefaultCellStyle.BackColor)
            Assert.NotEqual(Color.Red, dgv.Rows(1).DefaultCellStyle.BackColor)
            Assert.Contains("No se encontró el Prov.", CStr(dgv.Rows(2).Cells("colMotivo").Value))
            ' Seleccionar Todos marcado y desmarcado deja sin elegir todas las filas, la primera también.
            Clic(frm, "ckbSeleccionarTodos")
            Clic(frm, "ckbSeleccionarTodos")
            Assert.All(dgv.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.False(CBool(r.Cells("colSeleccionar").Value)))
        End Using
    End Sub

    ''' <summary>Con Seleccionar Todos marcado, destildar la casilla de uno de los dos comprobantes que faltan deja elegido el otro.</summary>
    <Fact>
    Public Sub DestildarUnaFilaDejaElegidasLasOtras()
        Dim tabla As New DataTable
        For Each c In {"Fecha", "Tipo", "Punto de Venta", "Número Desde", "Nro# Doc# Emisor", "Factura Cargada", "motivo"}
            tabla.Columns.Add(c)
        Next
        tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "2", "16", "20999999990")
        tabla.Rows.Add(Today.ToShortDateString, "1 - Factura A", "2", "17", "20999999990")
        Using frm As New FrmFECompRecibidos
            frm.Show()
            Dim dgv = DirectCast(frm.Controls.Find("dgvFacturas", True).First, DataGridView)
            dgv.DataSource = tabla
            Clic(frm, "ckbSeleccionarTodos")
            ' Pulsar la casilla de la primera fila: Mono no levanta CellContentClick en una grilla de sólo lectura, se levanta como en Windows.
            Dim col = dgv.Columns("colSeleccionar").Index
            dgv.CurrentCell = dgv.Rows(0).Cells(col)
            GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dgv, {New DataGridViewCellEventArgs(col, 0)})
            Assert.Equal({False, True}, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(f) CBool(f.Cells("colSeleccionar").Value)).ToArray)
        End Using
    End Sub
End Class
