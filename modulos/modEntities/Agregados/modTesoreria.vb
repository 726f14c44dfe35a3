Imports MySql.Data.MySqlClient

' Miembros de las entidades que usan los pagos y cobranzas (modTesoreria) y las tarjetas (modTarjeta).

Partial Public Class tarjeta_cupon_gastos
    Inherits TablaDB.ClsEntidadAbstract
    Public Property Tarjeta_Percepcion As tarjeta_percepcion
        Get
            Return Ref(Of tarjeta_percepcion)("tarjeta_percepcion_id")
        End Get
        Set(value As tarjeta_percepcion)
            SetRef("tarjeta_percepcion_id", value)
        End Set
    End Property
    Public Property descripcion As String
    Public Property importe As Decimal
    Public Property pago_tarjeta_id As Integer
    Public Property porcentaje As Decimal
End Class

Partial Public Class tarjeta_percepcion
    Inherits TablaDB.ClsEntidadAbstract
    Public Property descripcion As String
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property porcentaje As Decimal
End Class

Partial Public Class tarjeta_promocion
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class orden_pago
    Inherits TablaDB.ClsEntidadAbstract
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property proveedor_id As Integer
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
    Public Property proceso_id As Integer
    Public Property observaciones As String
    Public Property anulado As Boolean
End Class

Partial Public Class banco_sucursal_cuenta
    Inherits TablaDB.ClsEntidadAbstract
    ''' <summary>El proveedor dueño de la cuenta (transferencias cruzadas); 0 si es propia.</summary>
    Public Property proveedor_id As Integer
End Class

Partial Public Class retencion
    Inherits TablaDB.ClsEntidadAbstract
    Public Property nombre As String
End Class

Partial Public Class billete
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class pago_ctacte
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class pago_cuenta
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class caja
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class pago_tarjeta
    Public Property Pago As pago
        Get
            Return Ref(Of pago)("pago_id")
        End Get
        Set(value As pago)
            SetRef("pago_id", value)
        End Set
    End Property
    Public Property cupon As Integer
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property lst_TarjetaCuponGastos As List(Of tarjeta_cupon_gastos)
        Get
            Return RefList(Of tarjeta_cupon_gastos)("pago_tarjeta_id")
        End Get
        Set(value As List(Of tarjeta_cupon_gastos))
            SetCache(value)
        End Set
    End Property
    Public Property porcentaje_banco As Decimal
    Public Property porcentaje_comercio As Decimal
    Public Property tarjeta_cobro_id As Integer
End Class

Partial Public Class pago
    Public Property importe As Decimal
End Class
