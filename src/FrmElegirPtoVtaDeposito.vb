' A modal dialog where the user picks a sales deposit, a point of sale and an invoice date before
' invoicing. On load it applies styles, sets the date to today, fills both lists and unlocks the
' date only for users with the "MODIFICAR FECHA FACTURA" permission. Choosing a point of sale
' updates ImprimirObservaciones from that item. Facturar runs both Validating handlers and, only
' if they pass, copies the choices into the public properties and closes with OK, so callers
' should read those properties only after an OK result.
Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports Telerik.WinControls.UI

Public Class FrmElegirPtoVtaDeposito

    Private ClsFV As New ClsFacturaVta

    Private _DepositoSeleccionado As deposito
    Private _PtoVtaSeleccionado As pto_vta
    Private _FechaSeleccionada As Date

    Private _ImprimirObservaciones As Boolean

    Public Property DepositoSeleccionado As deposito
        Get
            Return _DepositoSeleccionado
        End Get
        Set(value As deposito)
            _DepositoSeleccionado = value
        End Set
    End Property

    Public Property PtoVtaSeleccionado As pto_vta
        Get
            Return _PtoVtaSeleccionado
        End Get
        Set(value As pto_vta)
            _PtoVtaSeleccionado = value
        End Set
    End Property

    Public Property FechaSeleccionada As DateTime
        Get
            Return _FechaSeleccionada
        End Get
        Set(value As DateTime)
            _FechaSeleccionada = value
        End Set
    End Property

    Public Property ImprimirObservaciones As Boolean
        Get
            Return _ImprimirObservaciones
        End Get
        Set(value As Boolean)
            _ImprimirObservaciones = value
        End Set
    End Property

    Private Sub FrmRemitoPtoVta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cEst As New modEstilos.ClsEstilo ' Estilos heredados por los demas controles
        cEst.AplicarEstilo(Me)

        ' The date starts as today and locked; the permission check below decides whether it
        ' opens.
        dtpFecha.Value = ClsMain.FechaHoy
        dtpFecha.Enabled = False

        Call CargarDepositos()

        Call CargarPuntosVenta()

        ' The load check passes False as its third argument, while the lock button passes True
        ' when asked to unlock.
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA FACTURA", False, "", "Creado dinamicamente, agregar descripcion") Then
            dtpFecha.Enabled = True
            btnAutModifFecha.Image = My.Resources.Resources.lock_open
        Else
            dtpFecha.Enabled = False
            btnAutModifFecha.Image = My.Resources.Resources.lock
        End If
    End Sub

#Region "Carga Combos"
    Private Sub CargarDepositos()

        Dim lst_depositos As List(Of deposito)
        ' Keeps deposits whose sector type contains "VENTA" in any case and whose sector belongs
        ' to the session's branch, ordered by deposit number; a sector typed "Venta Mayorista"
        ' would qualify.
        lst_depositos = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.tipo.ToUpper().Contains("VENTA") AndAlso x.Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).OrderBy(Function(x) x.nro_deposito).ToList

        With rdlDepositos
            .DisplayMember = "nombre"
            .ValueMember = "id"
            .DataSource = lst_depositos
            ' Para que posibilitar el auto completado del RadDropDownList
            .AutoCompleteMode = AutoCompleteMode.Suggest
            ' A custom suggest helper in Contains mode matches typed text anywhere in the name,
            ' not just at its start.
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(Me.rdlDepositos.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains
        End With
        Call FuncUtiles.cbxAjustaAnchoLista(Me.rdlDepositos)

        ' With a single matching deposit the list is locked, so the user cannot change it. With
        ' none, the list stays enabled but empty and validation blocks invoicing.
        If lst_depositos.Count = 1 Then
            rdlDepositos.Enabled = False
        End If


    End Sub

    Private Sub CargarPuntosVenta()

        With cbxPtoVta
            .DisplayMember = "vDescripcionNro"
            .ValueMember = "id"
            ' Offers only points of sale carrying the "COMPROBANTE" / "FACTURA PEDIDO" additional,
            ' ordered by their orden value.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.hasAdicional("COMPROBANTE", "FACTURA PEDIDO")).OrderBy(Function(pt) pt.orden).ToList
        End With
        Call FuncUtiles.cbxAjustaAncho(Me.cbxPtoVta)


    End Sub

    ''' <summary>
    ''' Toggles the date lock. Unlocking asks for the permission again, while relocking needs no
    ''' check.
    ''' </summary>
    Private Sub btnAutModifFecha_Click(sender As Object, e As EventArgs) Handles btnAutModifFecha.Click
        If dtpFecha.Enabled Then
            Call DesbloquearFechaFactura(False)
        Else
            Call DesbloquearFechaFactura(True)
        End If
    End Sub

    Private Sub cbxPtoVta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged
        Dim selec As pto_vta
        selec = CType(cbxPtoVta.SelectedItem, pto_vta)
        ' Tracks whether the chosen point of sale prints observations, so the caller can read it
        ' after closing.
        ImprimirObservaciones = selec.vObservaciones
        selec = Nothing
    End Sub

    Private Sub DesbloquearFechaFactura(desbloquear As Boolean)

        If desbloquear Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA FACTURA", True, "", "Creado dinamicamente, agregar descripcion") Then
                dtpFecha.Enabled = True
                btnAutModifFecha.Image = My.Resources.Resources.lock_open
            End If
        Else
            dtpFecha.Enabled = False
            btnAutModifFecha.Image = My.Resources.Resources.lock
        End If

    End Sub

#End Region

    Private Sub btnFacturar_Click(sender As Object, e As EventArgs) Handles btnFacturar.Click
        ' ValidateChildren raises Validating on the child controls; if either handler cancels, it
        ' returns False and the form stays open.
        If ValidateChildren = True Then
            ' Telerik list items wrap the bound object, so the deposit comes from DataBoundItem,
            ' while cbxPtoVta's SelectedItem is cast straight to pto_vta.
            DepositoSeleccionado = CType(Me.rdlDepositos.SelectedItem.DataBoundItem, deposito)
            PtoVtaSeleccionado = CType(Me.cbxPtoVta.SelectedItem, pto_vta)
            FechaSeleccionada = dtpFecha.Value
            ' Setting DialogResult is what the caller of ShowDialog sees; Cancel leaves the
            ' properties unset.
            DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub rdlDepositos_Validating(sender As Object, e As CancelEventArgs) Handles rdlDepositos.Validating
        ' Blocks on empty text or no selected item, which also covers text typed through
        ' autocomplete that matches no deposit.
        If Me.rdlDepositos.Text.Length = 0 Or Me.rdlDepositos.SelectedIndex = -1 Then
            ErrorProvider1.SetError(Me.rdlDepositos, "Debe Seleccionar un Depósito de Facturación.")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(Me.rdlDepositos, Nothing)
        End If
    End Sub

    Private Sub rdlPtoVta_Validating(sender As Object, e As CancelEventArgs) Handles cbxPtoVta.Validating
        If Me.cbxPtoVta.Text.Length = 0 Or Me.cbxPtoVta.SelectedIndex = -1 Then
            ErrorProvider1.SetError(Me.cbxPtoVta, "Debe Seleccionar un Punto de Venta de Facturación.")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(Me.cbxPtoVta, Nothing)
        End If
    End Sub
End Class
