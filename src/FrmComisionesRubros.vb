' Lets an operator filter a branch's active users and link commissions to the selected user, then
' lists the rubros those commissions cover. Load binds the combos before filling the grids,
' because FiltrarUsuarios reads the combos' selected values. It then removes the commission and
' rubro tabs, leaving the user tab visible. Picking a row in the users grid sets Cls.UsuarioSel,
' which FiltrarComisionesUsuario reads. btnAgregarRubro writes a usuario_comision row through the
' session connection and transaction, then refreshes that view.
Option Compare Text
Imports modComunicacion
Imports modEntities
Imports modPermisos
Imports modFunciones
Imports modStock
Imports modWeb
Imports MySql.Data.MySqlClient
Imports modEstilos
Imports System.Data
Imports modImagenes
Imports modReportes
Imports Telerik.Reporting
Imports Telerik.ReportViewer.WinForms
Imports modServicios
Public Class FrmComisionesRubros
  ''' <summary>
  ''' Shared selection state: UsuarioSel comes from the users grid and Comision from the commissions
  ''' grid, and the handlers below read both.
  ''' </summary>
  Dim Cls As New ClsComision

  Private Sub FrmComisionesRubros_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
    AdecuarEstilos()
    InicializarControles()
    CargarArbol()
    CargarServicios()
    FiltrarUsuarios()
    FiltrarComisiones()
    ' The user tab is selected before the other two tabs are removed; their grids were already
    ' filled above.
    tbcComisiones.SelectedTab = tbpUsuarios
    tbcComisiones.TabPages.Remove(tbpComisiones)
    tbcComisiones.TabPages.Remove(tbpRubros)

  End Sub

  Private Sub AdecuarEstilos()

    btnAgregarRubro.Image = My.Resources.Resources.right
    btnAgregarServicio.Image = My.Resources.Resources.right
    btnAgregarUsuario.Image = My.Resources.Resources.down
    btnComNueva.Image = My.Resources.Resources.add

  End Sub

  Private Sub InicializarControles()

    With cbxSucursal
      .ValueMember = "id"
      .DisplayMember = "nombre"
      .DataSource = ClsVariablesSesion.Instancia.Empresa.Sucursales
    End With

    With cbxRol
      .ValueMember = "id"
      .DisplayMember = "nombre"
      Dim lstRoles As New List(Of rol)
      Dim Todos As New rol
      Todos.nombre = "(Todos)"
      lstRoles.Add(Todos)
      If ClsVariablesSesion.Instancia.Usuario.superusuario Then
        lstRoles.AddRange(ClsEnumerados.Instancia.Roles.OrderBy(Function(x) x.nombre).ToList)
      Else
        ' Users who are not superusers do not see roles whose name starts with "_".
        lstRoles.AddRange(ClsEnumerados.Instancia.Roles.FindAll(Function(x) x.nombre.Substring(0, 1).Contains("_") = False).OrderBy(Function(z) z.nombre).ToList)
      End If
      .DataSource = lstRoles
    End With

    cbxAjustaAncho(cbxRol)
  End Sub

  Private Sub tbcComisiones_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcComisiones.SelectedIndexChanged
    ' On the user tab only one user can be selected, so CurrentRow identifies the single user that
    ' commissions are added to.
    dgvUsuarios.MultiSelect = Not tbcComisiones.SelectedTab Is tbpUsuarios
  End Sub

  Private Function getComision() As comision
    Dim ComisionSel As comision
    Dim frm As Form

    ' This instance exists only for the permission check and is disposed before the real dialog
    ' opens. The result decides the first constructor flag.
    Dim frmPermiso As New FrmComision(True, True)
    If ClsPermisos.getPermisoForm(frmPermiso) Then
      frm = New FrmComision(True, True)
    Else
      frm = New FrmComision(False, True)
    End If
    frmPermiso.Dispose()
    If frm.ShowDialog = DialogResult.OK Then
      ComisionSel = frm.Tag
    Else
      ' On cancel an empty comision is returned, and callers treat an id that is not above 0 as
      ' "nothing chosen".
      ComisionSel = New comision
    End If
    frm.Dispose()

    Return ComisionSel
  End Function

  Private Sub CargarArbol()
    tvRubros.Nodes.Clear()
    ClsRubro.ArmarArbolRubros(tvRubros, ClsEnumerados.Instancia.lst_Rubro, True)
  End Sub

  Private Sub btnAgregarRubro_Click(sender As Object, e As EventArgs) Handles btnAgregarRubro.Click
    If tbcComisiones.SelectedTab Is tbpUsuarios Then
      'Recupero o creo la comisión
      Dim ComisionSel As comision = getComision()
      If ComisionSel.id > 0 Then
        'Recupero o creo el rubro del usuario
        Dim UsuarioComision As usuario_comision = Cls.UsuarioSel.lst_UsuarioComision.Find(Function(x) x.comision_id = ComisionSel.id)
        If UsuarioComision Is Nothing Then
          UsuarioComision = New usuario_comision
          UsuarioComision.comision_id = ComisionSel.id
          UsuarioComision.usuario_id = Cls.UsuarioSel.id
        End If

        ' Resetting fecha_baja to the column default reactivates a link that had been ended.
        UsuarioComision.fecha_baja = dbCOLUMNS.getDefaultValue(UsuarioComision.fecha_baja.GetType)

        With UsuarioComision
          .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        End With

        ' The cached list is dropped just before the refresh below reads it again.
        Cls.UsuarioSel.lst_UsuarioComision = Nothing

        FiltrarComisionesUsuario()

      End If
    End If
  End Sub

  Private Sub CargarServicios()
    Dim lstCuentas As New List(Of Integer)
    lstCuentas.Add(ClsVentaContable.CuentaServicio.id)
    lstCuentas.Add(ClsVentaContable.CuentaMateriales.id)
    ' Only services booked to the service or materials account are offered.
    dgvServicios.DataSource = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) lstCuentas.Contains(x.cuenta_id))
  End Sub

  Private Sub FiltrarUsuarios()
    ' When Asignado is Nothing, no filter is applied. When it is True, only users with a deposit
    ' in a sector of the selected branch are kept; when False, only users without one.
    Dim Asignado As Boolean? = cbxFilUsuAsig.SelectedValue
    If cbxSucursal.SelectedItem IsNot Nothing Then
      dgvUsuarios.DataSource = DirectCast(cbxSucursal.SelectedItem, sucursal).lst_UsuarioSucursal.Where(Function(u) (u.Usuario.activo And ContienePalabras(u.Usuario.usuario, txtFiltrarUsuario.Text)) And (CBool(cbxRol.SelectedValue = 0) OrElse u.Usuario.lst_UsuarioRol.Exists(Function(x) x.rol_id = cbxRol.SelectedValue)) And (If(Asignado.HasValue, Asignado = ClsEnumerados.Instancia.lstDepositoUsuario.Exists(Function(x) (x.entidad_id = u.usuario_id) And (x.Deposito.Sector.sucursal_id = cbxSucursal.SelectedValue)), True))).OrderBy(Function(u) u.Usuario.usuario).Select(Function(u) u.Usuario).ToList
    Else
      dgvUsuarios.DataSource = New List(Of usuario)
    End If
  End Sub

  Private Sub FiltrarComisiones()
    dgvComisiones.DataSource = ClsEnumerados.Instancia.lstComision
  End Sub

  Private Sub dgvComisiones_SelectionChanged(sender As Object, e As EventArgs) Handles dgvComisiones.SelectionChanged
    If Not dgvComisiones.CurrentRow Is Nothing Then
      Cls.Comision = dgvComisiones.CurrentRow.DataBoundItem
    Else
      Cls.Comision = Nothing
    End If
    DetalleComision()

  End Sub

  Private Sub dgvUsuarios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvUsuarios.SelectionChanged
    ' TryCast yields Nothing for a row that is not a usuario, which leaves no user selected.
    Cls.UsuarioSel = If(dgvUsuarios.CurrentRow Is Nothing, Nothing, TryCast(dgvUsuarios.CurrentRow.DataBoundItem, usuario))
    FiltrarComisionesUsuario()
  End Sub

  Private Sub DetalleComision()
    With Cls.Comision
      lblComDetalle.Text = "Detalle de Comisión: " & .nombre & " | " & .v_TipoValor

    End With
  End Sub

  Private Sub FiltrarComisionesUsuario()
    Dim lstComRubro As New List(Of comision_rubro)
    ' Links are grouped by comision_id, so a commission linked twice adds its rubros only once.
    For Each x As comision In (From xx In Cls.UsuarioSel.lst_UsuarioComision Group By xx.comision_id Into Group Select Group.First.Comision).ToList

      lstComRubro.AddRange(x.lstComisionRubro)
    Next


    ' One row is produced per rubro. For example, if commissions A and B both cover rubro X, X
    ' appears once with "A, B" built from each commission's vNombreTipoValor.
    dgvComisionesUsuario.DataSource = (From cr In lstComRubro Group By cr.rubro_id Into Group Select vRubro = Group.First.Rubro.v_NombreRubrosPadres, vComisiones = String.Join(", ", From crr In Group Select crr.Comision.vNombreTipoValor)).ToList
    ' The columns size to their cells (AllCells) after each new list, which Mono does not do by itself.
    dgvComisionesUsuario.AutoResizeColumns()
  End Sub


End Class
