-- Filas de la venta rápida y de las pantallas de factura: la forma de pago con la que se da el cambio (sale de la caja, 1001).
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, signo, idioma_pais_id, operacion_conciliada, cuenta_id) VALUES
  (2000, 'EFECTIVO ($) VUELTO', 'FACTURA', 'vuelto', 1, 20, -1, 1, 'NO', 1001);
-- El cliente CONSUMIDOR FINAL con el que empiezan las ventas sin cliente.
INSERT INTO entidad (id, nombre, apellido, ApeyNom, iva) VALUES (2000, 'CONSUMIDOR FINAL', '', 'CONSUMIDOR FINAL', 'CONSUMIDOR FINAL');
INSERT INTO cliente (id) VALUES (2000);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('ID CLIENTE CONSUMIDOR FINAL', '2000', 'ID del cliente CONSUMIDOR FINAL.', 0, 0, 'VENTA');
-- Un rubro del acceso rápido de la venta rápida, con un producto con precio y existencia. La cuenta del rubro
-- (mercaderías) lleva la cuenta del costo de lo vendido (acobrar) y la de ventas (ingreso) que asienta la factura.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES
  (2000, 'MERCADERIAS', 0, 1, 2001, 1003), (2001, 'COSTO DE MERCADERIAS VENDIDAS', 0, 1, 0, 0);
INSERT INTO rubro (id, descripcion, orden, adicionales, cuenta_id) VALUES (2000, 'BEBIDAS', 1, 'acceso_rapido=1', 2000);
INSERT INTO producto (id, cod_bar, descripcion, rubro_id, precio_vta) VALUES (2000, '7790000002000', 'AGUA MINERAL 500 ML', 2000, 150);
INSERT INTO producto_cantidad (id, producto_id, deposito_id, cantidad) VALUES (2000, 2000, 1, 1000);
-- Un punto de venta interno (no conciliado) para prefacturas, presupuestos y ventas de prueba.
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (2000, 1, 2, 'PUNTO DE VENTA 2 INTERNO', 0, 0, 2, 'COMPROBANTE=PREFACTURA|PRESUPUESTO|FACTURA');
-- El servicio de seña con que se toman los anticipos de los clientes, y su cuenta.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (11000, 'SEÑAS DE CLIENTES', 0, 1, 0, 11000);
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva) VALUES
  (11000, 'SRVSENIA-CLI', 'SENIA', 'SENIA', 'CLIENTE', 11000, 0, 21);
-- La cuenta a la que pasa el importe de una seña cuando se aplica en una venta.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (19000, 'SEÑAS APLICADAS', 0, 1, 0, 0);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('CUENTA SERVICIO PARCIAL', '19000', 'Cuenta a la que pasa el importe de una seña aplicada en una venta.', 0, 0, 'VENTA');
-- La categoría de la plantilla de mail de las facturas a clientes, que la pantalla de venta busca para ofrecer el envío.
INSERT INTO salutacion_categoria (id, nombre, adicionales) VALUES (27000, 'FACTURAS A CLIENTES', 'tipo=FACTURA CLIENTE');
UPDATE salutacion SET adicionales = CONCAT_WS(',', NULLIF(adicionales, ''), 'salutacion_categoria_id=27000') WHERE tipo = 'FACTURA CLIENTE';
-- Los permisos con que la pantalla de venta desbloquea la lista de precios y el número del comprobante, concedidos al administrador.
INSERT INTO permiso (id, nombre, descripcion) VALUES
  (27000, 'MODIFICAR LISTA DE PRECIOS', 'Autoriza a cambiar la lista de precios de la venta.'),
  (27001, 'MODIFICAR NRO FACTURA', 'Autoriza a cambiar el número del comprobante de la venta.');
INSERT INTO usuario_autorizado (id, usuario_id, permiso_id) VALUES (27000, 1, 27000), (27001, 1, 27001);
-- Los pies del comprobante que la pantalla de venta ofrece; con REPARTO la orden de entrega va a domicilio.
INSERT INTO caracteristica (descripcion, activo, tipo) VALUES ('ENTREGA POR REPARTO', 1, 'FACTURA.PIE'), ('RETIRA DEL DEPOSITO', 1, 'FACTURA.PIE');
