-- Filas mínimas para arrancar: una empresa con su sucursal 1, un punto de venta, un depósito, el usuario 1
-- de la sesión (superusuario) y un segundo usuario común, la moneda y las formas de pago.
INSERT INTO empresa (id, nombre, razonsocial, cuit, condicion_iva, marca) VALUES
  (1, 'EMPRESA', 'EMPRESA S.A.', '30-00000000-7', 'RESPONSABLE INSCRIPTO', 'EMPRESA');
INSERT INTO sucursal (id, empresa_id, nombre, nro, activo) VALUES (1, 1, 'CASA CENTRAL', 1, 1);
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (1, 1, 1, 'PUNTO DE VENTA 1', 1, 0, 1, 'COMPROBANTE=FACTURA|NOTA DE CREDITO|NOTA DE DEBITO|PREFACTURA|CONTRATO,TIPO_FACTURA=E');
INSERT INTO deposito (id, sucursal_id, nombre) VALUES (1, 1, 'DEPOSITO CENTRAL');
INSERT INTO entidad (id, nombre, apellido, ApeyNom, iva) VALUES
  (1, 'ADMINISTRADOR', '', 'ADMINISTRADOR', 'CONSUMIDOR FINAL'),
  (2, 'VENDEDOR', '', 'VENDEDOR', 'CONSUMIDOR FINAL');
INSERT INTO usuario (id, usuario, activo, superusuario) VALUES (1, 'admin', 1, 1), (2, 'vendedor', 1, 0);
INSERT INTO usuario_sucursal (usuario_id, sucursal_id) VALUES (1, 1), (2, 1);
INSERT INTO moneda (id, nombre, simbolo, cotizacion) VALUES (1, 'PESOS', '$', 1);
INSERT INTO forma_pago (id, nombre, tipo, aplicable, moneda_id, orden) VALUES
  (1, 'EFECTIVO', 'EFECTIVO', 'cliente', 1, 1),
  (2, 'CUENTA CORRIENTE (CTA CTE)', 'CTA CTE', 'cliente', 1, 2),
  (3, 'TARJETA', 'TARJETA', 'cliente', 1, 3),
  (4, 'CHEQUE', 'CHEQUE TERCERO', 'cliente', 1, 4),
  (5, 'TRANSFERENCIA', 'TRANSFERENCIA', 'cliente', 1, 5);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id) VALUES
  ('PROYECTO', 'ESTANDAR', 'Proyecto instalado.', 0);

