Imports modEntities

''' <summary>Alta de un cliente con su primera dirección de entrega (en la zona elegida). Al aceptar, el cliente queda en Tag.</summary>
Public Class FrmCliente
    Inherits FrmAsociado

    Private cbxZona As New ComboBox With {.Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "nombre"}

    Public Sub New()
        MyBase.New(New cliente)
        pnlRelaciones.Visible = False
        chkBaja.Visible = False
        Dim todo = Controls(0)
        todo.Controls.Add(Campo("Zona de entrega", cbxZona))
        todo.Controls.SetChildIndex(todo.Controls(todo.Controls.Count - 1), todo.Controls.IndexOf(lblMensaje))
        ' La lista se enlaza con el combo ya puesto en el formulario, que es quien la muestra.
        cbxZona.DataSource = ClsEnumerados.Instancia.lstZona
    End Sub

    Protected Overrides Sub GuardarDetalle()
        Dim ses = ClsVariablesSesion.Instancia
        Dim cs As New cliente_sucursal With {.cliente_id = Cliente.id, .direccion = Cliente.domicilio, .fecha_alta = ses.FechaHoy,
                                             .zona_id = If(cbxZona.SelectedItem Is Nothing, 0, CType(cbxZona.SelectedItem, zona).id)}
        cs.Insert(ses.getConn, ses.getTrn)
        Cliente.lst_Cliente_sucursal = Nothing
    End Sub
End Class
