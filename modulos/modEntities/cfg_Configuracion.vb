''' <summary>La configuración del sistema: el proyecto instalado y los parámetros de uso frecuente.</summary>
Partial Public Class cfg_Configuracion

    Public Enum cfg_proyecto
        ESTANDAR
        ECOM
        INTERNET
        DIST_BELVITIX
        AltaOrdenBeneficioProveedor
        proy_Remises
    End Enum

    ''' <summary>El proyecto instalado (parámetro PROYECTO: el nombre de un valor de cfg_proyecto).</summary>
    Public ReadOnly Property proyecto As cfg_proyecto
        Get
            Dim v As cfg_proyecto
            Return If([Enum].TryParse(parametro.GetValor("PROYECTO", "ESTANDAR", "Proyecto instalado: ESTANDAR, ECOM, INTERNET, DIST_BELVITIX, AltaOrdenBeneficioProveedor o proy_Remises."), True, v), v, cfg_proyecto.ESTANDAR)
        End Get
    End Property
End Class
