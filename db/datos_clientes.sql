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
