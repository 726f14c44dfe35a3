Imports MySql.Data.MySqlClient

Partial Public Class percepcion
    Inherits TablaDB.ClsEntidadAbstract

    <TablaDB.NoColumna>
    Public Property iibb As String
        Get
            Return getAdicional("iibb")
        End Get
        Set(value As String)
            setAdicional("iibb", value)
        End Set
    End Property
    Public Property rubro_id As Integer
    Public Property impuesto_id As Integer
    Public Property Impuesto As impuesto
        Get
            Return Ref(Of impuesto)(NameOf(impuesto_id))
        End Get
        Set(value As impuesto)
            SetRef(NameOf(impuesto_id), value)
        End Set
    End Property
End Class
