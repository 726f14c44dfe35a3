Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_promocion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property tarjeta_cobro_id As Integer
    ''' <summary>
    ''' Saved as NULL when left at Date.MinValue, which v_mejor_promocion in tarjeta_cobro treats as
    ''' no limit.
    ''' </summary>
    Public Property desde As Date
    Public Property hasta As Date
    Public Property porcentaje_tarjeta As Decimal
    Public Property porcentaje_comercio As Decimal
    Public Property porcentaje_banco As Decimal
    Public Property tope_cliente As Decimal

End Class
