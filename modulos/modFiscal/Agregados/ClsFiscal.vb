Imports modEntities

' Miembros del envío fiscal que usa la facturación de venta (ClsFacturaVta) para el ajuste de la factura de cero pesos.

Partial Public Class ClsFiscal
    Private _factura As factura

    ''' <summary>La factura cuyas líneas se mandarían al controlador.</summary>
    Public WriteOnly Property setFactura As factura
        Set(value As factura)
            _factura = value
        End Set
    End Property

    ''' <summary>Las líneas (no borradas) de la factura dada, tal como se imprimen.</summary>
    Public ReadOnly Property lstLineasFactura As List(Of factura_linea)
        Get
            If _factura Is Nothing Then Return New List(Of factura_linea)
            Return _factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> TablaDB.ClsEntidadAbstract.EstadoFilaEnum.Borrado).ToList
        End Get
    End Property

    ''' <summary>Los decimales con que el controlador redondea los importes.</summary>
    Public Property cantDecimales As Integer = 2
End Class
