Imports modEntities

''' <summary>
''' La cuenta corriente de un cliente: los asientos de sus comprobantes a cuenta corriente (debe) y de sus recibos (haber)
''' con el saldo acumulado. Se muestra en la pestaña tbpCuenta, que otra pantalla incorpora (Pestaña).
''' </summary>
Public Class FrmAdmCuenta
    Inherits Form

    Public Class Movimiento
        Public Property Fecha As Date
        Public Property Comprobante As String
        Public Property Debe As Decimal
        Public Property Haber As Decimal
        Public Property Saldo As Decimal
    End Class

    Private ReadOnly Cliente As cliente
    Public WithEvents tbpCuenta As New TabPage With {.Name = "tbpCuenta", .Text = "Cuenta corriente"}
    Private dgvMovimientos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False,
                                                     .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private lblSaldo As New Label With {.Dock = DockStyle.Bottom, .AutoSize = False, .Height = 24, .TextAlign = ContentAlignment.MiddleRight}
    Private WithEvents btnActualizar As New Button With {.Text = "Actualizar", .Dock = DockStyle.Top}

    Public Sub New(ses As ClsVariablesSesion, cli As cliente)
        Cliente = cli
        Text = "Cuenta corriente"
        Size = New Size(700, 420)
        tbpCuenta.Controls.AddRange({dgvMovimientos, lblSaldo, btnActualizar})
        ' La pestaña está en la pantalla, así la grilla muestra las filas que se le dan antes de pasar a otra pantalla.
        Dim tab As New TabControl With {.Dock = DockStyle.Fill}
        tab.TabPages.Add(tbpCuenta)
        Controls.Add(tab)
    End Sub

    ''' <summary>La pestaña con la cuenta, para incorporarla en otra pantalla.</summary>
    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpCuenta
        End Get
    End Property

    ''' <summary>Lee los movimientos de la cuenta del cliente: los asientos que suma el saldo del cliente (cliente.Saldo).</summary>
    Public Sub Iniciar()
        Dim lst As New List(Of Movimiento)
        If Cliente IsNot Nothing AndAlso Cliente.id <> 0 Then
            For Each l In Cliente.MovimientosCtaCte()
                lst.Add(New Movimiento With {.Fecha = l.fecha, .Comprobante = l.comprobante, .Debe = l.debe, .Haber = l.haber})
            Next
        End If
        Dim saldo = 0D
        For Each m In lst
            saldo += m.Debe - m.Haber
            m.Saldo = saldo
        Next
        dgvMovimientos.DataSource = lst
        lblSaldo.Text = "Saldo: " & saldo.ToString("N2")
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        Iniciar()
    End Sub

    Private Sub FrmAdmCuenta_Load(sender As Object, e As EventArgs) Handles Me.Load
        Iniciar()
    End Sub
End Class
