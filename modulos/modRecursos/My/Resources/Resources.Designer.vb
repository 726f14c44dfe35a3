Namespace My.Resources

    ''' <summary>Textos comunes de los módulos, leídos de Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Public Module Resources

        Private _resourceManager As Global.System.Resources.ResourceManager

        Public ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then _resourceManager = New Global.System.Resources.ResourceManager("modRecursos.Resources", GetType(Resources).Assembly)
                Return _resourceManager
            End Get
        End Property

        Public Property Culture As Global.System.Globalization.CultureInfo

        Public ReadOnly Property ATENCION As String
            Get
                Return ResourceManager.GetString("ATENCION", Culture)
            End Get
        End Property

        Public ReadOnly Property AUTORIZACION_INCORRECTA As String
            Get
                Return ResourceManager.GetString("AUTORIZACION_INCORRECTA", Culture)
            End Get
        End Property

        Public ReadOnly Property SIN_PERMISO As String
            Get
                Return ResourceManager.GetString("SIN_PERMISO", Culture)
            End Get
        End Property
    End Module
End Namespace
