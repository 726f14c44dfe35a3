Imports MySql.Data.MySqlClient

Partial Public Class remito
    Inherits TablaDB.ClsEntidadAbstract

    Public Property anulado As Integer
    ''' <summary>
    ''' The lines keyed by remito_id. vLineasSinFacturar filters them.
    ''' </summary>
    Public Property lst_RemitoLinea As List(Of remito_linea)
        Get
            Return RefList(Of remito_linea)("remito_id")
        End Get
        Set(value As List(Of remito_linea))
            SetCache(value)
        End Set
    End Property
    Public Property fecha As Date
    Public Property entidad_id As Integer
    Public Property sucursal_id As Integer
    Public Property proveedor_id As Integer

    ''' <summary>Las líneas que quedan por facturar: no anuladas y sin línea de factura.</summary>
    Public ReadOnly Property vLineasSinFacturar As List(Of remito_linea)
        Get
            ' Three lines, one annulled and one with factura_linea_id 42, leave one line.
            Return lst_RemitoLinea.FindAll(Function(l) Not l.vEstaAnulada AndAlso l.factura_linea_id = 0)
        End Get
    End Property

    Public ReadOnly Property vTieneLineasSinFacturar As Boolean
        Get
            ' Rebuilds the whole filtered list on each read.
            Return vLineasSinFacturar.Any
        End Get
    End Property
End Class
