Imports MySql.Data.MySqlClient

''' <summary>Configuración de las gift cards: si se emiten y con qué servicio se venden.</summary>
Partial Public Class ClsGiftCard
    ''' <summary>Las gift cards están activas cuando el parámetro "GIFT CARD ACTIVO" vale 1.</summary>
    Public Shared ReadOnly Property Activo As Boolean
        Get
            Return parametro.GetValor("GIFT CARD ACTIVO", "0", "1=Se emiten y se aceptan gift cards. 0=No.", ClsEnumerados.Acceso.Administrador, "VENTA") = "1"
        End Get
    End Property

    ''' <summary>El servicio cuyas líneas de venta emiten gift cards (parámetro "GIFT CARD SERVICIO EMISION"); Nothing si no hay.</summary>
    Public Shared ReadOnly Property ServicioEmision As servicio
        Get
            Dim id = Val(parametro.GetValor("GIFT CARD SERVICIO EMISION", "0", "Id del servicio con que se venden las gift cards.", ClsEnumerados.Acceso.Administrador, "VENTA"))
            If id = 0 Then Return Nothing
            Return ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.id = id)
        End Get
    End Property
End Class
