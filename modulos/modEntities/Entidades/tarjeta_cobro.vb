Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cobro
    Inherits TablaDB.ClsEntidadAbstract

    Public Property activo As Boolean
    Public Property cuota As Integer
    Public Property desde As Date
    Public Property dia_cierre As String
    Public Property dia_cobro As String
    Public Property hasta As Date
    Public Property pago_dias As Integer
    Public Property plan As String
    Public Property tarjeta_id As Integer
    Public Property tipo As String
    Public Property Tarjeta As tarjeta
        Get
            ' Returns a new tarjeta with id 0 when tarjeta_id is 0.
            Return Ref(Of tarjeta)(NameOf(tarjeta_id))
        End Get
        Set(value As tarjeta)
            SetRef(NameOf(tarjeta_id), value)
        End Set
    End Property

    ''' <summary>La promoción vigente hoy del plan con el menor recargo al cliente; una nueva (id 0) si no hay.</summary>
    Public ReadOnly Property v_mejor_promocion As tarjeta_promocion
        Get
            Dim hoy = ClsVariablesSesion.Instancia.FechaHoy
            ' Recomputed on every read, with no cache. A NULL desde or hasta means no limit, and a
            ' Date.MinValue saved earlier is stored as NULL. Ordering by porcentaje_tarjeta then
            ' id means that, between promotions at 5 and 3, the one at 3 is picked; ties go to the
            ' lower id.
            Return If(FillListWhere(Of tarjeta_promocion)(Nothing, "tarjeta_cobro_id = @p0 AND (desde IS NULL OR desde <= @p1) AND (hasta IS NULL OR hasta >= @p1) ORDER BY porcentaje_tarjeta, id", id, hoy).FirstOrDefault,
                      New tarjeta_promocion)
        End Get
    End Property

End Class
