Imports MySql.Data.MySqlClient

Partial Public Class motivo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property motivo_padre_id As Integer
    Public Property tipo As String

    ''' <summary>El id del motivo de nombre dado (bajo el padre y del tipo dados); si no existe, lo crea.</summary>
    Public Shared Function getMotivoId(nombre As String, motivo_padre_id As Integer, tipo As String) As Integer
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim m As New motivo
        If m.FillBy(conn, "nombre", nombre, "motivo_padre_id", motivo_padre_id, "tipo", If(tipo, "")) Then Return m.id
        m = New motivo With {.nombre = nombre, .motivo_padre_id = motivo_padre_id, .tipo = If(tipo, "")}
        Return m.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
    End Function

End Class
