Imports modEntities
Imports Xunit

''' <summary>Las comisiones por rubro de un usuario desde FrmComisionesRubros: la comisión elegida queda vinculada al usuario elegido.</summary>
Public Class ComisionesRubrosTests
    <Fact>
    Public Sub ElUsuarioElegidoRecibeLaComisionConSusRubros()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim rub As New rubro With {.descripcion = "LACTEOS"}
        rub.Insert(conn, Nothing)
        Dim com As New comision With {.nombre = "LACTEOS 4%", .tipo = "VENTA", .porcentaje = 4D}
        com.Insert(conn, Nothing)
        Call New comision_rubro With {.comision_id = com.id, .rubro_id = rub.id}.Insert(conn, Nothing)
        Dim vendedor As New usuario With {.usuario = "a" & Guid.NewGuid.ToString("N").Substring(0, 8), .ApeyNom = "VENDEDOR RUBROS"}
        vendedor.Insert(conn, Nothing)
        Call New usuario_sucursal With {.usuario_id = vendedor.id, .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id}.Insert(conn, Nothing)
        ClsEnumerados.Instancia.lstComision = Nothing

        Using frm As New modVentas.FrmComisionesRubros
            frm.Show()
            Dim usuarios = Control(Of DataGridView)(frm, "dgvUsuarios")
            Elegir(usuarios, usuarios.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, usuario).id = vendedor.id))
            ConDialogos(Sub() Clic(frm, "btnAgregarRubro_Click"), Sub(d)
                                                                     Dim g = Campo(Of DataGridView)(d, "dgvComisiones")
                                                                     Elegir(g, g.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, comision).id = com.id))
                                                                     Clic(d, "btnAceptar_Click")
                                                                 End Sub)
            Dim vinculo = usuario_comision.FillListByUsuCom(com.id, vendedor.id, conn).Single
            Assert.False(vinculo.vBaja)
            Dim filas = Control(Of DataGridView)(frm, "dgvComisionesUsuario").Rows.Cast(Of DataGridViewRow).ToList
            Assert.Equal(rub.v_NombreRubrosPadres, filas.Single.Cells(0).Value)
        End Using
    End Sub
End Class
