Imports modEntities
Imports Xunit

''' <summary>La elección de reservar los productos de la venta: empieza en el valor del parámetro y devuelve la elegida.</summary>
Public Class ReservarProductosTests
    <Fact>
    Public Sub DevuelveSiSeReservanLosProductos()
        BaseDatos.AbrirSesion()
        Using frm As New modVentas.FrmReservarProductos
            frm.Show()
            Assert.Equal(cfg_Configuracion.Param_POR_DEFECTO_RESERVAR_PRODUCTOS, Control(Of RadioButton)(frm, "rbtReservarProductos").Checked)
            Control(Of RadioButton)(frm, "rbtReservarProductos").Checked = True
            Assert.False(Control(Of RadioButton)(frm, "rbtNoReservarProductos").Checked)
            Clic(frm, "btnAceptar_Click")
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Assert.Equal(True, frm.Tag)
        End Using
    End Sub
End Class
