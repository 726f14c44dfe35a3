Partial Public Class ClsFacturaVta

Partial Public Class RubroInfo

#Region "VARIABLES PRIVADAS"
#End Region
#Region "PROPIEDADES"
#End Region
#Region "FUNCIONES PUBLICAS"
#Region "Otras Autogeneradas"
#Region "Lectura"
#End Region
#End Region
#End Region
#Region "FUNCIONES PRIVADAS"
#Region "EVENTOS"
#End Region
#End Region
End Class

End Class
