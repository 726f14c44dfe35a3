Imports MySql.Data.MySqlClient

Partial Public Class reserva
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cliente_id As Integer
    ''' <summary>
    ''' Resolved and assigned through the cliente_id key.
    ''' </summary>
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Resolved and assigned through the usuario_id key.
    ''' </summary>
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    ''' <summary>La fecha y hora de salida (sin fecha: todavía no salió).</summary>
    Public Property checkout As Date
    Public Property habitacion_id As Integer
    ''' <summary>
    ''' The lines keyed by reserva_id. The setter passes the list to SetCache.
    ''' </summary>
    Public Property lstReservaLinea As List(Of reserva_linea)
        Get
            Return RefList(Of reserva_linea)("reserva_id")
        End Get
        Set(value As List(Of reserva_linea))
            SetCache(value)
        End Set
    End Property
    Public Property observaciones As String
    Public Property usuario_id As Integer
End Class
