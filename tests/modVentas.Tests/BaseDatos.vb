Imports modEntities

''' <summary>Conexión de las pruebas: MODVENTAS_DB o la base de pruebas que crea .ci/run.</summary>
Public Module BaseDatos
    Public Function CadenaConexion() As String
        Dim c = Environment.GetEnvironmentVariable("MODVENTAS_DB")
        If String.IsNullOrEmpty(c) Then c = "server=127.0.0.1;database=modventas_test;user id=ventas;password=ventas;Allow User Variables=True;Convert Zero Datetime=True;CharSet=utf8"
        Return c
    End Function

    ''' <summary>Abre la sesión del usuario y la sucursal de db/datos.sql con la ventana principal, como Inicio.Main.</summary>
    Public Sub AbrirSesion()
        ClsVariablesSesion.Instancia.Iniciar(CadenaConexion(), 1, 1)
        Dim mdi = ClsVariablesSesion.Instancia.GetMDI
        If mdi Is Nothing OrElse mdi.IsDisposed Then
            mdi = New modVentas.FrmPrincipal
            ClsVariablesSesion.Instancia.SetMDI(mdi)
            mdi.Show()
        End If
    End Sub
End Module
