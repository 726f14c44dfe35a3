Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_banco
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Banco As banco
        Get
            ' Ref and SetRef cache under the property name, so Banco and Tarjeta keep separate
            ' cached entities.
            Return Ref(Of banco)(NameOf(banco_id))
        End Get
        Set(value As banco)
            SetRef(NameOf(banco_id), value)
        End Set
    End Property
    Public Property Tarjeta As tarjeta
        Get
            Return Ref(Of tarjeta)(NameOf(tarjeta_id))
        End Get
        Set(value As tarjeta)
            SetRef(NameOf(tarjeta_id), value)
        End Set
    End Property
    Public Property banco_id As Integer
    Public Property codigo As String
    Public Property tarjeta_id As Integer
    <TablaDB.NoColumna>
    Public Property vLimiteUsoTotalAdic As String
        Get
            ' Kept as raw text in adicionales. Commas and % in the value are escaped on write and
            ' restored on read, and a missing key returns an empty string.
            Return getAdicional("limite_uso_total")
        End Get
        Set(value As String)
            setAdicional("limite_uso_total", value)
        End Set
    End Property
End Class
