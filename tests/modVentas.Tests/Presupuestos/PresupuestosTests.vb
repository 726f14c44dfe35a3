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
    <Fact>
    Public Sub LaPantallaGuardaElPresupuestoYQuedaLibreParaOtro()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PANTALLA", .ApeyNom = "CLIENTE PANTALLA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO PRESUPUESTO", .precio_vta = 121D, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' La cantidad que pide la pantalla se contesta 2; el aviso de éxito se cierra.
        Using dialogos As New Timer With {.Interval = 300}
            AddHandler dialogos.Tick, Sub()
                                          For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                              If f.GetType.Name = "FrmIngresar" Then f.Tag = 2D : f.DialogResult = DialogResult.OK Else f.Close()
                                          Next
                                      End Sub
            dialogos.Start()
            Using frm As New FrmPresupuesto(cli)
                frm.Show()
                Dim txt = CType(frm.Controls.Find("txtProducto", True)(0), TextBox)
                txt.Text = prod.cod_bar
                Dim metodo = Function(n As String) GetType(FrmPresupuesto).GetMethod(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                metodo("txtProducto_KeyDown").Invoke(frm, {txt, New KeyEventArgs(Keys.Enter)})
                metodo("btnConfirmar_Click").Invoke(frm, {Nothing, EventArgs.Empty})
                Assert.Equal(0, CType(frm.Controls.Find("dgvPresupuestoLinea", True)(0), DataGridView).Rows.Count)
            End Using
        End Using
        Assert.Equal(242D, Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of presupuesto)(Nothing, "entidad_id", cli.id)).vPrecioTotal)
    End Sub
End Class
