Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_banco
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Banco As String
    Public Property Tarjeta As String
    Public Property banco_id As Integer
    Public Property codigo As String
    Public Property tarjeta_id As Integer
    <TablaDB.NoColumna>
    Public Property vLimiteUsoTotalAdic As Decimal
        Get
            Return CDec(Val(getAdicional("limite_uso_total")))
        End Get
        Set(value As Decimal)
            setAdicional("limite_uso_total", value)
        End Set
    End Property
End Class
