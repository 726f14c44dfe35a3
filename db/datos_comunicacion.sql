-- Plantillas de mail de los presupuestos y del aviso a proveedores de los comprobantes recibidos en AFIP.
INSERT INTO salutacion (id, activo, tipo, asunto, texto) VALUES
  (39000, 1, 'PRESUPUESTO', 'Presupuesto', 'Estimado {CLIENTE}: adjuntamos el presupuesto solicitado.'),
  (39001, 1, 'MIS COMPROBANTES AFIP', 'Comprobantes recibidos', 'Estimado {CLIENTE}: los siguientes comprobantes suyos figuran en AFIP y no los tenemos cargados:
{FACTURAS}');
