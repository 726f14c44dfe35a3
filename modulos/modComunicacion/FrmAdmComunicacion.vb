Imports modEntities

''' <summary>Las comunicaciones de un cliente, en una pestaña que la gestión del cliente agrega a las suyas.</summary>
Public Class FrmAdmComunicacion
    Inherits Form

    Private ReadOnly Cliente As cliente
    Public ReadOnly Pestaña As New TabPage("Comunicaciones")
    Protected WithEvents dgvComunicaciones As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    Public Sub New(sesion As ClsVariablesSesion, cli As cliente)
        Cliente = cli
        Text = "Comunicaciones"
        Pestaña.Controls.Add(dgvComunicaciones)
        ' La pestaña está en la pantalla, así la grilla muestra las filas que se le dan antes de pasar a otra pantalla.
        Dim tbc As New TabControl With {.Dock = DockStyle.Fill}
        tbc.TabPages.Add(Pestaña)
        Controls.Add(tbc)
    End Sub

    ''' <summary>Carga las líneas de comunicación del cliente.</summary>
    Public Sub Iniciar()
        dgvComunicaciones.DataSource = comunicacion_linea.FillListByEntidad(Cliente.id, ClsVariablesSesion.Instancia.getConn) _
            .Select(Function(l) New With {.Nro = l.id, .Observaciones = l.observaciones, .Valoracion = l.valoracion}).ToList
    End Sub
End Class
