Imports MySql.Data.MySqlClient

Partial Public Class contrato
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    Public Property Pto_Vta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property conciliado As Boolean
    Public Property fecha_a_pagar As Date
    Public Property fecha_baja As Date
    Public Property fecha_inicio As Date
    Public Property forma_de_pago_id As Integer
    Public Property lstContratoEntidad As List(Of contrato_entidad)
        Get
            Return RefList(Of contrato_entidad)("contrato_id")
        End Get
        Set(value As List(Of contrato_entidad))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoEntrega As List(Of contrato_entrega)
        Get
            Return RefList(Of contrato_entrega)("contrato_id")
        End Get
        Set(value As List(Of contrato_entrega))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoProductoStk As List(Of contrato_producto_stk)
        Get
            Return RefList(Of contrato_producto_stk)("contrato_id")
        End Get
        Set(value As List(Of contrato_producto_stk))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoServicio As List(Of contrato_servicio)
        Get
            Return RefList(Of contrato_servicio)("contrato_id")
        End Get
        Set(value As List(Of contrato_servicio))
            SetCache(value)
        End Set
    End Property
    Public Property lstFacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("contrato_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
    Public Property nroRepetido As Integer
    Public Property numero As Integer
    Public Property observacion As String
    Public Property pto_vta_id As Integer
    Public Property sucursal_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicContratoOriginalId As Integer
        Get
            Return CInt(Val(getAdicional("contrato_original_id")))
        End Get
        Set(value As Integer)
            setAdicional("contrato_original_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicLeyendaContratoRenovado As String
        Get
            Return getAdicional("leyenda_contrato_renovado")
        End Get
        Set(value As String)
            setAdicional("leyenda_contrato_renovado", value)
        End Set
    End Property
    Public Property lstContratoExcepcion As List(Of contrato_excepcion)
        Get
            Return RefList(Of contrato_excepcion)("contrato_id")
        End Get
        Set(value As List(Of contrato_excepcion))
            SetCache(value)
        End Set
    End Property
    Public Function FillBycontrato(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
