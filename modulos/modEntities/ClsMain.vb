Imports MySql.Data.MySqlClient

''' <summary>Base de las clases de negocio: la conexión y la transacción de la sesión, y la fecha.</summary>
Partial Public Class ClsMain

    ''' <summary>Valores de EstadoFila de una entidad.</summary>
    Public Class enumEstadoFilaDB
        Public Const Nuevo As String = "N"
        Public Const Modificado As String = "U"
        Public Const Borrado As String = "D"
    End Class

    Public Function getConn() As MySqlConnection
        Return ClsVariablesSesion.Instancia.getConn
    End Function

    Public Function gettrn() As MySqlTransaction
        Return ClsVariablesSesion.Instancia.getTrn
    End Function

    ''' <summary>Comienza la transacción de la sesión (la que ya está en curso sigue).</summary>
    Public Function IniciarTrn() As MySqlTransaction
        Return ClsVariablesSesion.Instancia.IniciarTrn
    End Function

    Public Shared ReadOnly Property FechaHoy As Date
        Get
            Return Date.Today
        End Get
    End Property

    Public Shared ReadOnly Property FechaHora As Date
        Get
            Return Date.Now
        End Get
    End Property

    ''' <summary>La fecha y hora del servidor de base de datos.</summary>
    Public Shared ReadOnly Property FechaHoraDB As Date
        Get
            Using cmd As New MySqlCommand("SELECT NOW()", ClsVariablesSesion.Instancia.getConn)
                cmd.Transaction = ClsVariablesSesion.Instancia.getTrnActiva
                Return CDate(cmd.ExecuteScalar)
            End Using
        End Get
    End Property

    ''' <summary>El primer día del mes de la fecha (de hoy, sin fecha).</summary>
    Public Function FirstDay(Optional fecha As Date = Nothing) As Date
        If fecha = Date.MinValue Then fecha = FechaHoy
        Return New Date(fecha.Year, fecha.Month, 1)
    End Function

    ''' <summary>El último día del mes de la fecha (de hoy, sin fecha).</summary>
    Public Function LastDay(Optional fecha As Date = Nothing) As Date
        Return FirstDay(fecha).AddMonths(1).AddDays(-1)
    End Function
End Class
