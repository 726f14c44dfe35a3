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
    Public Property descripcion As String
    <TablaDB.NoColumna>
    Public Property vComprobanteContratoAdic As String
        Get
            Return getAdicional("comprobante_contrato")
        End Get
        Set(value As String)
            setAdicional("comprobante_contrato", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vCopiasDefectoAdic As String
        Get
            Return getAdicional("copias_defecto")
        End Get
        Set(value As String)
            setAdicional("copias_defecto", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vEnviaMailAdic As Boolean
        Get
            Return getAdicional("envia_mail") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("envia_mail", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vGuardaPDFAdic As Boolean
        Get
            Return getAdicional("guarda_pdf") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("guarda_pdf", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vLimiteFiscalAdic As Decimal
        Get
            Return CDec(Val(getAdicional("limite_fiscal")))
        End Get
        Set(value As Decimal)
            setAdicional("limite_fiscal", value)
        End Set
    End Property
    Public Property orden As Integer

End Class
