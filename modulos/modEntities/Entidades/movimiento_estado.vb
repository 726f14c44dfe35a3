Imports MySql.Data.MySqlClient

''' <summary>Estado (motivo) de un movimiento de stock dentro de su tipo (INGRESO o EGRESO).</summary>
Partial Public Class movimiento_estado
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property tipo As String

    ''' <summary>El id del estado de ese nombre y tipo; lo crea si no existe, con el tipo como su efecto (INGRESO, EGRESO o NEUTRO).</summary>
    Public Shared Function getIdEstado(nombre As String, tipo As String) As Integer
        Dim e = FillListBy(Of movimiento_estado)(Nothing, "nombre", nombre, "tipo", tipo).FirstOrDefault
        If e IsNot Nothing Then Return e.id
        e = New movimiento_estado With {.nombre = nombre, .tipo = tipo, .efecto = tipo}
        Return e.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
    End Function
    Public Property efecto As String

End Class
