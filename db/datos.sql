-- Filas mínimas para arrancar: una empresa con su sucursal 1, un punto de venta, un depósito, el usuario 1
-- de la sesión (superusuario) y un segundo usuario común, la moneda y las formas de pago.
INSERT INTO empresa (id, nombre, razonsocial, cuit, condicion_iva, marca) VALUES
  (1, 'EMPRESA', 'EMPRESA S.A.', '30-00000000-7', 'RESPONSABLE INSCRIPTO', 'EMPRESA');
INSERT INTO sucursal (id, empresa_id, nombre, nro, activo) VALUES (1, 1, 'CASA CENTRAL', 1, 1);
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (1, 1, 1, 'PUNTO DE VENTA 1', 1, 0, 1, 'COMPROBANTE=FACTURA|NOTA CREDITO|NOTA DEBITO|PREFACTURA|CONTRATO,TIPO_FACTURA=E');
INSERT INTO deposito (id, sucursal_id, nombre) VALUES (1, 1, 'DEPOSITO CENTRAL');
INSERT INTO entidad (id, nombre, apellido, ApeyNom, iva) VALUES
  (1, 'ADMINISTRADOR', '', 'ADMINISTRADOR', 'CONSUMIDOR FINAL'),
  (2, 'VENDEDOR', '', 'VENDEDOR', 'CONSUMIDOR FINAL');
INSERT INTO usuario (id, usuario, activo, superusuario) VALUES (1, 'admin', 1, 1), (2, 'vendedor', 1, 0);
INSERT INTO usuario_sucursal (usuario_id, sucursal_id) VALUES (1, 1), (2, 1);
INSERT INTO moneda (id, nombre, simbolo, cotizacion) VALUES (1, 'PESOS', '$', 1);
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden) VALUES
  (1, 'EFECTIVO', 'EFECTIVO', 'cliente', 1, 1),
  (2, 'CUENTA CORRIENTE', 'CTA CTE', 'cliente', 1, 2),
  (3, 'TARJETA', 'TARJETA', 'cliente', 1, 3),
  (4, 'CHEQUE', 'CHEQUE TERCERO', 'cliente', 1, 4),
  (5, 'TRANSFERENCIA', 'TRANSFERENCIA', 'cliente', 1, 5);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id) VALUES
  ('PROYECTO', 'ESTANDAR', 'Proyecto instalado.', 0);
