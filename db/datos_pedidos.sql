-- El controlador del punto de venta electrónico 1: los pedidos facturados en él se autorizan por ARCA.
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (3000, 'ELECTRONICA', 1, 'FACTURA ELECTRONICA', 0);
-- La cuenta del IVA débito fiscal al 21 %, que asienta cada venta conciliada.
INSERT INTO cuenta (id, descripcion) VALUES (3000, 'IVA DEBITO FISCAL');
INSERT INTO impuesto (id, descripcion, nombre, tipo, cuenta_id, valor, porcentaje) VALUES (3000, 'IVA 21%', 'IVA', 'DEBITO', 3000, 21, 21);
-- La facturación de pedidos elige un depósito de un sector de venta y un punto de venta que emite FACTURA PEDIDO.
INSERT INTO sector (id, sucursal_id, nombre, tipo) VALUES (3000, 1, 'VENTAS', 'VENTA');
UPDATE deposito SET sector_id = 3000 WHERE id = 1 AND sector_id = 0;
UPDATE pto_vta SET adicionales = REPLACE(adicionales, 'COMPROBANTE=FACTURA|', 'COMPROBANTE=FACTURA|FACTURA PEDIDO|') WHERE id = 1;
-- Los pedidos se facturan en cuenta corriente: la forma de pago que FacturarPedidos reconoce por su nombre;
-- habilitada en la sucursal 1 para los presupuestos.
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, adicionales) VALUES (3000, 'CTA CTE', 'CTA CTE', 'cliente', 1, 6, 'comprobante=PRESUPUESTO');
INSERT INTO forma_pago_sucursal (id, forma_pago_id, sucursal_id) VALUES (3000, 3000, 1);
INSERT INTO parametro (id, nombre, valor, descripcion) VALUES (3000, 'FORMA DE PAGO ID FACTURACION PEDIDOS', '3000', 'ID de la forma de pago a utilizar para la facturación de pedidos');
