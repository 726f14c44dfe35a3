Imports modEntities

''' <summary>Dónde y cómo se guardan los archivos (fotos, PDF) de los registros.</summary>
Public Class ClsImagenFoto
    Inherits ClsMain

    ''' <summary>Carpeta donde se guardan los archivos (parámetro PATH FOTOS).</summary>
    Public Shared ReadOnly Property PathAUtilizar As String
        Get
            Return parametro.GetValor("PATH FOTOS", IO.Path.Combine(IO.Path.GetTempPath, "fotos"), "Carpeta donde se guardan las fotos y comprobantes.")
        End Get
    End Property

    ''' <summary>Si los archivos se guardan por el servicio web de fotos (parámetro USA WEBSERVICE FOTOS) y no en la base.</summary>
    Public ReadOnly Property usaWSFotos As Boolean
        Get
            Return parametro.GetValor("USA WEBSERVICE FOTOS", "0", "1=Las fotos se guardan por el servicio web de fotos.") = "1"
        End Get
    End Property
End Class
