Imports modEntities

''' <summary>
''' Los pagos de un comprobante: agregar, modificar y quitar. Con todas las formas de pago, los pagos deben
''' cubrir el total para aceptar; restringido a algunas formas (cheques...), se aceptan parciales. Al
''' aceptar, Tag tiene la lista de pagos a conservar.
''' </summary>
Public Class FrmPagos
    Inherits Form

    Public Property Conciliado As Boolean?
    Public Property ComprobanteFormaPago As String = "FACTURA"
    ''' <summary>Los pagos en edición (al aceptar pasan a Tag).</summary>
    Public ReadOnly Property Pagos As New List(Of pago)

    Private ReadOnly Factura As factura
    Private ReadOnly IdsFormaPago As List(Of Integer)
    Private ReadOnly SeEstaModifPagos As Boolean
    Private bs As New BindingSource
    Private dgvPagos As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .ReadOnly = True,
                                               .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                               .AllowUserToAddRows = False, .RowHeadersVisible = False}
    Private lblTotales As New Label With {.AutoSize = True}
    Private lblMensaje As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
    Private WithEvents btnAgregar As New Button With {.Text = "Agregar"}
    Private WithEvents btnModificar As New Button With {.Text = "Modificar"}
    Private WithEvents btnQuitar As New Button With {.Text = "Quitar"}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar"}
    Private WithEvents btnCancelar As New Button With {.Text = "Cancelar"}

    Public Sub New(idsFormaPago As List(Of Integer), factura As factura, seEstaModifPagos As Boolean)
        Me.Factura = factura
        Me.IdsFormaPago = If(idsFormaPago, New List(Of Integer))
        Me.SeEstaModifPagos = seEstaModifPagos
        If factura.lst_Pago IsNot Nothing Then Pagos.AddRange(factura.lst_Pago.Where(Function(p) p.EstadoFila <> "D"))
        Text = "Pagos"
        Size = New Size(640, 380)
        StartPosition = FormStartPosition.CenterParent
        dgvPagos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "NombreFormaPago", .HeaderText = "Forma de pago", .Width = 300})
        dgvPagos.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "importe", .HeaderText = "Importe", .Width = 120,
                                                              .DefaultCellStyle = New DataGridViewCellStyle With {.Format = "N2"}})
        bs.DataSource = Pagos
        dgvPagos.DataSource = bs
        Dim abajo As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.TopDown}
        Dim botones As New FlowLayoutPanel With {.AutoSize = True}
        botones.Controls.AddRange({btnAgregar, btnModificar, btnQuitar, btnAceptar, btnCancelar})
        abajo.Controls.AddRange({lblTotales, lblMensaje, botones})
        Controls.Add(dgvPagos)
        Controls.Add(abajo)
        CancelButton = btnCancelar
        MostrarTotales()
    End Sub

    ''' <summary>El total del comprobante que deben cubrir los pagos.</summary>
    Public ReadOnly Property TotalComprobante As Decimal
        Get
            Return Math.Round(Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property TotalPagos As Decimal
        Get
            Return Math.Round(Pagos.Sum(Function(p) p.importe), 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>-1 en una nota de crédito: su total y sus pagos son negativos.</summary>
    Private ReadOnly Property Signo As Integer
        Get
            Return If(Factura.tipo_factura = "NOTA DE CREDITO", -1, 1)
        End Get
    End Property

    ''' <summary>Lo que falta pagar, sin signo (0 si los pagos cubren el total).</summary>
    Public ReadOnly Property Faltante As Decimal
        Get
            Return Math.Max(0D, Signo * (TotalComprobante - TotalPagos))
        End Get
    End Property

    Private Sub MostrarTotales()
        bs.ResetBindings(False)
        lblTotales.Text = String.Format("Total: {0:N2}    Pagado: {1:N2}    Falta: {2:N2}", TotalComprobante, TotalPagos, Faltante)
        lblMensaje.Text = ""
    End Sub

    Private Function AbrirPago(frm As FrmPago) As Boolean
        frm.Conciliado = Conciliado
        frm.ComprobanteFormaPago = ComprobanteFormaPago
        frm.IdsFormaPago = IdsFormaPago
        Return frm.ShowDialog(Me) = DialogResult.OK
    End Function

    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        Dim frm As New FrmPago(Factura, Nothing, Faltante, True, Signo)
        If AbrirPago(frm) Then
            Dim p As pago = frm.Tag
            p.Factura = Factura
            Pagos.Add(p)
            MostrarTotales()
        End If
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Dim p = TryCast(bs.Current, pago)
        If p Is Nothing Then Exit Sub
        If AbrirPago(New FrmPago(Factura, p, p.importe, True, Signo)) Then MostrarTotales()
    End Sub

    Private Sub btnQuitar_Click(sender As Object, e As EventArgs) Handles btnQuitar.Click
        Dim p = TryCast(bs.Current, pago)
        If p Is Nothing Then Exit Sub
        Pagos.Remove(p)
        MostrarTotales()
    End Sub

    ''' <summary>
    ''' Acepta los pagos: con todas las formas de pago deben cubrir el total del comprobante. Devuelve False
    ''' (con el motivo en pantalla) si no se puede aceptar.
    ''' </summary>
    Public Function Aceptar() As Boolean
        If IdsFormaPago.Count = 0 AndAlso Faltante > 0 Then
            lblMensaje.Text = String.Format("Los pagos no cubren el total: faltan {0:N2}.", Faltante)
            Return False
        End If
        lblMensaje.Text = ""
        Tag = Pagos.ToList
        DialogResult = DialogResult.OK
        Return True
    End Function

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Aceptar()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
