Imports modEntities

''' <summary>Guarda una comunicación con el cliente (cabecera y línea) en la transacción de la sesión.</summary>
Public Class ClsComunicacion
    Inherits ClsMain

    Public Property Comunicacion_linea As New comunicacion_linea

    ''' <summary>Guarda la comunicación y su línea; con comunicacionEstadoId mayor a 0 además le pone ese estado.</summary>
    Public Sub PersistirComunicacion(comunicacionEstadoId As Integer)
        Dim com = Comunicacion_linea.Comunicacion
        If comunicacionEstadoId > 0 Then com.comunicacion_estado_id = comunicacionEstadoId
        If com.id = 0 Then com.Insert(getConn, gettrn) Else com.Update(getConn, gettrn)
        Comunicacion_linea.comunicacion_id = com.id
        If Comunicacion_linea.id = 0 Then Comunicacion_linea.Insert(getConn, gettrn) Else Comunicacion_linea.Update(getConn, gettrn)
    End Sub
End Class

''' <summary>Las tareas que salen de las comunicaciones.</summary>
Public Class ClsTarea
    Inherits ClsMain

    Public Property Tarea As tarea

    ''' <summary>Las tareas que no están finalizadas, o todas.</summary>
    Public Function lstTareas(soloPendientes As Boolean) As List(Of tarea)
        Dim l = tarea.FillListAll(Of tarea)(getConn)
        If soloPendientes Then l = l.FindAll(Function(t) t.estado <> "FINALIZADA")
        Return l
    End Function
End Class
