-- Filas que usa la pantalla de vencimientos: el depósito de mercadería vencida (FrmAdmVencimientoProductos lo elige
-- al abrir) y un depósito de venta al que volver los lotes, cada uno en un sector de tipo VENTA de la sucursal.
INSERT INTO sector (id, sucursal_id, nombre, tipo) VALUES (5000, 1, 'VENCIDOS', 'VENTA'), (5001, 1, 'SALON', 'VENTA');
INSERT INTO deposito (id, sucursal_id, nombre, sector_id) VALUES (5000, 1, 'VENCIDOS', 5000), (5001, 1, 'SALON DE VENTAS', 5001);
-- El tipo de gasto al que se imputa la baja de stock de los lotes vencidos, con su cuenta.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (16000, 'PERDIDA POR MERCADERIA VENCIDA', 0, 1, 0, 0);
INSERT INTO gasto_tipo (id, pertenece, descripcion, cuenta_id) VALUES (16000, 'GASTOS BAJA', 'MERCADERIA VENCIDA', 16000);
-- La cuenta contable de las promociones con cupón: sin ella FrmPromocionCupon no deja crear promociones.
INSERT INTO cuenta (id, descripcion, madre_id, moneda_id, acobrar, ingreso) VALUES (16001, 'PROMOCIONES VENTAS', 0, 1, 0, 0);
INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES
  ('CUENTA PROMOCIONES VENTAS', '16001', 'Cuenta contable para las promociones creadas de manera simple.', 0, 1, 'VENTAS');
-- La característica con que la factura de un presupuesto lo marca facturado: deja de estar pendiente.
INSERT INTO caracteristica (id, descripcion, activo, tipo) VALUES (48000, 'FACTURADO', 1, 'PRESUPUESTO.FACTURADO');
