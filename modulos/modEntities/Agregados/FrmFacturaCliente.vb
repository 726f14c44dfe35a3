''' <summary>
''' Anticipos (señas) de un cliente: las líneas del servicio de seña que cobró en sus facturas de venta, menos lo que ya
''' usó (líneas negativas del mismo servicio), en orden de fecha.
''' </summary>
Partial Public Class ClsAnticipos
    Inherits ClsMain



    ''' <summary>El servicio de seña: el de descripción SENIA, o el del parámetro SERVICIO SENA.</summary>
    Public Shared Function ServicioSenia() As servicio
        Dim s As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(r) r.descripcion = "SENIA")
        If s Is Nothing Then
            Dim id As String = parametro.GetValor("SERVICIO SENA", "1", "Servicio para tomar Señas", ClsEnumerados.Acceso.Oculto)
            s = ClsEnumerados.Instancia.lstServicio.Find(Function(r) IsNumeric(id) AndAlso r.id = CInt(id))
        End If
        Return If(s, New servicio)
    End Function

End Class

Partial Public Class empresa
End Class
