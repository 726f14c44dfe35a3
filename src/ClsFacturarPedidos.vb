Imports modEntities

''' <summary>
''' Factura en lote los pedidos elegidos (FrmAdmPedidos) y reimprime facturas de pedidos
''' (FrmAdmDevengamientos): es el trabajo de ClsFacturaVta (FacturarPedidos, lstFactura,
''' ImprimirFacturasPedidos), en la transacción que abre quien llama.
''' </summary>
Public Class ClsFacturarPedidos
    Inherits ClsFacturaVta

End Class
