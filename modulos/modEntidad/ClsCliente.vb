Imports modEntities

''' <summary>Operaciones de un cliente.</summary>
Public Class ClsCliente
    Inherits ClsMain

    Public Property Cliente As cliente

    ''' <summary>Guarda las relaciones del cliente (origen: el cliente) en la transacción en curso.</summary>
    Public Sub PersistirRelaciones()
        For Each r In Cliente.lst_Relacion
            r.entidad_id = Cliente.id
            r.InsertUpdate(getConn, gettrn)
        Next
    End Sub

    ''' <summary>Borra las relaciones del cliente cuya entidad destino ya no existe.</summary>
    Public Sub VerificarRelaciones()
        Dim huerfanas = Cliente.lst_Relacion.FindAll(Function(r) r.id <> 0 AndAlso r.Entidad_destino.id = 0)
        If Not huerfanas.Any Then Exit Sub
        For Each r In huerfanas
            r.Delete(getConn, gettrn)
            Cliente.lst_Relacion.Remove(r)
        Next
    End Sub

    ''' <summary>Si el cliente está bloqueado, lo avisa y devuelve True.</summary>
    Public Shared Function EstaBloqueado(cli As cliente) As Boolean
        If Not cli.EstaBloqueado() Then Return False
        MessageBox.Show("El cliente " & cli.ApeyNom & " está bloqueado: no se le puede facturar.", "Cliente bloqueado",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return True
    End Function

    ''' <summary>Una tabla con los datos del cliente (y de la dirección de entrega, si se da); con el saldo si se pide.</summary>
    Public Shared Function getTableDatosCliente(cli As cliente, cs As cliente_sucursal, mostrarSaldo As Boolean, ancho As Integer) As TableLayoutPanel
        Dim t As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2}
        If ancho > 0 Then t.Width = ancho
        Dim fila = Sub(rotulo As String, valor As String)
                       t.Controls.Add(New Label With {.Text = rotulo, .AutoSize = True, .Font = New Font(t.Font, FontStyle.Bold)})
                       t.Controls.Add(New Label With {.Text = valor, .AutoSize = True})
                   End Sub
        If cli Is Nothing OrElse cli.id = 0 Then
            fila("Cliente", "(sin cliente)")
            Return t
        End If
        fila("Cliente", cli.ApeyNom)
        fila("Documento", cli.nro_documento.ToString)
        fila("CUIT / CUIL", cli.cuil)
        fila("Condición de IVA", cli.iva)
        fila("Domicilio", cli.domicilio)
        If cs IsNot Nothing Then fila("Entrega", cs.direccion)
        If mostrarSaldo Then fila("Saldo", cli.Saldo(Date.MaxValue, Nothing, Nothing, Date.MinValue).ToString("N2"))
        Return t
    End Function
End Class
