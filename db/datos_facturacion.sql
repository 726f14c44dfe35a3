-- Facturación: las cuentas contables de caja, deudores, ventas e IVA débito, las formas de pago con su cuenta,
-- el impuesto IVA débito de cada alícuota que ofrecen las pantallas (21%, 10.5% y 27%; el 0% no lleva asiento de IVA)
-- y el depósito de reservados de la sucursal 1.
INSERT INTO cuenta (id, descripcion, ingreso, acobrar, moneda_id) VALUES
  (1001, 'CAJA', 0, 0, 1), (1002, 'DEUDORES POR VENTAS', 0, 0, 1),
  (1003, 'VENTAS', 1003, 0, 1), (1004, 'IVA DEBITO FISCAL', 0, 0, 1);
-- Las cuentas corrientes de clientes cuelgan de una cuenta madre: la deuda de los clientes (devengamiento de punitorios,
-- convenios con bancos) se busca en las cuentas hijas de la madre de la cuenta de sus formas de pago CTA CTE.
INSERT INTO cuenta (id, descripcion, ingreso, acobrar, moneda_id) VALUES (1000, 'CREDITOS POR VENTAS', 0, 0, 1);
UPDATE cuenta SET madre_id = 1000 WHERE id = 1002;
UPDATE forma_pago SET cuenta_id = IF(tipo = 'CTA CTE', 1002, 1001) WHERE id BETWEEN 1 AND 5;
INSERT INTO impuesto (id, nombre, descripcion, tipo, porcentaje, valor, cuenta_id) VALUES
  (1001, 'IVA', 'IVA 21%', 'DEBITO', 21, 21, 1004), (1002, 'IVA', 'IVA 10.5%', 'DEBITO', 10.5, 10.5, 1004),
  (1003, 'IVA', 'IVA 27%', 'DEBITO', 27, 27, 1004);
INSERT INTO deposito (id, sucursal_id, nombre) VALUES (1001, 1, 'RESERVADOS');
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('DEPOSITO RESERVADOS', '1001', 'Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.', 1, 1, 'VENTA');
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('DEPOSITO RECEPCION PRODUCTOS', '1', 'Depósito para ingreso de productos.', 0, 0, '');
-- Los productos se venden por cantidad (producto_cantidad): la venta y la reserva mueven su stock, y eliminar la
-- factura o modificar la prefactura lo devuelven.
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('USA PRODUCTO CANTIDAD', '1', 'Usa código humano de productos.', 0, 0, '');
-- Un punto de venta no conciliado (comprobantes X), el que ofrecen las prefacturas y prenotas; imprime sus
-- facturas como comprobante de prueba (PROFORMA).
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (1001, 1, 2, 'PUNTO DE VENTA X', 0, 0, 2, 'COMPROBANTE=FACTURA|NOTA DE DEBITO|PREFACTURA,TIPO_REPORTE=PROFORMA');
-- El rol de los vendedores, que tienen los usuarios 1 y 2: la lista de vendedores de la factura y del pedido.
INSERT INTO rol (id, nombre, adicionales) VALUES (10000, 'VENDEDOR', 'PERMISOS=VENDEDOR');
INSERT INTO usuario_rol (id, usuario_id, rol_id) VALUES (10000, 2, 10000), (10001, 1, 10000);
-- Anulación de números vencidos: el concepto de ajuste de facturas de importe cero, con su cuenta, que llevan
-- las facturas que se generan para anularlas.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (10000, 'AJUSTE FACTURA CERO', 0, 1, 0, 1);
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva) VALUES
  (10000, 'AJCERO', 'AJUSTE FACTURA CERO', 'AJUSTE', 'CLIENTE', 10000, 0, 21);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('CUENTA AJUSTE FACTURA CERO', '10000', 'Cuenta que permite identificar el concepto para ajuste de facturas de importe cero.', 0, 0, '');
-- Conceptos de la nota de débito que devuelve al cliente un cheque rechazado o cambiado.
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva) VALUES
  (13000, 'RECHCH', 'CHEQUE RECHAZADO', 'RECHAZO CHEQUE', 'CLIENTE', 1001, 0, 0),
  (13001, 'CAMBCH', 'CAMBIO DE CHEQUE', 'CAMBIO CHEQUE', 'CLIENTE', 1001, 0, 0);
-- Concepto que ofrece la nota de crédito por concepto.
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva, tipo_credeb) VALUES
  (13002, 'BONIF', 'BONIFICACION', 'NOTA CREDITO', 'CLIENTE', 4013, 0, 21, 'CREDITO');
-- Concepto de venta que ofrecen las facturas y la nota de débito por concepto; la venta ágil lista los de tipo FACTURA.
INSERT INTO servicio (id, codigo, descripcion, tipo, aplicable, cuenta_id, importe, iva, tipo_credeb) VALUES
  (13003, 'SERV', 'SERVICIO TECNICO', 'FACTURA', 'CLIENTE', 1003, 1000, 21, 'DEBITO');
-- Las retenciones que el cliente practica y entrega como pago, con su cuenta.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (20001, 'RETENCIONES SUFRIDAS', 0, 1, 0, 0);
INSERT INTO forma_pago (id, nombre, tipo, cuenta_id, aplicable, moneda_id, orden) VALUES (20000, 'RETENCION', 'RETENCION', 20001, 'cliente', 1, 6);
INSERT INTO retencion (id, cuenta_id, nombre) VALUES (20000, 20001, 'RETENCION INGRESOS BRUTOS');
-- Un punto de venta con impresora fiscal Hasar y su lote fiscal abierto (el que sigue a su último cierre Z).
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (20000, 1, 20, 'IMPRESORA FISCAL', 1, 1, 20, 'COMPROBANTE=FACTURA|NOTA DE CREDITO|NOTA DE DEBITO');
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (20000, 'HASAR', 20000, 'HASAR P-330', 0);
INSERT INTO fiscal_lote (id, fiscal_id, nro_lote, usuario_id, fecha_apertura) VALUES (20000, 20000, 1, 1, NOW());
