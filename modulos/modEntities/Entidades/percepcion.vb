Imports MySql.Data.MySqlClient

Partial Public Class percepcion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' iibb is not a column; it is read and written as raw text in the adicional.
    ''' </summary>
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
    ''' <summary>
    ''' The Impuesto navigation property is tied to impuesto_id through NameOf, so assigning it goes
    ''' through SetRef with that key.
    ''' </summary>
    Public Property Impuesto As impuesto
        Get
            Return Ref(Of impuesto)(NameOf(impuesto_id))
        End Get
        Set(value As impuesto)
            SetRef(NameOf(impuesto_id), value)
        End Set
    End Property
    Public Property provincia_id As Integer

    ''' <summary>Si la percepción aplica a comprobantes que no son facturas A (adicional pa_no_facturada = 1).</summary>
    <TablaDB.NoColumna>
    Public Property vPaNoFacturada As Boolean
        Get
            ' Only a stored "1" counts as True; a missing or other value means False.
            Return getAdicional("pa_no_facturada") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("pa_no_facturada", If(value, "1", "0"))
        End Set
    End Property

End Class
