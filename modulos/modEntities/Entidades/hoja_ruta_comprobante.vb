Imports MySql.Data.MySqlClient

Partial Public Class hoja_ruta_comprobante
    Inherits TablaDB.ClsEntidadAbstract

    Public Property hoja_ruta_comprobante_id As Integer
    Public Property estado As Boolean
    Public Property factura_id As Integer
    Public Property hoja_ruta_id As Integer
    ''' <summary>
    ''' RefList is asked by hoja_ruta_comprobante_id, a column this same type carries, so rows of
    ''' this type hang under one another; the setter only feeds SetCache.
    ''' </summary>
    Public Property lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)
        Get
            Return RefList(Of hoja_ruta_comprobante)("hoja_ruta_comprobante_id")
        End Get
        Set(value As List(Of hoja_ruta_comprobante))
            SetCache(value)
        End Set
    End Property
    Public Property nota_credito_id As Integer
    Public Property remito_id As Integer
    Public Property Hoja_ruta As hoja_ruta
        Get
            Return Ref(Of hoja_ruta)(NameOf(hoja_ruta_id))
        End Get
        Set(value As hoja_ruta)
            SetRef(NameOf(hoja_ruta_id), value)
        End Set
    End Property
    ''' <summary>
    ''' NoColumna keeps this out of the table columns, and the value lives under the adicional key
    ''' nro_orden. Val reads the leading number and CInt rounds half to even, so empty or text gives
    ''' 0, "2.5" gives 2 and "12abc" gives 12.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vOrdenAdic As Integer
        Get
            Return CInt(Val(getAdicional("nro_orden")))
        End Get
        Set(value As Integer)
            setAdicional("nro_orden", value)
        End Set
    End Property
End Class
