Imports Xunit
Imports modEntities

Public Class InicioTests
    <Fact>
    Public Sub ElInicioAbreLaSesionYLaVentanaPrincipal()
        BaseDatos.AbrirSesion()
        Assert.Equal(ConnectionState.Open, ClsVariablesSesion.Instancia.getConn.State)
        Using frm As New modVentas.FrmPrincipal
            ClsVariablesSesion.Instancia.SetMDI(frm)
            Assert.True(frm.IsMdiContainer)
            Assert.Same(frm, ClsVariablesSesion.Instancia.GetMDI)
            Assert.Equal(modVentas.FrmPrincipal.Pantallas.Count, frm.mnuVentas.DropDownItems.Count)
        End Using
    End Sub
End Class
