Imports modEntities
Imports Xunit

''' <summary>Los trabajos de presupuestos como los llaman FrmPresupuesto y FrmAdmPresupuestos: guardar, listar y eliminar.</summary>
Public Class PresupuestosTests

    Private Shared Function PresupuestoGuardado(nro As String, Optional vehiculo As vehiculo = Nothing) As ClsPresupuesto
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PRESUPUESTO", .ApeyNom = "CLIENTE PRESUPUESTO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim cls As New ClsPresupuesto
        With cls.Presupuesto
            .Cliente = cli
            .nro_presupuesto = nro
            .fechahora = ClsMain.FechaHora
            If vehiculo IsNot Nothing Then .vehiculo_id = vehiculo.id
            .lstPresupuestoLinea.Add(New presupuesto_linea With {.descripcion = "TRABAJO", .cantidad = 2D, .precio = 100D, .descuento = 20D})
        End With
        cls.IniciarTrn()
        cls.PersistirPresupuesto()
        cls.gettrn.Commit()
        Return cls
    End Function

    Private Shared ReadOnly _azar As New Random

    Private Shared Function NumeroNuevo() As String
        Return "0001-" & _azar.Next(10000000, 99999999).ToString
    End Function

    <Fact>
    Public Sub ElPresupuestoGuardadoSeListaConSuTotal()
        Dim cls = PresupuestoGuardado(NumeroNuevo())

        Dim lista As New ClsPresupuesto
        lista.CargarPresupuestos(ClsMain.FechaHoy, ClsMain.FechaHoy, cls.Presupuesto.Cliente, Nothing, Nothing, 1)
        Dim p = Assert.Single(lista.lst_Presupuesto)
        Assert.Equal(180D, p.vPrecioTotal)
        Assert.True(p.vPendienteTotal)
    End Sub

    <Fact>
    Public Sub UnNumeroYaUsadoSeRenumera()
        Dim nro = NumeroNuevo()
        Dim primero = PresupuestoGuardado(nro)
        Dim segundo = PresupuestoGuardado(nro)

        Assert.Equal(nro, primero.Presupuesto.nro_presupuesto)
        Assert.NotEqual(nro, segundo.Presupuesto.nro_presupuesto)
        Assert.StartsWith("0001-", segundo.Presupuesto.nro_presupuesto)
    End Sub

    <Fact>
    Public Sub LaListaFiltraPorElVehiculoDado()
        BaseDatos.AbrirSesion()
        Dim veh As New vehiculo
        veh.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim cls = PresupuestoGuardado(NumeroNuevo(), veh)

        Dim lista As New ClsPresupuesto
        lista.CargarPresupuestos(ClsMain.FechaHoy, ClsMain.FechaHoy, New cliente, veh, Nothing, 0)
        Assert.Equal(cls.Presupuesto.id, Assert.Single(lista.lst_Presupuesto).id)
    End Sub

    <Fact>
    Public Sub EliminarPresupuestoPendienteLoBorraYUnoSinGuardarNoSePuede()
        Dim cls = PresupuestoGuardado(NumeroNuevo())
        Dim id = cls.Presupuesto.id
        Dim motivo = ""

        Assert.True(cls.SePuedeEliminar(motivo))
        cls.IniciarTrn()
        cls.EliminarPresupuesto()
        cls.gettrn.Commit()
        Assert.False(New presupuesto().Fill(id, ClsVariablesSesion.Instancia.getConn))

        Assert.False(New ClsPresupuesto().SePuedeEliminar(motivo))
        Assert.Equal("No hay un presupuesto seleccionado.", motivo)
    End Sub
End Class
