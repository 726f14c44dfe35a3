' Windows form for assigning commissions to salespeople. Choosing a branch builds the seller list
' from active users holding a VENDEDOR permission, optionally limited to that branch. Selecting a
' seller sets Cls.Vendedor and shows that seller's active assignments. Add and Remove change that
' seller's in-memory assignment list, and Save persists the whole seller list inside one
' transaction.
Imports modEntities
Imports modEstilos

Public Class FrmAsignacionDeComision
    ''' <summary>
    ''' Shared by every handler: it holds the selected seller (Vendedor) that additions act on, and
    ''' the transaction used by Save.
    ''' </summary>
    Private Cls As New ClsComision

    Private bgsVendedores As New BindingSource
    Private bgsComisiones As New BindingSource
    Private bgsUsuarioComision As New BindingSource


    ''' <summary>
    ''' Rebuilt on each branch change. It is both the grid's source and the list Save persists, so
    ''' unsaved edits to listed sellers live only in these objects.
    ''' </summary>
    Private lstUsuariosVendedores As New List(Of usuario)

    ''' <summary>
    ''' The given session becomes the shared instance that Load later reads for styling.
    ''' </summary>
    Public Sub New(ByVal VariableSesion As ClsVariablesSesion)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ClsVariablesSesion.Instancia = VariableSesion
    End Sub

    Private Sub FrmAsignacionDeComision_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' Only the columns defined in the designer are shown.
        dgvComisiones.AutoGenerateColumns = False
        dgvVendedores.AutoGenerateColumns = False
        dgvUsuarioComision.AutoGenerateColumns = False


        With cbxSucursales
            .DisplayMember = "v_EmpresaSucursal"
            .ValueMember = "id"
            .DataSource = Cls.CargarSucursales()
        End With



        bgsComisiones.DataSource = ClsEnumerados.Instancia.lstComision
        dgvVendedores.DataSource = bgsVendedores
        dgvComisiones.DataSource = bgsComisiones
        dgvUsuarioComision.DataSource = bgsUsuarioComision

    End Sub

    Private Sub dgvVendedores_SelectionChanged(sender As Object, e As EventArgs) Handles dgvVendedores.SelectionChanged
        If bgsVendedores.Count > 0 Then
            ' The current row becomes Cls.Vendedor, which AsignarComision and the
            ' active-assignment filters below rely on.
            Cls.Vendedor = CType(bgsVendedores.Item(bgsVendedores.Position), usuario)

            ' An assignment counts as active only while fecha_baja still equals this sentinel
            ' date. A fresh filtered list is built each time, so stamped rows drop out of the
            ' grid.
            bgsUsuarioComision.DataSource = (From uc In Cls.Vendedor.lst_UsuarioComision Where uc.fecha_baja = CDate("1900-01-01 00:00:00") Select uc).ToList
            bgsUsuarioComision.ResetBindings(False)
        End If
    End Sub

    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        If dgvComisiones.SelectedRows.Count > 0 Then
            ' A False result means the commission or its type is already assigned, as the message
            ' below reports.
            If Cls.AsignarComision(CType(dgvComisiones.CurrentRow.DataBoundItem, comision)) Then
                bgsUsuarioComision.DataSource = (From uc In Cls.Vendedor.lst_UsuarioComision Where uc.fecha_baja = CDate("1900-01-01 00:00:00") Select uc).ToList
                bgsUsuarioComision.ResetBindings(False)
            Else
                MessageBox.Show("Esta comisión (o su tipo) ya existe en Comisiones Asignadas.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If bgsUsuarioComision.Count > 0 Then
            Dim uc As usuario_comision = CType(bgsUsuarioComision.Item(bgsUsuarioComision.Position), usuario_comision)
            ' Soft removal: the row stays in lst_UsuarioComision with a removal timestamp, so
            ' persistence still sees it. The refilter then hides it from the grid.
            uc.fecha_baja = ClsMain.FechaHora
            bgsUsuarioComision.DataSource = (From u In Cls.Vendedor.lst_UsuarioComision Where u.fecha_baja = CDate("1900-01-01 00:00:00") Select u).ToList
            bgsUsuarioComision.ResetBindings(False)
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If bgsVendedores.Count > 0 Then
            Dim _confirm As Boolean = False

            ' The transaction opens before persisting. It is committed on success and rolled back
            ' on any exception, and the success message appears only after a commit.
            Cls.IniciarTrn()
            Try
                ' Passes every listed seller, not only the selected one, so edits made to several
                ' sellers are saved together.
                Cls.PersisitirUsuarioComision(lstUsuariosVendedores)

                Cls.gettrn.Commit()

                _confirm = True
            Catch ex As Exception

                Cls.gettrn.Rollback()
                MessageBox.Show("Ocurrió un error al intentar guardar los datos." & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            If _confirm Then
                MessageBox.Show(My.Resources.actualizarExito, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    Private Sub cbxSucursales_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxSucursales.SelectedIndexChanged
        If cbxSucursales.SelectedItem IsNot Nothing Then
            lstUsuariosVendedores = New List(Of usuario)

            ' A user qualifies if any of their roles has a PERMISOS value containing VENDEDOR. The
            ' Exists check on entidad_id stops a user with two such roles from being added twice.
            For Each usr As usuario In ClsEnumerados.Instancia.lst_UsuariosActivos
                For Each ur As usuario_rol In usr.lst_UsuarioRol
                    If ur.Rol.getAdicional("PERMISOS") IsNot Nothing AndAlso ur.Rol.getAdicional("PERMISOS").Contains("VENDEDOR") Then
                        If Not lstUsuariosVendedores.Exists(Function(x) x.entidad_id = usr.entidad_id) Then
                            lstUsuariosVendedores.Add(usr)
                        End If
                    End If
                Next
            Next

            'SUCURSAL
            If CType(cbxSucursales.SelectedItem, sucursal).id <> 0 Then
                ' A branch id of 0 applies no filter. Otherwise only users with a usuario_sucursal
                ' row for that branch remain; for example, id 3 keeps just users linked to branch
                ' 3.
                lstUsuariosVendedores = lstUsuariosVendedores.FindAll(Function(x)
                                                                          Return x.lst_UsuarioSucursal.Exists(Function(us)
                                                                                                                  Return us.sucursal_id = CType(cbxSucursales.SelectedItem, sucursal).id
                                                                                                              End Function)
                                                                      End Function)
            End If

            bgsVendedores.DataSource = lstUsuariosVendedores
            bgsVendedores.ResetBindings(False)
        End If
    End Sub
End Class
