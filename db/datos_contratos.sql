-- Contratos, devengamiento de intereses punitorios y convenios: la cuenta corriente de clientes admitida en contratos,
-- el servicio de abono de contrato, el concepto de interés punitorio, la característica que marca a los clientes
-- que devengan punitorios y un punto de venta no conciliado para las notas de débito.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES
  (4002, 'INTERESES PUNITORIOS', 0, 1, 0, 1),
  (4003, 'ABONOS DE CONTRATOS', 0, 1, 0, 1);
UPDATE forma_pago SET adicionales = IF(adicionales IS NULL OR adicionales = '', 'comprobante=CONTRATO', CONCAT(adicionales, ',comprobante=CONTRATO')) WHERE id = 2;
INSERT INTO forma_pago_sucursal (id, forma_pago_id, sucursal_id) VALUES (4000, 2, 1);
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva) VALUES
  (4000, 'ABONO', 'ABONO MENSUAL', 'CONTRATO', 'CLIENTE', 4003, 1000, 21),
  (4001, 'PUNIT', 'INTERES PUNITORIO', 'INTERES PUNITORIO', 'CLIENTE', 4002, 3, 21);
INSERT INTO caracteristica (id, descripcion, activo, tipo) VALUES (4000, 'SI', 1, 'CLIENTE.DEVENGA PUNITORIOS');
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (4000, 1, 40, 'NOTAS DE DEBITO', 0, 0, 40, 'COMPROBANTE=NOTA DE DEBITO');
-- Convenio con el banco: la cuenta donde se acredita la rendición y el código de convenio que encabeza el archivo de
-- débito automático (DA).
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (4004, 'BANCO NBCH', 0, 1, 0, 0);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id) VALUES
  ('CTA_CREDITO_NBCH', '4004', 'CUENTA CREDITO BANCO NUEVO BANCO DEL CHACO PARA LA RENDICION', 0),
  ('CODIGO CONVENIO NBCH', '0007', 'Código de convenio del banco para débito directo.', 0);
-- El formato con que se imprime el contrato al guardarlo y al reimprimirlo.
UPDATE pto_vta SET adicionales = CONCAT(adicionales, ',comprobante_contrato=CONTRATO ELNERA') WHERE id = 1;
-- El servicio con que se factura la garantía de un contrato.
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva) VALUES
  (15000, 'GARANT', 'GARANTIA DE CONTRATO', 'GARANTIA', 'CLIENTE', 4003, 0, 21);
-- El depósito de los productos que se prestan con un contrato.
INSERT INTO sector (id, sucursal_id, nombre, tipo) VALUES (15000, 1, 'ALQUILER', 'PRESTAMO');
INSERT INTO deposito (id, sector_id, nombre, sucursal_id) VALUES (15000, 15000, 'DEPOSITO ALQUILER', 1);
