' Miembros de las entidades que usan las pantallas de CAI (modVentas).

Partial Public Class cai_linea
    ''' <summary>El último número del rango, contando el primero.</summary>
    Public ReadOnly Property vNroHasta As Integer
        Get
            Return CInt(nro_desde + cantidad_autorizada - 1)
        End Get
    End Property

    ''' <summary>El número y la descripción del punto de venta de la línea.</summary>
    Public ReadOnly Property vPtoNroDescripcion As String
        Get
            Return If(pto_vta_id = 0, "", PtoVta.vNro & " - " & PtoVta.descripcion)
        End Get
    End Property
End Class
