Imports MySql.Data.MySqlClient

Partial Public Class contrato_excepcion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The contract and service references resolve from contrato_id and servicio_id.
    ''' contrato.lstContratoExcepcion selects rows by contrato_id.
    ''' </summary>
    Public Property Contrato As contrato
        Get
            Return Ref(Of contrato)(NameOf(contrato_id))
        End Get
        Set(value As contrato)
            SetRef(NameOf(contrato_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property cliente_sucursal_id As Integer
    Public Property contrato_id As Integer
    Public Property fecha As Date
    Public Property horario As Date
    ''' <summary>
    ''' The delivery amount and the service amount are kept in separate Decimal columns and change
    ''' independently.
    ''' </summary>
    Public Property importe_entrega As Decimal
    Public Property importe_servicio As Decimal
    Public Property servicio_id As Integer
    Public Property tipo_pago As String
End Class
