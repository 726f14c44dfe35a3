Imports MySql.Data.MySqlClient

Partial Public Class localidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String

    ''' <summary>El id de la localidad en la tienda web.</summary>
    Public Property vIdWebAdic As Integer
        Get
            Return CInt(Val(getAdicional("id_web")))
        End Get
        Set(value As Integer)
            setAdicional("id_web", value)
        End Set
    End Property
    Public Property provincia_id As Integer

End Class
