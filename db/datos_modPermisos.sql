-- Permisos (modPermisos): las acciones que las pantallas autorizan, todas concedidas al usuario 1;
-- el usuario 2 no tiene ninguna. Las contraseñas son las que FrmAutorizar pide.
CREATE TABLE IF NOT EXISTS permiso (id INT AUTO_INCREMENT PRIMARY KEY, nombre VARCHAR(100) NOT NULL UNIQUE,
  descripcion VARCHAR(255) NOT NULL DEFAULT '', adicional TEXT);
CREATE TABLE IF NOT EXISTS usuario_autorizado (id INT AUTO_INCREMENT PRIMARY KEY, usuario_id INT NOT NULL,
  permiso_id INT NOT NULL, adicional TEXT, UNIQUE KEY (usuario_id, permiso_id));
ALTER TABLE usuario ADD COLUMN IF NOT EXISTS clave VARCHAR(100) NOT NULL DEFAULT '';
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
