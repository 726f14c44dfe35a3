Imports MySql.Data.MySqlClient

Partial Public Class pto_vta
    Inherits TablaDB.ClsEntidadAbstract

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

    Public Property fecha_baja As Date

    ''' <summary>El número del punto de venta con cuatro cifras.</summary>
    Public ReadOnly Property vNro As String
        Get
            Return nro.ToString("0000")
        End Get
    End Property

    Public ReadOnly Property vEsFiscal As Boolean
        Get
            Return fiscal
        End Get
    End Property

    ''' <summary>Si el punto de venta autoriza sus comprobantes en el servicio web de factura electrónica.</summary>
    Public ReadOnly Property v_FEWebService As Boolean
        Get
            Return hasAdicional("TIPO_FACTURA", "E")
        End Get
    End Property

    Public ReadOnly Property v_Baja As Boolean
        Get
            Return fecha_baja > #1/1/1900# AndAlso fecha_baja <= Date.Today
        End Get
    End Property

    ''' <summary>El controlador fiscal (no dado de baja) del punto de venta; uno nuevo si no tiene.</summary>
    Public ReadOnly Property PtoVtaFiscal As modEntities.fiscal
        Get
            Return Cache(Function() If(FillListWhere(Of modEntities.fiscal)(Nothing, "pto_vta_id = @p0 AND baja = 0 ORDER BY id", id).FirstOrDefault,
                                       New modEntities.fiscal With {.pto_vta_id = id}))
        End Get
    End Property

    ''' <summary>Si el punto de venta imprime en un controlador fiscal (fiscal y sin factura electrónica).</summary>
    Public ReadOnly Property vEsImpresoraFiscal As Boolean
        Get
            Return fiscal AndAlso Not v_FEWebService
        End Get
    End Property

    ''' <summary>Si los comprobantes del punto de venta imprimen las observaciones (adicional).</summary>
    Public ReadOnly Property vObservaciones As Boolean
        Get
            Return getAdicional("imprimir_observaciones") = "1"
        End Get
    End Property

    ''' <summary>La descripción y el número del punto de venta.</summary>
    Public ReadOnly Property vDescripcionNro As String
        Get
            Return descripcion & " (" & vNro & ")"
        End Get
    End Property

    ''' <summary>El reporte con que el punto de venta imprime sus facturas (adicional TIPO_REPORTE; FACTURA si no tiene).</summary>
    Public Function getTipoReporteFactura() As String
        Dim t = getAdicional("TIPO_REPORTE")
        Return If(String.IsNullOrWhiteSpace(t), "FACTURA", t.ToUpper)
    End Function

    ''' <summary>Si el tipo de reporte es de comanda (se imprime en la comandera).</summary>
    Public Shared Function EsTipoComanda(tipoReporte As String) As Boolean
        Return If(tipoReporte, "").ToUpper.Contains("COMANDA")
    End Function

End Class
