' A dialog that lists a customer's advance payments as invoice lines, lets the user narrow them by
' description and returns the chosen lines. The advances are loaded through Cls for the session
' branch, or for every branch of the company when a parameter says so. Filtering works on the
' loaded list only, without reloading. On accept, the selected lines replace Cls.lst_FacturaLinea
' and are handed back through Tag with an OK result.
Imports modEntities

Public Class DlgAnticiposCliente
    Dim Cls As New modEntities.ClsAnticipos(Nothing)

    Dim bgsCuotas As New BindingSource
    Dim conciliado As Nullable(Of Boolean)

    <Obsolete("Utilizar el de modTesoreria.DlgAnticiposCliente")>
    Public Sub New(cli As cliente, Optional conciliado As Nullable(Of Boolean) = Nothing,
                   Optional blackList_FacturaLinea As List(Of factura_linea) = Nothing)
        InitializeComponent()
        Cls.Cliente = cli
        Me.Cls.lst_FacturaLineaBlack = blackList_FacturaLinea
        Me.conciliado = conciliado

    End Sub

    <Obsolete("Utilizar el de modTesoreria.DlgAnticiposCliente")>
    Public Sub New(ClsVarSes As modEntities.ClsVariablesSesion, cli As cliente, Optional conciliado As Nullable(Of Boolean) = Nothing,
                   Optional blackList_FacturaLinea As List(Of factura_linea) = Nothing)

        ' The session instance is set before InitializeComponent and Load, because Load reads it
        ' for the style, the icon and the branch list.
        modEntities.ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()
        Cls.Cliente = cli
        Me.Cls.lst_FacturaLineaBlack = blackList_FacturaLinea
        Me.conciliado = conciliado

    End Sub

    <Obsolete("Utilizar el de modTesoreria.DlgAnticiposCliente")>
    Private Sub DlgCuenta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)
        Me.Icon = modFunciones.FuncUtiles.Bytes2Icon(modEntities.ClsVariablesSesion.Instancia.Sucursal.pic_icon)
        Me.Text = "Anticipos del Cliente: " & Me.Cls.Cliente.AyN
        Me.dgvAnticipos.AutoGenerateColumns = False
        ' Loads the grid as soon as the dialog opens, with the search box still empty.
        btnBuscar_Click(Nothing, Nothing)

    End Sub


    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim buscarEnTodasSuc As String =
           modEntities.parametro.GetValor("BUSCAR SEÑAS EN TODAS LAS SUCURSALES", "0", "Determina si las señas se buscan en todas")
        Dim Sucs As New List(Of modEntities.sucursal)
        ' The string converts implicitly to Boolean: the default "0" gives False, so only the
        ' session branch is searched, while "1" searches every branch.
        If buscarEnTodasSuc Then
            Sucs.AddRange(modEntities.ClsVariablesSesion.Instancia.Empresa.Sucursales)
        Else
            Sucs.Add(modEntities.ClsVariablesSesion.Instancia.Sucursal)
        End If

        Cls.CargarAnticipos(Me.conciliado, Sucs)
        Filtrar()
    End Sub

    Private Sub Filtrar()
        ' ToList makes a separate list for the grid, so later changes to Cls.lst_FacturaLinea
        ' don't change the bound rows. An empty search box matches every line, since Contains("")
        ' is true.
        Me.dgvAnticipos.DataSource = (From fl As factura_linea In Cls.lst_FacturaLinea
                                     Where fl.descripcion.ToLower().Contains(Me.txtBuscar.Text.ToLower)).ToList


    End Sub
    Private Sub txtBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBuscar.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Filtrar()
        End If
    End Sub

    Private Sub dgvCuentas_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAnticipos.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub dgvCuentas_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAnticipos.CellDoubleClick
        Me.btnAceptar_Click(sender, e)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

        If Me.dgvAnticipos.SelectedRows.Count > 0 Then
            ' Clearing is safe here because the grid's rows are bound to the copy made in Filtrar.
            Me.Cls.lst_FacturaLinea.Clear()
            For Each row As DataGridViewRow In Me.dgvAnticipos.SelectedRows
                Me.Cls.lst_FacturaLinea.Add(row.DataBoundItem)
            Next
            ' The caller reads the selected factura_linea list from Tag after an OK result.
            Me.Tag = Me.Cls.lst_FacturaLinea
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub


End Class
