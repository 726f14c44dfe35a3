Imports modEntities

''' <summary>
''' Remito de salida de existencia: para un proveedor (devolución) o un cliente, con los lotes dados. Muestra cada lote con la
''' cantidad a remitir (no más que la del lote); al aceptar guarda el remito con una línea por lote, descuenta el stock de
''' cada depósito y la cantidad de cada lote, en una transacción.
''' </summary>
Public Class FrmRemitoExistencia
    Inherits Form

    Private ReadOnly Cls As New ClsRemito
    Private ReadOnly _esCliente As Boolean
    Private ReadOnly _cliente As cliente
    Private ReadOnly _lotes As List(Of producto_lote)
    Private ReadOnly dgvLotes As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Right}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}

    ''' <summary>esCliente elige el destino: el cliente o el proveedor; remito (si lo hay) es el que se está completando.</summary>
    Public Sub New(esCliente As Boolean, proveedor As proveedor, cliente As cliente, remito As remito, lstLotes As List(Of producto_lote), soloLectura As Boolean)
        _esCliente = esCliente
        _cliente = cliente
        _lotes = If(lstLotes, New List(Of producto_lote))
        Cls.Proveedor = proveedor
        Cls.Remito = If(remito, New remito)
        Text = "Remito a " & If(esCliente, "cliente", "proveedor") & ": " & If(esCliente, If(cliente Is Nothing, "", cliente.ToString), If(proveedor Is Nothing, "", proveedor.razon_social))
        LotesEnGrilla.Armar(Me, dgvLotes, btnAceptar, btnCancelar, _lotes, soloLectura)
        btnAceptar.Enabled = Not soloLectura
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim cantidades = LotesEnGrilla.Cantidades(dgvLotes, _lotes, "remitir")
        If cantidades Is Nothing Then Return
        Cls.IniciarTrn()
        Try
            With Cls.Remito
                .fecha = ClsMain.FechaHora
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                If _esCliente Then
                    .entidad_id = If(_cliente Is Nothing, 0, _cliente.id)
                Else
                    .proveedor_id = If(Cls.Proveedor Is Nothing, 0, Cls.Proveedor.id)
                End If
                .InsertUpdate(Cls.getConn, Cls.gettrn)
            End With
            Dim egresos As New List(Of producto_cantidad)
            For i = 0 To _lotes.Count - 1
                If cantidades(i) = 0 Then Continue For
                Dim l = _lotes(i)
                Dim rl As New remito_linea With {.remito_id = Cls.Remito.id, .producto_id = l.producto_id, .cantidad = cantidades(i), .deposito_id = l.deposito_id}
                rl.Insert(Cls.getConn, Cls.gettrn)
                egresos.Add(New producto_cantidad With {.producto_id = l.producto_id, .deposito_id = l.deposito_id, .cantidad = cantidades(i)})
                l.cantidad -= cantidades(i)
                l.Update(Cls.getConn, Cls.gettrn)
            Next
            ClsProductoCantidad.ActualizarStock("EGRESO", If(_esCliente, "REMITO CLIENTE", "REMITO PROVEEDOR"), False, egresos, Cls.Remito)
            Cls.gettrn.Commit()
        Catch ex As Exception
            Cls.gettrn.Rollback()
            For Each l In _lotes
                l.Fill(l.id, ClsVariablesSesion.Instancia.getConn)
            Next
            MessageBox.Show("No se pudo guardar el remito." & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try
        MessageBox.Show("El remito se guardó correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
