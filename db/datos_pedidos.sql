-- La facturación de pedidos elige un punto de venta que emite FACTURA PEDIDO.
UPDATE pto_vta SET adicionales = REPLACE(adicionales, 'COMPROBANTE=FACTURA|', 'COMPROBANTE=FACTURA|FACTURA PEDIDO|') WHERE id = 1;
-- Los pedidos se facturan en cuenta corriente: la forma de pago que FacturarPedidos reconoce por su nombre;
-- habilitada en la sucursal 1 para los presupuestos; asienta en DEUDORES POR VENTAS (db/datos_facturacion.sql).
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, adicionales, cuenta_id) VALUES (3000, 'CTA CTE', 'CTA CTE', 'cliente', 1, 6, 'comprobante=PRESUPUESTO', 1002);
INSERT INTO forma_pago_sucursal (id, forma_pago_id, sucursal_id) VALUES (3000, 3000, 1);
INSERT INTO parametro (id, nombre, valor, descripcion) VALUES (3000, 'FORMA DE PAGO ID FACTURACION PEDIDOS', '3000', 'ID de la forma de pago a utilizar para la facturación de pedidos');
-- Los puntos de venta de factura (nomComp) donde se emite la factura de productos al facturar una prefactura con garantía separada.
UPDATE pto_vta SET nomComp = 'FACTURA' WHERE id IN (1, 1001);
-- La cuenta corriente con la que se paga la factura de productos de una facturación con garantía separada, y su plan;
-- asienta en DEUDORES POR VENTAS.
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, operacion_conciliada, cuenta_id) VALUES (12000, 'CTA CTE FACTURA DE PRODUCTOS', 'CTA CTE', 'cliente', 1, 12, 'OTRO', 1002);
INSERT INTO planes_financiacion (id, empresa_id, cuota, forma_pago_id) VALUES (12000, 1, 1, 12000);
-- Una zona de reparto: el pedido busca a sus clientes por zona y el alta de cliente del pedido elige la suya.
INSERT INTO zona (id, nombre, codigo) VALUES (14000, 'CENTRO', 'C');
