Imports modEntities
Imports Xunit

''' <summary>Las comisiones por rubro de un usuario desde FrmComisionesRubros: abiertas desde el menú, la comisión elegida queda vinculada al usuario elegido y se ve con sus rubros.</summary>
Public Class ComisionesRubrosTests
    <Fact>
    Public Sub ElUsuarioElegidoRecibeLaComisionConSusRubros()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim rub As New rubro With {.descripcion = "LACTEOS"}
        rub.Insert(conn, Nothing)
        Dim com As New comision With {.nombre = "LACTEOS 4%", .tipo = "VENTA", .porcentaje = 4D}
        com.Insert(conn, Nothing)
        ' Links the commission to the new rubro, which the user's commission grid shows later.
        Call New comision_rubro With {.comision_id = com.id, .rubro_id = rub.id}.Insert(conn, Nothing)
        Dim vendedor As New usuario With {.usuario = "a" & Guid.NewGuid.ToString("N").Substring(0, 8), .ApeyNom = "VENDEDOR RUBROS"}
        vendedor.Insert(conn, Nothing)
        ' Putting the seller in the session's sucursal makes the user appear in dgvUsuarios.
        Call New usuario_sucursal With {.usuario_id = vendedor.id, .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id}.Insert(conn, Nothing)
        Call New usuario_rol With {.usuario_id = vendedor.id, .rol_id = 10000}.Insert(conn, Nothing)
        ' Clears the cached commissions so the dialog lists the one inserted above.
        ClsEnumerados.Instancia.lstComision = Nothing

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        ' Opens the screen from the Ventas menu by item text and takes the newest
        ' FrmComisionesRubros child of the main window.
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Comisiones por rubro").PerformClick()
        Dim frm = mdi.MdiChildren.OfType(Of modVentas.FrmComisionesRubros).Last
        Dim usuarios = Control(Of DataGridView)(frm, "dgvUsuarios")
        Dim fila = usuarios.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, usuario).id = vendedor.id)
        Assert.Equal("VENDEDOR", fila.Cells("colUsuRol").Value)
        Elegir(usuarios, fila)
        ' In the dialog, dgvComisiones and btnAceptar are reached through Campo; choosing the new
        ' commission and pressing Aceptar links it to the chosen user.
        ConDialogos(Sub() Control(Of Button)(frm, "btnAgregarRubro").PerformClick(), Sub(d)
                                                                                        Dim g = Campo(Of DataGridView)(d, "dgvComisiones")
                                                                                        Elegir(g, g.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, comision).id = com.id))
                                                                                        Campo(Of Button)(d, "btnAceptar").PerformClick()
                                                                                    End Sub)
        Dim vinculo = usuario_comision.FillListByUsuCom(com.id, vendedor.id, conn).Single
        Assert.False(vinculo.vBaja)
        Dim comisiones = Control(Of DataGridView)(frm, "dgvComisionesUsuario")
        Assert.True(comisiones.Visible)
        Dim filaCom = comisiones.Rows.Cast(Of DataGridViewRow).Single
        ' The rubro column shows the rubro's v_NombreRubrosPadres.
        Assert.Equal(rub.v_NombreRubrosPadres, filaCom.Cells("colComUsuRubro").Value)
        ' Only the name and the start of the percentage are checked, since the digits after 4
        ' depend on number formatting.
        Assert.StartsWith(com.nombre & " (4", CStr(filaCom.Cells("colComUsuComisiones").Value))
        frm.Close()
    End Sub
End Class
