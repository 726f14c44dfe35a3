-- El controlador del punto de venta electrónico 1: los pedidos facturados en él se autorizan por ARCA.
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (3000, 'ELECTRONICA', 1, 'FACTURA ELECTRONICA', 0);
-- La cuenta del IVA débito fiscal al 21 %, que asienta cada venta conciliada.
INSERT INTO cuenta (id, descripcion) VALUES (3000, 'IVA DEBITO FISCAL');
INSERT INTO impuesto (id, descripcion, nombre, tipo, cuenta_id, valor, porcentaje) VALUES (3000, 'IVA 21%', 'IVA', 'DEBITO', 3000, 21, 21);
