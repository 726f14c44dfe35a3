-- Factura de cliente: el IVA de los productos es su cálculo de tipo IVA; el producto de db/datos_ventas.sql lleva el 21%.
INSERT INTO tipo_producto_calculo (id, tipo) VALUES (36000, 'IVA');
INSERT INTO producto_calculo (producto_id, tipo_producto_calculo_id, importe, moneda_id, empresa_id) VALUES (2000, 36000, 21, 1, 1);
