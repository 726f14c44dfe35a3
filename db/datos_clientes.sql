-- Tipos de estado de los carritos de la tienda web: el tipo que se muestra y su efecto.
INSERT INTO carrito_estado_tipo (id, tipo, efecto) VALUES
  (6001, 'Nuevo', 'EN CURSO'),
  (6002, 'Pendiente', 'PENDIENTE'),
  (6003, 'Pendiente Pago', 'PENDIENTE_PAGO'),
  (6004, 'Pagado', 'PAGADO'),
  (6005, 'Facturado', 'FACTURADO'),
  (6006, 'Rechazado', 'RECHAZADO'),
  (6007, 'Finalizado', 'FINALIZADO'),
  (6008, 'Cancelado', 'CANCELADO'),
  (6009, 'En proceso', 'EN_PROCESO'),
  (6010, 'Sin Stock', 'CANCELADO');
-- El nombre con que la gestión del cliente lo titula.
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id) VALUES
  ('NOMBRE CARACTER', 'Cliente', 'Nombre del caracter.', 0);
-- La tienda web: la casa central, en la localidad de id web 1, hace sus ventas desde el depósito central.
INSERT INTO provincia (id, nombre) VALUES (6001, 'CIUDAD AUTONOMA DE BUENOS AIRES');
INSERT INTO localidad (id, nombre, provincia_id, adicionales) VALUES (6001, 'CAPITAL FEDERAL', 6001, 'id_web=1');
UPDATE sucursal SET localidad_id = 6001, adicionales = CONCAT_WS(',', NULLIF(adicionales, ''), 'ventas=1') WHERE id = 1;
UPDATE deposito SET adicionales = CONCAT_WS(',', NULLIF(adicionales, ''), 'es_web=1') WHERE id = 1;
-- La sucursal de la misma localidad cuyo punto de venta electrónico factura las órdenes de la tienda web, autorizado por ARCA.
INSERT INTO sucursal (id, empresa_id, nombre, nro, activo, localidad_id) VALUES (6001, 1, 'VENTAS WEB', 60, 1, 6001);
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (6001, 6001, 60, 'VENTAS WEB', 1, 1, 60, 'COMPROBANTE=FACTURA,TIPO_FACTURA=E');
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (6001, 'ELECTRONICA', 6001, 'FACTURA ELECTRONICA WEB', 0);
