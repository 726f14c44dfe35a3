Imports Xunit
Imports modEntities

''' <summary>La dirección de entrega del cliente, como la agrega y modifica la pantalla del contrato.</summary>
Public Class ClienteSucursalTests

    ''' <summary>Completa el diálogo de la dirección: primero sin dirección (no se acepta y lo avisa), después con la dada.</summary>
    Private Shared Sub Completar(d As Form, descripcion As String, direccion As String, ByRef aviso As String)
        ' campo reads FrmClienteSucursal's non-public instance fields by reflection. If a field is
        ' renamed, GetField returns Nothing and GetValue throws.
        Dim campo = Function(n As String) CType(GetType(modEntidad.FrmClienteSucursal).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d), Control)
        ' The first press of the dialog's AcceptButton is made with an empty address, so the
        ' message it leaves in lblMensaje can be captured.
        campo("txtDireccion").Text = ""
        CType(d.AcceptButton, Button).PerformClick()
        aviso = campo("lblMensaje").Text
        ' The second press uses the given description and address and is expected to close the
        ' dialog with those values saved.
        campo("txtDescripcion").Text = descripcion
        campo("txtDireccion").Text = direccion
        CType(d.AcceptButton, Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ElContratoAgregaYModificaLaDireccionDeEntregaDelCliente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "ENTREGA", .ApeyNom = "CLIENTE ENTREGA", .iva = "CONSUMIDOR FINAL", .domicilio = "MITRE 10"}
        cli.Insert(conn, Nothing)
        Dim aviso = ""
        ' La pestaña de entrega, mientras dura la prueba.
        Dim antes = parametro.GetValor("USA ENTREGA EN CONTRATO", "0", "")
        ' The sucursal_id 0 row is the one that is switched on and later restored.
        Dim usa = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "USA ENTREGA EN CONTRATO", "sucursal_id", 0).Single
        usa.valor = "1" : usa.Update(conn, Nothing)
        Try
            Using frm As New FrmContratoServicio(cli, ClsVariablesSesion.Instancia)
                frm.Show()
                ' Clic calls the form's handler by its name. The dialog it opens reaches Completar
                ' as d, which first triggers the warning and then saves "CASA", "MITRE 10".
                ConDialogos(Sub() Clic(frm, "btnAgregarClienteSuc_Click"), Sub(d) Completar(d, "CASA", "MITRE 10", aviso))
                Assert.Equal("Ingrese la dirección.", aviso)
                ' Only one delivery address may exist for the new client after the add.
                Dim guardada = TablaDB.ClsEntidadAbstract.FillListBy(Of cliente_sucursal)(conn, "cliente_id", cli.id).Single
                Assert.Equal("CASA", guardada.descripcion)
                Dim combo = Control(Of ComboBox)(frm, "cbxClienteSuc")
                ' After the add, the contract's combo must have the saved address selected,
                ' compared by id.
                Assert.Equal(guardada.id, CType(combo.SelectedItem, cliente_sucursal).id)

                ConDialogos(Sub() Clic(frm, "btnModificarClienteSuc_Click"), Sub(d) Completar(d, "OFICINA", "SARMIENTO 20", aviso))
                ' The entity is re-read from the database, so the assertions see what the modify
                ' path stored and not the earlier in-memory values.
                guardada.Fill(guardada.id, conn)
                Assert.Equal("SARMIENTO 20", guardada.direccion)
                Assert.Equal("OFICINA", guardada.descripcion)
                ' The modify path updates the existing row; a second row would fail this Single.
                Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of cliente_sucursal)(conn, "cliente_id", cli.id))
            End Using
        Finally
            ' Restored in Finally so a failed assertion does not leave the parameter switched on
            ' for other tests.
            usa.valor = antes : usa.Update(conn, Nothing)
        End Try
    End Sub
End Class
