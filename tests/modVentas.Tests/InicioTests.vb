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

Public Class MenuTests
    Public Shared ReadOnly Property Titulos As IEnumerable(Of Object())
        Get
            Return modVentas.FrmPrincipal.Pantallas.Select(Function(p) New Object() {p.Key})
        End Get
    End Property

    ''' <summary>Cada pantalla del menú se crea, carga sus datos y se muestra dentro de la ventana principal.</summary>
    <Theory, MemberData(NameOf(Titulos))>
    Public Sub CadaPantallaDelMenuAbre(titulo As String)
        BaseDatos.AbrirSesion()
        Using principal As New modVentas.FrmPrincipal
            ClsVariablesSesion.Instancia.SetMDI(principal)
            principal.Show()
            Dim frm = modPermisos.ClsPermisos.loadForm(modVentas.FrmPrincipal.Pantallas.First(Function(p) p.Key = titulo).Value.Invoke(), False)
            frm.Show()
            Application.DoEvents()
            Assert.False(frm.IsDisposed)
            frm.Close()
        End Using
    End Sub
End Class
