Imports MySql.Data.MySqlClient

Partial Public Class salutacion_categoria
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String

    ''' <summary>El tipo de comprobante de la categoría (adicional tipo: FACTURA CLIENTE, RECIBO...).</summary>
    <TablaDB.NoColumna>
    Public Property vTipoAdic As String
        Get
            Return getAdicional("tipo")
        End Get
        Set(value As String)
            setAdicional("tipo", value)
        End Set
    End Property

End Class
