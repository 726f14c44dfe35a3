-- El controlador del punto de venta electrónico 1: los pedidos facturados en él se autorizan por ARCA.
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (3000, 'ELECTRONICA', 1, 'FACTURA ELECTRONICA', 0);
-- La cuenta del IVA débito fiscal al 21 %, que asienta cada venta conciliada.
INSERT INTO cuenta (id, descripcion) VALUES (3000, 'IVA DEBITO FISCAL');
INSERT INTO impuesto (id, descripcion, nombre, tipo, cuenta_id, valor, porcentaje) VALUES (3000, 'IVA 21%', 'IVA', 'DEBITO', 3000, 21, 21);
-- La facturación de pedidos elige un depósito de un sector de venta y un punto de venta que emite FACTURA PEDIDO.
INSERT INTO sector (id, sucursal_id, nombre, tipo) VALUES (3000, 1, 'VENTAS', 'VENTA');
UPDATE deposito SET sector_id = 3000 WHERE id = 1 AND sector_id = 0;
UPDATE pto_vta SET adicionales = REPLACE(adicionales, 'COMPROBANTE=FACTURA|', 'COMPROBANTE=FACTURA|FACTURA PEDIDO|') WHERE id = 1;
