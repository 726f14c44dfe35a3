Imports modEntities
Imports Xunit

''' <summary>Asignar comisiones a los vendedores de una sucursal desde FrmAsignacionDeComision.</summary>
Public Class AsignacionDeComisionTests
    <Fact>
    Public Sub ElVendedorDeLaSucursalRecibeLaComisionUnaVezPorTipo()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim rolVenta As New rol With {.nombre = "VENTAS"}
        ' The PERMISOS adicional VENDEDOR on the role is what makes the new user a seller for the
        ' form.
        rolVenta.setAdicional("PERMISOS", "VENDEDOR")
        rolVenta.Insert(conn, Nothing)
        Dim vendedor As New usuario With {.usuario = "v" & Guid.NewGuid.ToString("N").Substring(0, 8), .ApeyNom = "VENDEDOR ASIGNADO", .activo = True}
        vendedor.Insert(conn, Nothing)
        Call New usuario_rol With {.usuario_id = vendedor.id, .rol_id = rolVenta.id}.Insert(conn, Nothing)
        ' Links the seller to sucursal 1, the one chosen in cbxSucursales below, so the seller
        ' appears in dgvVendedores.
        Call New usuario_sucursal With {.usuario_id = vendedor.id, .sucursal_id = 1}.Insert(conn, Nothing)
        ' The tipo includes the user name, so exactly one row in dgvComisiones matches this run's
        ' commission.
        Dim com As New comision With {.nombre = "VENTA 5%", .tipo = "VENTA " & vendedor.usuario, .porcentaje = 5D}
        com.Insert(conn, Nothing)
        ' Clears the cached lists so the form loads the role, user and commission inserted above.
        ClsEnumerados.Instancia.Limpiar()

        ' The same steps run twice on a fresh form: the first pass adds the commission, the second
        ' must find it already assigned and still end with a single row and a single stored link.
        For vez = 1 To 2
            Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmAsignacionDeComision(ClsVariablesSesion.Instancia), False)
            frm.Show()
            Control(Of ComboBox)(frm, "cbxSucursales").SelectedValue = 1
            Dim vendedores = Control(Of DataGridView)(frm, "dgvVendedores")
            Elegir(vendedores, vendedores.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, usuario).id = vendedor.id))
            Dim asignadas = Control(Of DataGridView)(frm, "dgvUsuarioComision")
            ' La segunda vez la comisión ya está asignada: se muestra y no se agrega de nuevo.
            Assert.Equal(vez - 1, asignadas.RowCount)
            Dim comisiones = Control(Of DataGridView)(frm, "dgvComisiones")
            Elegir(comisiones, comisiones.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("Comision").FormattedValue = "VENTA 5%" AndAlso r.Cells("Tipo").FormattedValue = com.tipo))
            ' Agregar and Guardar may show message boxes; ConDialogos with no handler lets the
            ' clicks return.
            ConDialogos(Sub() Control(Of Button)(frm, "btnAgregar").PerformClick(), Nothing)
            Dim fila = Assert.Single(asignadas.Rows.Cast(Of DataGridViewRow))
            ' The assigned row shows name, type, 5 formatted as N2 in the current culture, and
            ' PORCENTAJE.
            Assert.Equal({"VENTA 5%", com.tipo, 5D.ToString("N2"), "PORCENTAJE"}, fila.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))
            ConDialogos(Sub() Control(Of Button)(frm, "btnGuardar").PerformClick(), Nothing)
            frm.Close()
            ' After each save the database holds exactly one link for this commission and seller,
            ' and it is not marked as a baja.
            Dim vinculo = Assert.Single(usuario_comision.FillListByUsuCom(com.id, vendedor.id, conn))
            Assert.False(vinculo.vBaja)
        Next
    End Sub
End Class
