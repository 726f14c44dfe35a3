Imports MySql.Data.MySqlClient

Partial Public Class cai_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Parent CAI, looked up by the cai_id property name passed through NameOf.
    ''' </summary>
    Public Property Cai As cai
        Get
            Return Ref(Of cai)(NameOf(cai_id))
        End Get
        Set(value As cai)
            SetRef(NameOf(cai_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Point of sale, keyed the same way by pto_vta_id.
    ''' </summary>
    Public Property PtoVta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property cai_id As Integer
    Public Property cantidad_autorizada As Decimal
    ''' <summary>
    ''' Starting number, an Integer, while cantidad_autorizada is a Decimal.
    ''' </summary>
    Public Property nro_desde As Integer
    Public Property pto_vta_id As Integer
    ''' <summary>
    ''' Stored as a String code.
    ''' </summary>
    Public Property tipo_comprobante As String
End Class