-- Permisos (modPermisos): las acciones que las pantallas autorizan, todas concedidas al usuario 1;
-- el usuario 2 no tiene ninguna. Las contraseñas son las que FrmAutorizar pide.
UPDATE usuario SET clave = 'admin' WHERE id = 1;
UPDATE usuario SET clave = 'vendedor' WHERE id = 2;
INSERT INTO permiso (nombre, descripcion) VALUES
  ('ACTUALIZA PRECIO PROD NC', 'Creado dinamicamente, agregar descripcion'),
  ('AGREGAR BONIFICACION SERVICIO CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('ANULAR ORDEN BENEFICIO', 'Creado dinamicamente, agregar descripcion'),
  ('ANULAR PREFACTURA', 'Creado dinamicamente, agregar descripcion'),
  ('ANULAR_FACTURA_VENTA', 'Creado dinamicamente, agregar descripcion'),
  ('ANULAR_RECIBO', 'Creado dinamicamente, agregar descripcion'),
  ('APLICAR_PORC_02', 'Creado dinamicamente, agregar descripcion'),
  ('AREGAR VUELTO', 'Autoriza al usuario a agregar vuelto en la factura o recibo.'),
  ('BAJA CLIENTE CON DEUDA', 'Permite dar de baja a un cliente aunque tenga deuda, cancelándola como incobrable (sin movimiento de caja).'),
  ('CAMBIAR DESCRIPCION FACTURA', 'Permite cambiar la descripción de una línea de factura.'),
  ('CAMBIAR NRO FACTURA VENTA', 'Permite cambiar el número de factura sugerido por el sistema.'),
  ('CANCELAR CONTRATO FUERA DE HORARIO', 'Permite cancelar un contrato pasado el horario límite.'),
  ('CONCILIAR FACTURA SIN CONTROL DE CAJA', 'Permite al usuario conciliar una factura sin tener una caja abierta'),
  ('CONCILIAR RECIBO PRUEBA', 'Creado dinamicamente, agregar descripcion'),
  ('ELIMINAR PRESUPUESTO', 'Permite eliminar un presupuesto que aún no fue facturado ni asignado a una orden.'),
  ('ELIMINAR RECIBO', 'Creado dinamicamente, agregar descripcion'),
  ('FINALIZAR CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('GENERAR FACTURA VENTA FICTICIA', 'Creado dinamicamente, agregar descripcion'),
  ('INDICAR VENDEDOR FACTURA', 'Creado dinamicamente, agregar descripcion'),
  ('MARCAR RETENCIONES', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR COBRADOR RECIBO', 'Permite modificar el cobrador de un Recibo registrado previamente'),
  ('MODIFICAR CONTRATO FUERA DE HORARIO', 'Permite hacer modificaciones a un contrato pasado el horario límite.'),
  ('MODIFICAR CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR DESCRIPCION DE LINEA', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR DESCRIPCION SERVICIO CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR FECHA FACTURA', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR FECHA INICIO CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR FECHA RECIBO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR IMPORTE LINEA FACTURA', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR IMPORTE SERVICIO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR NRO RECIBO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR PAGO DE PREFACTURA', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR PAGOS FACTURA VENTA', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR PRECIO EN CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR PREFACTURA OTRO VENDEDOR', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR PRESUPUESTO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR TITULAR EN CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR_PRECIO_PARA_LICITACION', 'Creado dinamicamente, agregar descripcion'),
  ('MODIFICAR_PROPIEDADES_STK', 'Creado dinamicamente, agregar descripcion'),
  ('ORDEN AGIL DESDE PRESUPUESTO', 'Creado dinamicamente, agregar descripcion'),
  ('QUITAR LINEA FACTURA VENTA', 'Creado dinamicamente, agregar descripcion'),
  ('RENOVAR CONTRATO', 'Creado dinamicamente, agregar descripcion'),
  ('REPORTE ASIENTO CONTABLE', 'Habilita a ver el asiento contable de una operación.');
INSERT INTO usuario_autorizado (usuario_id, permiso_id) SELECT 1, id FROM permiso;

-- Direcciones de los servicios de afuera: los reemplazos de stubs/ en esta máquina; los mails van a una carpeta.
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
('URL API ZALRITIX', 'http://127.0.0.1:8095/zalritix', 'Dirección de la API de la tienda web (órdenes, usuarios, delicoins y cupones).', 0, 2, 'WEB'),
('URL MERCADOPAGO', 'http://127.0.0.1:8095/mercadopago', 'Dirección de la API de órdenes QR de Mercado Pago.', 0, 2, 'WEB'),
('URL PAYPERTIC', 'http://127.0.0.1:8095/paypertic', 'Dirección de la API de PayPertic (PagoTIC).', 0, 2, 'WEB'),
('URL TIENDA DE PUNTOS', 'http://127.0.0.1:8095/tiendapuntos', 'Dirección de la API de la tienda de puntos.', 0, 2, 'WEB'),
('URL WEBSERVICE FOTOS', 'http://127.0.0.1:8095/fotos', 'Dirección del servicio web de fotos.', 0, 2, 'WEB'),
('URL ERP WEB', 'http://127.0.0.1:8095/web', 'Dirección de la web ERP que calcula las promociones.', 0, 2, 'WEB'),
('CLAVE HANDOFF WEB', 'clave-handoff-local', 'Clave compartida con la web ERP para firmar el pase de la sesión.', 0, 2, 'WEB'),
('URL ECOM', 'http://127.0.0.1:8095/ecom', 'Dirección del servicio de altas de ECOM.', 0, 2, 'ECOM'),
('URL SMS', 'http://127.0.0.1:8095/sms', 'Dirección de la pasarela de mensajes.', 0, 2, 'WEB'),
('URL WHATSAPP', 'http://127.0.0.1:8095/whatsapp', 'Dirección de la pasarela de mensajes.', 0, 2, 'WEB'),
('MAIL CARPETA RECOGIDA', '/tmp/modventas/mails', 'Carpeta donde se dejan los mails como archivos .eml en lugar de enviarlos a un servidor SMTP. Vacío = se usa el servidor SMTP.', 0, 2, 'MAIL'),
('MAIL REMITENTE', 'ventas@modventas.local', 'Dirección de mail desde la que se envían los mails.', 0, 2, 'MAIL'),
('MAIL ADMINISTRADOR', 'administrador@modventas.local', 'Mail del administrador que recibe los errores de la facturación web.', 0, 2, 'WEB');
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
('AFIP URL WSFE', 'http://127.0.0.1:8089/wsfev1/service.asmx', 'Dirección del servicio de factura electrónica de ARCA (wsfev1)', 0, 0, ''),
('ModeloImpresoraFiscal', '2', '', 1, 0, ''), ('TipoPuerto', '0', '', 1, 0, ''), ('Baudios', '9600', '', 1, 0, ''), ('NroPuerto', '3', '', 1, 0, '');

-- tipos de comprobante de venta de ARCA (afip_tablas.GetListaTiposComprobanteVenta)
INSERT INTO afip_tablas (codigo, tabla, descripcion) VALUES
 ('1', 'COMPROBANTE', 'FACTURA A'), ('2', 'COMPROBANTE', 'NOTA DE DEBITO A'), ('3', 'COMPROBANTE', 'NOTA DE CREDITO A'),
 ('6', 'COMPROBANTE', 'FACTURA B'), ('7', 'COMPROBANTE', 'NOTA DE DEBITO B'), ('8', 'COMPROBANTE', 'NOTA DE CREDITO B'),
 ('11', 'COMPROBANTE', 'FACTURA C'), ('12', 'COMPROBANTE', 'NOTA DE DEBITO C'), ('13', 'COMPROBANTE', 'NOTA DE CREDITO C');
