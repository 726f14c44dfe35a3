Imports modEntities

''' <summary>
''' Los platos a elaborar en una orden de producción: una línea por producto con su cantidad solicitada. Con una excepción
''' de contrato, suma al abrir su cantidad a los platos del menú de su servicio en el calendario del día. Al aceptar guarda todo.
''' </summary>
Public Class FrmOrdenProduccion
    Inherits Form

    ''' <summary>
    ''' The order being edited. Its line list is shared by AgregarExcepcion, Mostrar and
    ''' btnAceptar_Click, and all three skip lines whose EstadoFila is "D".
    ''' </summary>
    Private ReadOnly Orden As orden_produccion
    ''' <summary>
    ''' The user can neither add nor delete rows, so each grid row stays tied to the line whose
    ''' object Mostrar stored in the row's Tag.
    ''' </summary>
    Private ReadOnly dgvLineas As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .AutoSize = True}
    Private WithEvents btnCancelar As New Button With {.Text = "Cancelar", .AutoSize = True}

    ''' <summary>
    ''' The columns are created before AgregarExcepcion and Mostrar run, because Mostrar adds each
    ''' row's values by position: plate first, then quantity.
    ''' </summary>
    Public Sub New(orden As orden_produccion, excepcion As contrato_excepcion)
        Me.Orden = orden
        Text = "Orden de producción Nro " & orden.nro_orden & " - " & orden.fecha.ToShortDateString
        Size = New Size(560, 420)
        StartPosition = FormStartPosition.CenterParent
        dgvLineas.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Plato", .Name = "colPlato", .ReadOnly = True, .Width = 340})
        dgvLineas.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Cantidad", .Name = "colCantidad", .Width = 120})
        Dim botones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        botones.Controls.AddRange({btnCancelar, btnAceptar})
        Controls.Add(dgvLineas)
        Controls.Add(botones)
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' The exception is applied only when it exists and its quantity is above zero. It changes
        ' the lines in memory only; nothing is written until Aceptar.
        If excepcion IsNot Nothing AndAlso excepcion.cantidad > 0 Then AgregarExcepcion(excepcion)
        Mostrar()
    End Sub

    ''' <summary>Suma la cantidad de la excepción a cada plato del menú de su servicio para el día, con su vínculo al contrato.</summary>
    Private Sub AgregarExcepcion(exc As contrato_excepcion)
        ' Takes the calendar products for the order's date whose menu belongs to the exception's
        ' service. A plate that appears in two such calendar products receives the quantity twice.
        ' For example, with a quantity of 5 the plate gets 10, through two links.
        For Each cp In calendario_producto.FillListByFecha(Orden.fecha, ClsVariablesSesion.Instancia.getConn).FindAll(Function(x) x.Menu_plato.Menu.servicio_id = exc.servicio_id)
            ' Reuses the plate's line unless that line is marked "D", so quantities add up on one
            ' line per product instead of creating duplicates.
            Dim linea = Orden.lstOrdenProduccionLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id = cp.Menu_plato.producto_id)
            If linea Is Nothing Then
                ' The new line goes into the order's list so that Mostrar shows it and Aceptar
                ' saves it.
                linea = New orden_produccion_linea With {.orden_produccion_id = Orden.id, .producto_id = cp.Menu_plato.producto_id}
                Orden.lstOrdenProduccionLinea.Add(linea)
            End If
            ' A link for this contract and calendar product means the quantity is already counted.
            ' Skipping here keeps a line at 25 from rising again to 30 for the same exception.
            If linea.lstContratoCalendarioProducto.Exists(Function(x) x.contrato_id = exc.contrato_id AndAlso x.calendario_producto_id = cp.id) Then Continue For
            linea.cantidad_solicitada += exc.cantidad
            linea.lstContratoCalendarioProducto.Add(New contrato_calendario_producto With {.contrato_id = exc.contrato_id, .calendario_producto_id = cp.id, .cantidad = exc.cantidad})
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch, one row per line that is not deleted.
    ''' </summary>
    Private Sub Mostrar()
        dgvLineas.Rows.Clear()
        For Each l In Orden.lstOrdenProduccionLinea.FindAll(Function(x) x.EstadoFila <> "D")
            Dim i = dgvLineas.Rows.Add(l.Producto.descripcion, l.cantidad_solicitada)
            dgvLineas.Rows(i).Tag = l
        Next
    End Sub

    ''' <summary>
    ''' Every row is validated before anything is written, so a bad cell aborts the save with
    ''' nothing touched.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        For Each r As DataGridViewRow In dgvLineas.Rows
            ' An empty or non-numeric cell fails. Negative values are rejected, while zero is
            ' accepted and means the line is removed.
            If Not IsNumeric(r.Cells("colCantidad").Value) OrElse CDec(r.Cells("colCantidad").Value) < 0 Then
                MessageBox.Show("Ingrese una cantidad válida para " & CStr(r.Cells("colPlato").Value) & ".", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Next
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The same connection and transaction go to every Delete and InsertUpdate below, so the
        ' whole order saves or nothing does.
        Dim trn = ClsVariablesSesion.Instancia.IniciarTrn
        Try
            For Each r As DataGridViewRow In dgvLineas.Rows
                Dim l = DirectCast(r.Tag, orden_produccion_linea)
                l.cantidad_solicitada = CDec(r.Cells("colCantidad").Value)
                l.orden_produccion_id = Orden.id
                ' A zero quantity deletes the line's saved contract links (id > 0) first and then
                ' the line itself if it was saved. Unsaved objects are simply not written.
                If l.cantidad_solicitada = 0 Then
                    For Each c In l.lstContratoCalendarioProducto.FindAll(Function(x) x.id > 0)
                        c.Delete(conn, trn)
                    Next
                    If l.id > 0 Then l.Delete(conn, trn)
                    Continue For
                End If
                ' Saving the line first gives it the id that each contract link receives just
                ' below.
                l.InsertUpdate(conn, trn)
                For Each c In l.lstContratoCalendarioProducto
                    c.orden_produccion_linea_id = l.id
                    c.InsertUpdate(conn, trn)
                Next
            Next
            ' The commit runs only after every row has been processed. Setting DialogResult to OK
            ' then closes the dialog.
            trn.Commit()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' After a rollback the dialog stays open. The line objects keep the quantities
            ' assigned above.
            trn.Rollback()
            MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
    End Sub

End Class
