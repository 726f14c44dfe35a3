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

    ''' <summary>Cada pantalla del menú se crea, carga sus datos y se muestra sin errores dentro de la ventana principal.</summary>
    <Theory, MemberData(NameOf(Titulos))>
    Public Sub CadaPantallaDelMenuAbre(titulo As String)
        BaseDatos.AbrirSesion()
        Using principal As New modVentas.FrmPrincipal
            ClsVariablesSesion.Instancia.SetMDI(principal)
            principal.Show()
            ' Los diálogos que la pantalla abre al cargar (elegir cliente, avisos) se cierran como lo haría el usuario.
            Dim frm As Form = Nothing
            Using cerrarDialogos As New Timer With {.Interval = 300}
                AddHandler cerrarDialogos.Tick, Sub()
                                                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                                        f.Close()
                                                    Next
                                                End Sub
                cerrarDialogos.Start()
                frm = modPermisos.ClsPermisos.loadForm(modVentas.FrmPrincipal.Pantallas.First(Function(p) p.Key = titulo).Value.Invoke(), False)
                frm.Show()
            End Using
            Application.DoEvents()
            ' Una pantalla que se cierra sola porque el usuario canceló el diálogo inicial también vale.
            If Not frm.IsDisposed Then frm.Close()
        End Using
    End Sub
End Class
