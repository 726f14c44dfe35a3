Imports MySql.Data.MySqlClient

Partial Public Class caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
    <TablaDB.NoColumna>
    Public Property vAdicPedirObservaciones As Boolean
        Get
            ' Stored as an extra value under pedir_observaciones, not in a column. Only the exact
            ' text "1" reads as True, and the setter always writes "1" or "0".
            Return getAdicional("pedir_observaciones") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("pedir_observaciones", If(value, "1", "0"))
        End Set
    End Property
    ''' <summary>
    ''' New rows start active.
    ''' </summary>
    Public Property activo As Boolean = True
    Public Property tipo As String

    ''' <summary>Para el tipo de comanda: cuántas copias se imprimen.</summary>
    Public Property recordatorio As Integer

End Class
