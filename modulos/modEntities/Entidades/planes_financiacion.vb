Imports MySql.Data.MySqlClient

Partial Public Class planes_financiacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property CuentaInteres As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_interes_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_interes_id), value)
        End Set
    End Property
    Public Property cuenta_interes_id As Integer
    Public Property cuota As Integer
    Public Property forma_pago_id As Integer
    Public Property interes As Decimal

    ''' <summary>El vencimiento de la primera cuota: un mes después de la fecha (sin fecha, de hoy).</summary>
    Public Function CalcularVencimiento(fecha As Date) As Date
        If fecha <= #1/1/1900# Then fecha = ClsVariablesSesion.Instancia.FechaHoy
        Return fecha.AddMonths(1)
    End Function

End Class
