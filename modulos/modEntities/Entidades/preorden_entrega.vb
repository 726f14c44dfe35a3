Imports MySql.Data.MySqlClient

''' <summary>Entrega pedida antes de facturar; al facturar se copia a la orden de entrega.</summary>
Partial Public Class preorden_entrega
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cliente_sucursal_id As Integer
    Public Property entidad_id As Integer
    Public Property fecha_entrega As Date
    Public Property fechahora As Date
    Public Property horario As Date
    Public Property log_cambios As String
    Public Property observacion As String
    Public Property retira_orden As String
End Class
