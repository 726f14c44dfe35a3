Imports MySql.Data.MySqlClient

Partial Public Class pto_vta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property PtoVtaFiscal As String
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
    Public Property conciliado As Boolean
    Public Property fiscal As Boolean
    Public Property nro As Integer
    Public Property sucursal_id As Integer
    <TablaDB.NoColumna>
    Public Property vComprobanteFacturaAdic As String
        Get
            Return getAdicional("comprobante_factura")
        End Get
        Set(value As String)
            setAdicional("comprobante_factura", value)
        End Set
    End Property
End Class
