-- El controlador fiscal del punto de venta 1: el servicio de factura electrónica.
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES
  (7000, 'ARCA', 1, 'FACTURA ELECTRONICA', 0);
-- Plantillas de mail con que se envían los comprobantes de venta.
INSERT INTO salutacion (id, activo, tipo, asunto, texto) VALUES
  (7000, 1, 'FACTURA CLIENTE', 'Comprobante {COMPROBANTE}', 'Estimado {CLIENTE}: adjuntamos su comprobante {COMPROBANTE} por $ {IMPORTE}, vencimiento {VENCIMIENTO}.'),
  (7001, 1, 'FACTURA PRUEBA CLIENTE', 'Comprobante {COMPROBANTE}', 'Estimado {CLIENTE}: adjuntamos su comprobante {COMPROBANTE} por $ {IMPORTE}.');
-- El formato con que el punto de venta 1 imprime sus comprobantes electrónicos.
UPDATE pto_vta SET adicionales = CONCAT(adicionales, ',TIPO_REPORTE=FE A4') WHERE id = 1;
-- El sector de ventas del depósito central, y un punto de venta electrónico más de la sucursal 1.
INSERT INTO sector (id, sucursal_id, nombre, tipo) VALUES (7000, 1, 'VENTAS', 'VENTA');
UPDATE deposito SET sector_id = 7000 WHERE id = 1;
INSERT INTO pto_vta (id, sucursal_id, nro, descripcion, conciliado, fiscal, orden, adicionales) VALUES
  (7000, 1, 3, 'TIENDA WEB', 1, 1, 9, 'COMPROBANTE=FACTURA|NOTA DE CREDITO|NOTA DE DEBITO|CONTRATO,TIPO_FACTURA=E,TIPO_REPORTE=FE A4');
INSERT INTO fiscal (id, marca, pto_vta_id, nombre, baja) VALUES (7001, 'ARCA', 7000, 'FACTURA ELECTRONICA WEB', 0);
