-- Filas de la venta rápida y de las pantallas de factura: la forma de pago con la que se da el cambio.
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden, signo, idioma_pais_id, operacion_conciliada) VALUES
  (2000, 'EFECTIVO ($) VUELTO', 'FACTURA', 'vuelto', 1, 20, -1, 1, 'NO');
