-- La facturación de pedidos elige un punto de venta que emite FACTURA PEDIDO.
UPDATE pto_vta SET adicionales = REPLACE(adicionales, 'COMPROBANTE=FACTURA|', 'COMPROBANTE=FACTURA|FACTURA PEDIDO|') WHERE id = 1;
-- Los pedidos se facturan en cuenta corriente: la forma de pago que FacturarPedidos reconoce por su nombre;
-- habilitada en la sucursal 1 para los presupuestos.
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, adicionales) VALUES (3000, 'CTA CTE', 'CTA CTE', 'cliente', 1, 6, 'comprobante=PRESUPUESTO');
INSERT INTO forma_pago_sucursal (id, forma_pago_id, sucursal_id) VALUES (3000, 3000, 1);
INSERT INTO parametro (id, nombre, valor, descripcion) VALUES (3000, 'FORMA DE PAGO ID FACTURACION PEDIDOS', '3000', 'ID de la forma de pago a utilizar para la facturación de pedidos');
-- Una zona de reparto: el pedido busca a sus clientes por zona y el alta de cliente del pedido elige la suya.
INSERT INTO zona (id, nombre, codigo) VALUES (14000, 'CENTRO', 'C');
