Imports modEntities
Imports MySql.Data.MySqlClient

''' <summary>Lotes de cupones de tarjeta.</summary>
Public Class ClsLote
    Inherits ClsMain

    Public Property Lote As New lote

    ''' <summary>Guarda el lote: si ya existe uno con el mismo número y posnet toma su id; si no, lo inserta.</summary>
    Public Sub PersistirLote(conn As MySqlConnection, trn As MySqlTransaction)
        If Lote.id <> 0 Then
            Lote.Update(conn, trn)
            Exit Sub
        End If
        Dim existente = TablaDB.ClsEntidadAbstract.FillListBy(Of lote)(conn, "nro_lote", Lote.nro_lote, "posnet_id", Lote.posnet_id)
        If existente.Any Then
            Lote.id = existente.First.id
            Lote.EstadoFila = "U"
        Else
            If Lote.fecha_apertura = Date.MinValue Then Lote.fecha_apertura = FechaHora
            If Lote.usuario_id = 0 Then Lote.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            Lote.Insert(conn, trn)
        End If
    End Sub
End Class
