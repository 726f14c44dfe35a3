' Miembros de las entidades que usan las pantallas de CAI (modVentas).

Partial Public Class cai_linea
    ''' <summary>El último número del rango, contando el primero.</summary>
    Public ReadOnly Property vNroHasta As Integer
        Get
            Return CInt(nro_desde + cantidad_autorizada - 1)
        End Get
    End Property
End Class
