' Maintains weekly collection-target commissions: a grid lists them from the shared ClsEnumerados
' cache, and the selected one is loaded into an edit section. Cls.Comision is the record being
' shown or edited; grid selection, the new button and deletion all replace it.
' HabilitarSeccionDatos switches between browsing and editing. Saving validates the inputs,
' replaces the branch link and writes the commission and its rubro tree in one transaction. After
' a save or delete, the cache is cleared and the grid is rebound. Option Compare Text makes the =
' and <> string tests, such as EstadoFila = "N", case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports Telerik.WinControls.UI

Public Class FrmConfigurarComisionObjetivo

    ''' <summary>
    ''' Holds the current Comision, the pending Comision_sucursal and the open transaction, which
    ''' every handler below reads or changes.
    ''' </summary>
    Private Cls As New ClsComision
    Private bgsComision As New BindingSource
    Private cbxRadRubros As New RadCheckedDropDownList
    Private tree As New RadTreeView

    Private Sub FrmAbmComision_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' The unfiltered list is ordered by branch name, the same order btnBuscar_Click uses when
        ' the search box is empty.
        bgsComision.DataSource = ClsEnumerados.Instancia.lstComision.OrderBy(Function(c) c.vStrSucursal).ToList
        dgvComision.DataSource = bgsComision
        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsVariablesSesion.Instancia.Empresa.lstSucursalActivas
        End With
        FuncUtiles.cbxAjustaAncho(cbxSucursal)
        tvRubro.Nodes.Clear()
        tvRubro.CheckBoxes = True
        Cls.ArmarArbolRubros(tvRubro, ClsEnumerados.Instancia.lst_Rubro)
        ' The form opens in browse mode with the edit section locked.
        HabilitarSeccionDatos(False)
        txtbuscar.Control.Select()
    End Sub

    ''' <summary>
    ''' True unlocks the data fields and Guardar/Cancelar and locks the grid and the other buttons,
    ''' so the current record cannot change in the middle of an edit; False does the reverse.
    ''' </summary>
    Private Sub HabilitarSeccionDatos(ByVal valor As Boolean)
        gbxDatos.Enabled = valor
        btnGuardar.Enabled = valor
        btnCancelar.Enabled = valor
        btnNuevo.Enabled = Not valor
        btnEditar.Enabled = Not valor
        btnEliminar.Enabled = Not valor
        btnBuscar.Enabled = Not valor
        dgvComision.Enabled = Not valor
    End Sub

    ''' <summary>
    ''' Copies Cls.Comision into the controls. The branch combo changes only when the commission has
    ''' at least one branch link; otherwise the previous selection stays.
    ''' </summary>
    Private Sub CargarComision()

        With Cls.Comision

            If .lstComisionSucursal.Any Then
                cbxSucursal.SelectedValue = .lstComisionSucursal.First.sucursal_id
            End If
            txtNombre.Text = .nombre
            tvRubro.Nodes.Clear()
            tvRubro.CheckBoxes = True
            ' The tree is rebuilt each time a record loads, so check marks the user set earlier
            ' are not kept.
            Cls.ArmarArbolRubros(tvRubro, ClsEnumerados.Instancia.lst_Rubro)

            txtObjetivo.Text = .fijo
        End With
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        ' Editing works on the record already loaded by grid selection; "U" flags it as an update
        ' for PersistirComision.
        Cls.Comision.EstadoFila = "U"
        HabilitarSeccionDatos(True)

    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Cls.Comision = Nothing
        ' Marks the cleared record as new ("N"); btnGuardar_Click stamps fecha_vigencia only for
        ' this state.
        Cls.Comision.EstadoFila = "N"
        CargarComision()
        HabilitarSeccionDatos(True)

    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If dgvComision.SelectedRows.Count > 0 Then
            ' Deletion uses the grid's current row, so it does not depend on what Cls.Comision
            ' held before.
            Cls.Comision = dgvComision.CurrentRow.DataBoundItem
            If MessageBox.Show("¿Esta seguro que desea eliminar la Comisión " & Cls.Comision.nombre & "?", "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Cls.Comision.EstadoFila = "D"
                ' Deletion is persisted on its own, without the transaction that saving opens.
                Cls.PersistirComision()

                txtbuscar.Text = ""
                btnBuscar_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        HabilitarSeccionDatos(False)
        ' Reloading from the grid's current item throws away unsaved changes on screen.
        dgvComision_SelectionChanged(sender, e)
        ErrorProvider1.SetError(tvRubro, Nothing)
        ErrorProvider1.SetError(txtObjetivo, Nothing)
        ErrorProvider1.SetError(cbxSucursal, Nothing)

    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Clears the shared commission lists before lstComision is read again.
        LimpiarEnumerados()
        dgvComision.DataSource = Nothing
        If txtbuscar.TextLength > 0 Then
            ' The match is a case-insensitive substring, so "cob" finds "COBRANZA Norte"; filtered
            ' results keep cache order and are not sorted by branch.
            bgsComision.DataSource = ClsEnumerados.Instancia.lstComision.Where(Function(c) c.nombre.ToLower.Contains(txtbuscar.Text.ToLower)).ToList
        Else
            bgsComision.DataSource = ClsEnumerados.Instancia.lstComision.OrderBy(Function(c) c.vStrSucursal).ToList
        End If
        bgsComision.ResetBindings(False)
        dgvComision.DataSource = bgsComision
    End Sub

    Private Sub dgvComision_SelectionChanged(sender As Object, e As EventArgs) Handles dgvComision.SelectionChanged
        ' An empty list leaves Nothing as the current commission before the controls are loaded.
        If bgsComision.Count > 0 Then
            Cls.Comision = bgsComision(bgsComision.Position)
        Else
            Cls.Comision = Nothing
        End If
        CargarComision()

    End Sub

    ''' <summary>
    ''' The value is rejected when it is blank, unparsable or negative: "-5" and "abc" fail, "0"
    ''' passes. Cancelling keeps focus in the box and makes ValidateChildren return False.
    ''' </summary>
    Private Sub txtObjetivo_Validating(sender As Object, e As CancelEventArgs) Handles txtObjetivo.Validating

        With ErrorProvider1
            If txtObjetivo.Text.Trim = "" Then
                .SetError(txtObjetivo, "Debe ingresar un valor")

                e.Cancel = True
            Else
                Dim valorObjetivo As Decimal
                If Not Decimal.TryParse(txtObjetivo.Text, valorObjetivo) OrElse valorObjetivo < 0 Then
                    .SetError(txtObjetivo, "Debe ingresar un valor No negativo")

                    e.Cancel = True

                Else
                    .SetError(txtObjetivo, Nothing)
                    ErrorProvider1.SetError(txtObjetivo, Nothing)
                End If
            End If
        End With
    End Sub

    Private Sub LimpiarEnumerados()
        ClsEnumerados.Instancia.lstComision = Nothing
        ClsEnumerados.Instancia.lstUsuarioComision = Nothing
        ClsEnumerados.Instancia.lstComisionRubro = Nothing
        ClsEnumerados.Instancia.lstComisionServicio = Nothing
        ClsEnumerados.Instancia.lstComisionListaPrecio = Nothing
        ClsEnumerados.Instancia.lstComisionMarca = Nothing
        ClsEnumerados.Instancia.lstComisionComisionCondicion = Nothing
        ClsEnumerados.Instancia.lstComisionFormaPago = Nothing
        ClsEnumerados.Instancia.lstComisionSucursal = Nothing
    End Sub
    ''' <summary>
    ''' Copies this node's check state to every descendant, depth first.
    ''' </summary>
    Private Sub RecorrerNodos(ByVal treeNode As TreeNode)
        Try
            For Each NodoIterado As TreeNode In treeNode.Nodes
                NodoIterado.Checked = treeNode.Checked
                RecorrerNodos(NodoIterado)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checking or unchecking a rubro applies the same state to its whole subtree.
    ''' </summary>
    Private Sub tvRubro_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvRubro.AfterCheck
        Dim nodox As TreeNode = e.Node
        Dim Nodo As TreeNode
        If nodox.Nodes.Count > 0 Then
            For Each Nodo In nodox.Nodes
                Nodo.Checked = nodox.Checked
                RecorrerNodos(Nodo)
            Next
        End If
    End Sub


    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' ValidateChildren runs the Validating handlers, so a bad objective value stops the save
        ' here.
        If ValidateChildren = True Then
            With Cls.Comision
                If String.IsNullOrWhiteSpace(txtNombre.Text) Then
                    ' When the name is blank, it is built from the checked rubros.
                    .nombre = StrNombreNodosCheckeados(tvRubro.Nodes)
                Else
                    .nombre = txtNombre.Text
                End If
                .periodo = "SEMANAL"
                If .EstadoFila = "N" Then
                    .fecha_vigencia = ClsVariablesSesion.Instancia.FechaHora
                End If
                .tipo = "COBRANZA"
                .fijo = txtObjetivo.Text
                .porcentaje = 0
                ' Existing branch links are marked "D" and a new "N" link is added, so a save
                ' replaces the branch assignment instead of editing it.
                For Each cSucursal In Cls.Comision.lstComisionSucursal
                    cSucursal.EstadoFila = "D"
                Next
                Cls.Comision_sucursal = Nothing
                ' Find returns Nothing when no active branch has the selected id.
                Cls.Comision_sucursal.Sucursal = ClsVariablesSesion.Instancia.Empresa.lstSucursalActivas.Find(Function(s) s.id = cbxSucursal.SelectedValue)

                Cls.Comision_sucursal.EstadoFila = "N"
                Cls.Comision.lstComisionSucursal.Add(Cls.Comision_sucursal)


                Dim salir As Boolean = False

                ' Both persist calls must run inside this transaction so the commission and its
                ' rubros are committed or rolled back together. On failure, edit mode stays on so
                ' the user can retry.
                Cls.IniciarTrn()

                Try
                    Cls.PersistirComision()
                    Cls.PersistirConfigurarComision(Nothing, tvRubro)
                    Cls.gettrn.Commit()
                    salir = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

                If salir Then
                    MessageBox.Show(My.Resources.cargarExito, "Alta de Comisión", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    txtbuscar.Text = ""
                    ' Clearing the search shows the full list again, including the saved record.
                    btnBuscar_Click(Nothing, Nothing)
                    HabilitarSeccionDatos(False)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' A checked node's text stands for its whole subtree; descent happens only under unchecked
    ''' nodes. Example: A checked with children A1 and A2, and B unchecked with only B1 checked,
    ''' gives "A, B1".
    ''' </summary>
    Private Function StrNombreNodosCheckeados(ByVal Nodos As TreeNodeCollection) As String
        Dim nombre As String = ""
        For Each nodo As TreeNode In Nodos

            If nodo.Checked Then
                If nombre <> "" Then
                    nombre &= ", "
                End If
                nombre &= nodo.Text
            End If
            Dim nombreHijos As String = If(nodo.Checked, "", StrNombreNodosCheckeados(nodo.Nodes))
            If nombreHijos <> "" Then
                If nombre <> "" Then
                    nombre &= ", "
                End If
                nombre &= nombreHijos
            End If
        Next
        Return nombre
    End Function

End Class
